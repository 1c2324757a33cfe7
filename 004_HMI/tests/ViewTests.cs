/*
 * Builds small HMI parts from XML snippets, loads and renders them through the shared Drawing
 * helpers, and checks chosen pixels of the resulting bitmap. Each test composes children with the
 * string builders below, passes them to PartXml, Load and Draw in that order, then asserts colours
 * at points whose expected values follow from each child's position, size and members. Pixels that
 * nothing covers are expected to read as opaque black. One test subclasses CoreObjectView instead,
 * to check how disposal detaches a view from its model.
 */
using System.Drawing;
using FenriRa;
using HMI.Core;
using HMI.Views;
using Xunit;
using static HMI.Tests.Drawing;

namespace HMI.Tests
{
    /// <summary>Each view type draws where its layout puts it, in its fill and stroke colours.</summary>
    public class ViewTests
    {
        /// <summary>
        /// Colours are written as 0xAARRGGBB hex text, so 0xFFFF0000 is opaque red and matches the
        /// Red field below.
        /// </summary>
        static string Fill(string color) => "<Color name=\"FillColor\">" + color + "</Color>";
        static string Stroke(string color, int width) => "<Color name=\"StrokeColor\">" + color + "</Color><Float name=\"StrokeWidth\">" + width + "</Float>";
        /// <summary>
        /// The float is concatenated using the current culture's ToString; every value passed here
        /// is whole, so no decimal separator reaches the XML.
        /// </summary>
        static string Float(string name, float value) => "<Float name=\"" + name + "\">" + value + "</Float>";
        /// <summary>
        /// Values are a flat comma list of x,y pairs: "100,50,140,50" is one segment from (100,50)
        /// to (140,50).
        /// </summary>
        static string Points(string values) => "<Array name=\"Points\" of=\"Float\">" + values + "</Array>";

        /// <summary>
        /// Every colour is fully opaque, so it compares equal to what GetPixel returns for solidly
        /// drawn areas.
        /// </summary>
        static readonly Color Black = Color.FromArgb(255, 0, 0, 0), Red = Color.FromArgb(255, 255, 0, 0),
            Green = Color.FromArgb(255, 0, 255, 0), Blue = Color.FromArgb(255, 0, 0, 255), White = Color.FromArgb(255, 255, 255, 255);

        [Fact]
        public void ShapesDrawInTheirRectanglesInTheirColours()
        {
            Bitmap b = Draw(Load(PartXml(
                Child("Rectangle", 0, 0, 40, 40, Fill("0xFFFF0000") + Stroke("0xFF0000FF", 4)) +
                Child("Ellipse", 50, 0, 40, 40, Fill("0xFF00FF00")) +
                Child("Line", 0, 0, 0, 0, Stroke("0xFF0000FF", 4) + Points("100,50,140,50")) +
                Child("Polygon", 0, 0, 0, 0, Fill("0xFFFFFFFF") + Points("150,0,190,0,150,40")) +
                Child("Pie", 100, 0, 40, 40, Fill("0xFF00FF00") + Float("StartAngle", 0) + Float("SweepAngle", 90)) +
                Child("Sector", 0, 60, 40, 40, Fill("0xFFFF0000") + Float("StartAngle", 0) + Float("SweepAngle", 360) + Float("InnerRadius", 50)) +
                Child("Arc", 50, 60, 40, 40, Stroke("0xFFFFFFFF", 4) + Float("StartAngle", 0) + Float("SweepAngle", 180)) +
                Child("Shell", 100, 60, 40, 40, Fill("0xFF0000FF")))));
            // The rectangle spans 0..40; its centre takes the red fill, while x=1 lies inside the
            // 4-pixel blue stroke.
            Assert.Equal(Red, b.GetPixel(20, 20));
            Assert.Equal(Blue, b.GetPixel(1, 20));
            Assert.Equal(Green, b.GetPixel(70, 20));
            // (52,2) is inside the ellipse's 50..90 box but outside its curve, so it stays
            // background.
            Assert.Equal(Black, b.GetPixel(52, 2));
            Assert.Equal(Blue, b.GetPixel(120, 50));
            Assert.Equal(White, b.GetPixel(155, 5));
            // The triangle's long edge runs from (190,0) to (150,40), where x+y=190; (185,35) sums
            // to 220 and lies beyond it.
            Assert.Equal(Black, b.GetPixel(185, 35));
            // The pie's centre is (120,20); with a 90-degree sweep from 0, only the quadrant
            // holding (125,25) is filled.
            Assert.Equal(Green, b.GetPixel(125, 25));
            Assert.Equal(Black, b.GetPixel(115, 15));
            // The sector is a full ring with a hole at its centre (20,80); the point 15 pixels
            // right of the centre is on the ring.
            Assert.Equal(Red, b.GetPixel(35, 80));
            Assert.Equal(Black, b.GetPixel(20, 80));
            // A 180-degree arc from 0 strokes only one half of the circle, so the bottom edge is
            // white and the top edge is not.
            Assert.Equal(White, b.GetPixel(70, 99));
            Assert.Equal(Black, b.GetPixel(70, 61));
            Assert.Equal(Blue, b.GetPixel(120, 80));
        }

        [Fact]
        public void NestedGroupsPlaceTheirChildrenByTheirLayoutStrings()
        {
            // Layout strings position a child inside its parent's box. Here the group is at
            // (20,20), 160x80. "R","T","50%","50%" gives 80x40 at x 100..180, y 20..60. "L10" with
            // width 20 gives x 30..50; "B" with "25%+10" (20+10) gives y 70..100. The inner group,
            // 40x40 centred, spans 80..120 by 40..80, and its 50% child is 20x20 around (100,60).
            string layout(string x, string y, string w, string h) =>
                "<StandardLayoutParams name=\"LayoutParams\"><String name=\"X\">" + x + "</String><String name=\"Y\">" + y + "</String>" +
                "<String name=\"Width\">" + w + "</String><String name=\"Height\">" + h + "</String></StandardLayoutParams>";
            string rect(string color, string placed) => "<Rectangle>" + Fill(color) + placed + "</Rectangle>";
            Bitmap b = Draw(Load(PartXml(
                Child("Group", 20, 20, 160, 80, "<Array name=\"Children\">" +
                    rect("0xFFFF0000", layout("R", "T", "50%", "50%")) +
                    rect("0xFF00FF00", layout("L10", "B", "20", "25%+10")) +
                    "<Group>" + layout("C", "M", "40", "40") + "<Array name=\"Children\">" + rect("0xFF0000FF", layout("C", "M", "50%", "50%")) + "</Array></Group>" +
                    "</Array>"))));
            Assert.Equal(Red, b.GetPixel(170, 30));
            Assert.Equal(Black, b.GetPixel(90, 30));
            Assert.Equal(Green, b.GetPixel(35, 95));
            Assert.Equal(Black, b.GetPixel(35, 65));
            Assert.Equal(Blue, b.GetPixel(100, 60));
            // 85 is 15 pixels left of the centre, outside the 10-pixel half-width of the blue
            // square.
            Assert.Equal(Black, b.GetPixel(100 - 15, 60));
        }

        [Fact]
        public void TextDrawsItsValueInItsFillColour()
        {
            Bitmap b = Draw(Load(PartXml(Child("Text", 0, 0, 200, 120,
                "<String name=\"Value\">MMMM</String><String name=\"Font\">Arial</String>" + Float("TextSize", 60) + Fill("0xFFFF0000")))));
            // Glyph rasterising varies by font and platform, so only a loose count of red pixels
            // is checked rather than exact positions.
            int red = 0;
            for (int x = 0; x < 200; x++)
                for (int y = 0; y < 120; y++)
                    if (b.GetPixel(x, y) == Red) red++;
            Assert.InRange(red, 500, 20000);
        }

        [Fact]
        public void GradientsRunFromTheirStartToTheirEnd()
        {
            Bitmap b = Draw(Load(PartXml(
                Child("Rectangle", 0, 0, 100, 50, Fill("G:0,0|1,0|0xFFFF0000,0xFF0000FF|0,1")) +
                Child("Ellipse", 100, 0, 100, 100, Fill("R:0.5,0.5|0xFFFFFFFF,0xFF000000|0,1")))));
            // The linear gradient runs horizontally from red to blue; thresholds leave room for
            // interpolation near the edges.
            Assert.True(b.GetPixel(2, 25).R > 240 && b.GetPixel(2, 25).B < 15);
            Assert.True(b.GetPixel(97, 25).B > 240 && b.GetPixel(97, 25).R < 15);
            // The radial gradient is white at the ellipse centre (150,50) and darkens toward the
            // edge, so (150,5) must be dark.
            Assert.True(b.GetPixel(150, 50).R > 240);
            Assert.True(b.GetPixel(150, 5).R < 60);
        }

        [Fact]
        public void ScaledHiddenAndIncompleteViewsDrawAsTheirMembersSay()
        {
            Bitmap b = Draw(Load(PartXml(
                Child("Rectangle", 20, 20, 20, 20, Fill("0xFFFF0000") + Float("Scale", 2)) +
                Child("Selector", 60, 0, 20, 20, "<Bool name=\"IsVisible\">0</Bool><Int name=\"SelectedIndex\">0</Int><Array name=\"Selections\">" +
                    Child("Rectangle", 0, 0, 20, 20, Fill("0xFF00FF00")) + "</Array>") +
                Child("Line", 0, 0, 0, 0, Stroke("0xFF0000FF", 4) + Points("1,2")) +
                Child("CircularScale", 0, 60, 60, 60, Float("RotationAngle", 0) + Float("SweepAngle", 360) + Float("InnerRadius", 50) + Float("OuterRadius", 100) +
                    "<Int name=\"MajorTickDivisions\">4</Int><Int name=\"MinorTickDivisions\">2</Int>" + Float("MinorTickStrokeWidth", 4) +
                    "<Color name=\"MinorTickStrokeColor\">0xFF00FF00</Color><String name=\"MinorTickAlignment\">Center</String>" + Float("MinorTickStrokeLength", 100)) +
                Child("Rectangle", 100, 0, 20, 20, Fill("0xFF0000FF")))));
            // Scale 2 doubles the 20x20 rectangle about its centre (30,30), giving 10..50, which
            // covers (12,12) outside its own box.
            Assert.Equal(Red, b.GetPixel(12, 12));
            // IsVisible is 0, so the selector's selected green child must not appear.
            Assert.Equal(Black, b.GetPixel(70, 10));
            Assert.True(Count(b, new Rectangle(0, 60, 60, 60), Green) > 20);
            // The line has only one point; the rectangle after it must still be drawn.
            Assert.Equal(Blue, b.GetPixel(110, 10));
        }

        [Fact]
        public void AShellTooSmallForItsShapeDrawsItAgainOnceLargeEnough()
        {
            // The shell starts at 10x10 with a 10-pixel border, leaving no room for its pie; after
            // Width and Height are raised to 100 through the model, the second Draw must show the
            // shape.
            DrawEngine engine = Load(PartXml(Child("Shell", 0, 0, 10, 10, Fill("0xFF0000FF") + "<String name=\"MeterShape\">Pie</String>" +
                Float("RotationAngle", 0) + Float("SweepAngle", 180) + Float("BorderWidth", 10))));
            Draw(engine);
            ((CoreValue)Part(engine, 1).FindObject("Children[0].Width")).SetFloatValue(100);
            ((CoreValue)Part(engine, 1).FindObject("Children[0].Height")).SetFloatValue(100);
            Bitmap b = Draw(engine);
            Assert.Equal(Blue, b.GetPixel(50, 20));
            Assert.Equal(Black, b.GetPixel(50, 80));
        }

        /// <summary>
        /// Counts PostUpdate calls, so a test can tell whether the view still reacts to its model.
        /// </summary>
        class CountingView : CoreObjectView
        {
            public int Updates;
            public CountingView(CoreStruct model) : base(model) { }
            public override void PostUpdate() { Updates++; }
        }

        [Fact]
        public void ADisposedViewNoLongerFollowsItsModel()
        {
            CoreStruct model = new CoreStruct("r", "Rectangle");
            CountingView view = new CountingView(model);
            int updates = view.Updates;
            view.Dispose();
            // An empty transaction on the model; a view still attached would see another
            // PostUpdate.
            model.BeginTransaction();
            model.EndTransaction();
            Assert.Equal(updates, view.Updates);
            // Constructing and disposing a view with a null model must not throw.
            new CountingView(null).Dispose();
        }

        /// <summary>
        /// Counts pixels exactly equal to the colour; Right and Bottom are exclusive, so a 41-wide
        /// area starting at 50 covers x 50..90.
        /// </summary>
        static int Count(Bitmap b, Rectangle area, Color color)
        {
            int n = 0;
            for (int x = area.Left; x < area.Right; x++)
                for (int y = area.Top; y < area.Bottom; y++)
                    if (b.GetPixel(x, y) == color) n++;
            return n;
        }

        [Fact]
        public void CurvesScalesLabelsSelectorsAndSwitchesDrawInTheirColours()
        {
            string text = "<String name=\"Font\">Arial</String>" + Float("TextSize", 20) + Fill("0xFFFFFFFF");
            Bitmap b = Draw(Load(PartXml(
                Child("PolyLine", 0, 0, 0, 0, Stroke("0xFFFF0000", 3) + Points("2,2,38,2,38,38")) +
                Child("BezierCurve", 0, 0, 0, 0, Stroke("0xFF00FF00", 3) + Points("50,20,60,0,80,40,90,20")) +
                Child("LinearScale", 100, 0, 100, 20, "<String name=\"Orientation\">Horizontal</String><Int name=\"MajorTickDivisions\">4</Int>" +
                    Float("MajorTickStrokeWidth", 4) + "<Color name=\"MajorTickStrokeColor\">0xFF0000FF</Color><Int name=\"MinorTickDivisions\">0</Int>") +
                Child("CircularScale", 0, 50, 60, 60, Float("RotationAngle", 0) + Float("SweepAngle", 360) + Float("InnerRadius", 50) + Float("OuterRadius", 100) +
                    "<Int name=\"MajorTickDivisions\">4</Int>" + Float("MajorTickStrokeWidth", 4) + "<Color name=\"MajorTickStrokeColor\">0xFFFF0000</Color>" +
                    "<Int name=\"MinorTickDivisions\">1</Int>" + Float("MinorTickStrokeWidth", 1) + "<Color name=\"MinorTickStrokeColor\">0xFFFF0000</Color>") +
                Child("LinearScaleLabels", 100, 30, 100, 30, "<String name=\"Orientation\">Horizontal</String><Int name=\"NumLabels\">3</Int>" +
                    Float("MinValue", 0) + Float("MaxValue", 100) + text) +
                Child("Selector", 70, 70, 20, 20, "<Int name=\"SelectedIndex\">1</Int><Array name=\"Selections\">" +
                    Child("Rectangle", 0, 0, 20, 20, Fill("0xFFFF0000")) + Child("Rectangle", 0, 0, 20, 20, Fill("0xFF00FF00")) + "</Array>") +
                Child("SwitchPart", 100, 70, 40, 40, "<Array name=\"Children\">" + Child("Rectangle", 0, 0, 40, 40, Fill("0xFF0000FF")) + "</Array>"))));
            // The polyline is open, so its two edges are red but the space between them, at
            // (20,20), is unfilled.
            Assert.Equal(Red, b.GetPixel(20, 2));
            Assert.Equal(Red, b.GetPixel(38, 20));
            Assert.Equal(Black, b.GetPixel(20, 20));
            Assert.True(Count(b, new Rectangle(50, 0, 41, 40), Green) > 30);
            // Four major divisions over 100..200 put ticks every 25 pixels, at 150 but not at 137.
            Assert.Equal(Blue, b.GetPixel(150, 10));
            Assert.Equal(Black, b.GetPixel(137, 10));
            // The circular scale is centred at (30,80) with radius 30; its tick at angle 0 crosses
            // (56,80), between the inner and outer radius, while the centre stays empty.
            Assert.Equal(Red, b.GetPixel(56, 80));
            Assert.Equal(Black, b.GetPixel(30, 80));
            Assert.True(Count(b, new Rectangle(100, 30, 100, 30), White) > 20);
            // SelectedIndex 1 picks the green rectangle, not the red one at index 0.
            Assert.Equal(Green, b.GetPixel(80, 80));
            Assert.Equal(Blue, b.GetPixel(120, 90));
        }
    }
}
