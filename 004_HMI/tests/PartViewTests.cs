/*
 * Tests the bar graph, slider and circular gauge parts by building each from XML, drawing it onto
 * a black bitmap (200 by 120 unless a size is given) and reading pixels or the part's members.
 * BarGraph and Gauge write a part around a Variable text, so a test can pass either a number or an
 * unresolved reference. The Ref members point each part at its inset, bar, marker, track, scale,
 * labels and needle children. Fills is the layout that stretches a child over its parent. Every
 * test loads its own engine.
 */
using System.Drawing;
using FenriRa;
using Xunit;
using static HMI.Tests.Drawing;

namespace HMI.Tests
{
    /// <summary>The bar graph and the gauge follow their Variable, and stand as without one when it holds no number.</summary>
    public class PartViewTests
    {
        /// <summary>
        /// These colours include alpha, as GetPixel returns it, so Assert.Equal can compare them
        /// directly with drawn pixels.
        /// </summary>
        static readonly Color Black = Color.FromArgb(255, 0, 0, 0), Red = Color.FromArgb(255, 255, 0, 0), Blue = Color.FromArgb(255, 0, 0, 255);

        /// <summary>
        /// Places a child at the left and top of its parent and sizes it to 100% of the parent on
        /// both axes.
        /// </summary>
        const string Fills = "<StandardLayoutParams name=\"LayoutParams\"><String name=\"X\">L</String><String name=\"Y\">T</String>" +
            "<String name=\"Width\">100%</String><String name=\"Height\">100%</String></StandardLayoutParams>";

        /// <summary>
        /// A horizontal bar graph, 200 wide and 40 high, running from Min 0 to Max 200. Its bar
        /// fills from the left at full thickness. BarPath points at the red Bar inside the Inset
        /// group. A frame, when given, becomes a second child after the inset.
        /// </summary>
        static string BarGraph(string variable, string frame = "") => Child("BarGraphPart", 0, 0, 200, 40,
            "<String name=\"Orientation\">Horizontal</String><String name=\"DrawBarFrom\">Left</String>" +
            "<Double name=\"Min\">0</Double><Double name=\"Max\">200</Double><Float name=\"BarSizePercent\">100</Float>" +
            "<Double name=\"Variable\">" + variable + "</Double>" +
            "<Array name=\"Children\"><Group name=\"Inset\">" + Fills + "<Array name=\"Children\"><Rectangle name=\"Bar\">" + Fills +
            "<Color name=\"FillColor\">0xFFFF0000</Color></Rectangle></Array></Group>" + frame + "</Array>" +
            "<Ref name=\"BarPath\">#Part:Children[0].Children[0]</Ref>");

        [Fact]
        public void BarGraphFillsTheShareOfItsVariableWithinMinAndMax()
        {
            // Worked example: Variable 150 of the range 0 to 200 is 75%, and 75% of 200 wide is
            // 150. The bar should end near x 150, so it is red at 140 and black at 160.
            DrawEngine engine = Load(PartXml(BarGraph("150")));
            Bitmap b = Draw(engine);
            Assert.Equal(Red, b.GetPixel(140, 20));
            Assert.Equal(Black, b.GetPixel(160, 20));
            // Variable 50 is 25% of the range, so the bar now ends near x 50.
            Assert.True(engine.PartPropertyChange(1, "Children[0].Variable", "50"));
            b = Draw(engine);
            Assert.Equal(Red, b.GetPixel(40, 20));
            Assert.Equal(Black, b.GetPixel(60, 20));
            // A Variable of 500 lies above Max, yet the bar must still cover x 198 at the far end.
            Assert.True(engine.PartPropertyChange(1, "Children[0].Variable", "500"));
            Assert.Equal(Red, Draw(engine).GetPixel(198, 20));
        }

        [Fact]
        public void AMarkerSmallerThanItsBarSitsInsideIt()
        {
            // A blue marker, 10 by 20, centred across and placed at the top. It is passed as the
            // frame argument, so it becomes Children[1], which MarkerPath names. The replacements
            // give the bar a height of 40 and the part a BarPosition of Top.
            string marker = "<Rectangle name=\"Marker\"><StandardLayoutParams name=\"LayoutParams\"><String name=\"X\">C</String><String name=\"Y\">T</String>" +
                "<String name=\"Width\">10</String><String name=\"Height\">20</String></StandardLayoutParams><Float name=\"Height\">20</Float><Color name=\"FillColor\">0xFF0000FF</Color></Rectangle>";
            DrawEngine engine = Load(PartXml(BarGraph("100", marker).Replace("<Rectangle name=\"Bar\">", "<Rectangle name=\"Bar\"><Float name=\"Height\">40</Float>").Replace("</Array><Ref", "</Array><String name=\"BarPosition\">Top</String>" +
                "<Ref name=\"MarkerPath\">#Part:Children[1]</Ref><Ref")));
            Bitmap b = Draw(engine);
            // The part rewrites the marker's Y layout as T+5, an offset from the top. Worked
            // example: Variable 100 puts the bar end at x 100, so the centred marker spans x 95 to
            // 105 and y 5 to 25. It is therefore blue at (102, 22) and black at (102, 2).
            Assert.Equal("T+5", ((HMI.Core.CoreValue)Part(engine, 1).FindObject("Children[0].Children[1].LayoutParams.Y")).ValueAsString());
            Assert.Equal(Blue, b.GetPixel(102, 22));
            Assert.Equal(Black, b.GetPixel(102, 2));
        }

        [Fact]
        public void ASliderTrackWithoutHeightClosesItsLayoutTransaction()
        {
            // A slider whose Track group gives a Width member but no Height member.
            DrawEngine engine = Load(PartXml(Child("SliderPart", 0, 0, 200, 40,
                "<String name=\"Orientation\">Horizontal</String><Double name=\"Min\">0</Double><Double name=\"Max\">100</Double><Double name=\"Variable\">50</Double>" +
                "<Array name=\"Children\"><Group name=\"Inset\">" + Fills + "<Array name=\"Children\"><Rectangle name=\"Bar\">" + Fills +
                "</Rectangle><Rectangle name=\"Marker\">" + Fills + "</Rectangle></Array></Group></Array><Group name=\"Track\"><Float name=\"Width\">10</Float></Group>" +
                "<Ref name=\"InsetPath\">#Part:Children[0]</Ref><Ref name=\"BarPath\">#Part:Children[0].Children[0]</Ref>" +
                "<Ref name=\"MarkerPath\">#Part:Children[0].Children[1]</Ref><Ref name=\"TrackPath\">#Part:Track</Ref>")));
            Draw(engine);
            // Drawing must leave the track's LayoutParams out of a transaction, even though the
            // track has no height.
            Assert.False(((HMI.Core.CoreStruct)Part(engine, 1).FindObject("Children[0].Track.LayoutParams")).IsInTransaction);
        }

        /// <summary>
        /// A gauge 200 by 120 at x, sweeping 180 degrees from rotation 0 over Min 0 to Max 100. Its
        /// red needle is a bar 120 by 4 through the middle, spanning x 40 to 160 and y 58 to 62.
        /// NeedleViewPath names the needle for the part.
        /// </summary>
        static string Gauge(string variable, int x = 0) => Child("CircularGaugePart", x, 0, 200, 120,
            "<Float name=\"RotationAngle\">0</Float><Float name=\"SweepAngle\">180</Float>" +
            "<Double name=\"Min\">0</Double><Double name=\"Max\">100</Double><Double name=\"Variable\">" + variable + "</Double>" +
            "<Array name=\"Children\"><Group name=\"Scale\"><Float name=\"X\">0</Float></Group><Group name=\"Labels\"><Float name=\"X\">0</Float></Group>" +
            "<Rectangle name=\"Needle\"><Float name=\"X\">40</Float><Float name=\"Y\">58</Float><Float name=\"Width\">120</Float><Float name=\"Height\">4</Float><Float name=\"Rotation\">0</Float>" +
            "<Color name=\"FillColor\">0xFFFF0000</Color></Rectangle></Array><String name=\"NeedleViewPath\">Needle</String>" +
            "<Ref name=\"ScalePath\">#Part:Children[0]</Ref><Ref name=\"LabelsPath\">#Part:Children[1]</Ref><Ref name=\"NeedlePath\">#Part:Children[2]</Ref>");

        [Fact]
        public void GaugeNeedleTurnsWithItsVariable()
        {
            // Variable 0 leaves the needle horizontal through (150, 60). Variable 50 is half the
            // 180-degree sweep, a 90-degree turn about the needle's centre (100, 60), which stands
            // it upright through (100, 20) and clears (150, 60).
            Bitmap low = Draw(Load(PartXml(Gauge("0"))));
            Bitmap middle = Draw(Load(PartXml(Gauge("50"))));
            Assert.Equal(Red, low.GetPixel(150, 60));
            Assert.Equal(Black, low.GetPixel(100, 20));
            Assert.Equal(Black, middle.GetPixel(150, 60));
            Assert.Equal(Red, middle.GetPixel(100, 20));
        }

        [Fact]
        public void ANeedlePathNamedAfterTheChildrenAreBuiltScalesThatNeedle()
        {
            // The needle gets a Scale member of 0, and the part gets ImageScale 0.3.
            // NeedleViewPath names no child at first, so the needle draws at full length through x
            // 150.
            DrawEngine engine = Load(PartXml(Gauge("0").Replace("<Float name=\"Rotation\">0</Float>", "<Float name=\"Rotation\">0</Float><Float name=\"Scale\">0</Float>")
                .Replace(">Needle</String>", ">None</String><Float name=\"ImageScale\">0.3</Float>")));
            Assert.Equal(Red, Draw(engine).GetPixel(150, 60));
            ((HMI.Core.CoreValue)Part(engine, 1).FindObject("Children[0].NeedleViewPath")).SetStringValue("Needle");
            Bitmap b = Draw(engine);
            Assert.Equal(Black, b.GetPixel(150, 60));
            Assert.Equal(Red, b.GetPixel(120, 60));
        }

        [Fact]
        public void AnUnresolvedVariableReferenceCountsAsNoVariableAndThePartStillDraws()
        {
            // A Variable reference that nothing resolves. A bar graph and a gauge both use it; the
            // gauge sits 200 to the right in a part 400 wide.
            const string Unresolved = "@Var:Tank.Level";
            string frame = "<Rectangle name=\"Frame\">" + Fills + "<Color name=\"StrokeColor\">0xFF0000FF</Color><Float name=\"StrokeWidth\">4</Float></Rectangle>";
            Bitmap b = Draw(Load(PartXml(BarGraph(Unresolved, frame) + Gauge(Unresolved, 200) +
                Child("Rectangle", 0, 80, 40, 40, "<Color name=\"FillColor\">0xFF0000FF</Color>"), 400)), 1, 400, 120);
            // The blue rectangle below both parts shows the part still draws. The frame's blue
            // stroke at (100, 1) shows the bar graph draws its other children, and no bar covers
            // (100, 20). The gauge's needle crosses (300, 20), as the upright needle at Variable
            // 50 does in the test above.
            Assert.Equal(Blue, b.GetPixel(20, 100));
            Assert.Equal(Blue, b.GetPixel(100, 1));
            Assert.Equal(Black, b.GetPixel(100, 20));
            Assert.Equal(Red, b.GetPixel(300, 20));
        }
    }
}
