using System.Drawing;
using FenriRa;
using Xunit;
using static HMI.Tests.Drawing;

namespace HMI.Tests
{
    /// <summary>The bar graph follows its Variable.</summary>
    public class PartViewTests
    {
        static readonly Color Black = Color.FromArgb(255, 0, 0, 0), Red = Color.FromArgb(255, 255, 0, 0);

        const string Fills = "<StandardLayoutParams name=\"LayoutParams\"><String name=\"X\">L</String><String name=\"Y\">T</String>" +
            "<String name=\"Width\">100%</String><String name=\"Height\">100%</String></StandardLayoutParams>";

        static string BarGraph(string variable) => PartXml(Child("BarGraphPart", 0, 0, 200, 40,
            "<String name=\"Orientation\">Horizontal</String><String name=\"DrawBarFrom\">Left</String>" +
            "<Double name=\"Min\">0</Double><Double name=\"Max\">200</Double><Float name=\"BarSizePercent\">100</Float>" +
            "<Double name=\"Variable\">" + variable + "</Double>" +
            "<Array name=\"Children\"><Group name=\"Inset\">" + Fills + "<Array name=\"Children\"><Rectangle name=\"Bar\">" + Fills +
            "<Color name=\"FillColor\">0xFFFF0000</Color></Rectangle></Array></Group></Array>" +
            "<Ref name=\"BarPath\">#Part:Children[0].Children[0]</Ref>"));

        [Fact]
        public void BarGraphFillsTheShareOfItsVariableWithinMinAndMax()
        {
            DrawEngine engine = Load(BarGraph("150"));
            Bitmap b = Draw(engine);
            Assert.Equal(Red, b.GetPixel(140, 20));
            Assert.Equal(Black, b.GetPixel(160, 20));
            Assert.True(engine.PartPropertyChange(1, "Children[0].Variable", "50"));
            b = Draw(engine);
            Assert.Equal(Red, b.GetPixel(40, 20));
            Assert.Equal(Black, b.GetPixel(60, 20));
            Assert.True(engine.PartPropertyChange(1, "Children[0].Variable", "500"));
            Assert.Equal(Red, Draw(engine).GetPixel(198, 20));
        }
    }
}
