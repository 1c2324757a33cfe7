/*
 * Tests DrawEngine through the calls a host makes: creating, changing, finding, re-pointing,
 * deleting and collecting parts. Each test builds a part's XML with the Drawing helpers, loads it
 * into a new engine and then checks either a pixel of the bitmap Drawing.Draw returns or a member
 * read back from the part. Drawing.Draw caches a view per part ID the way DrawPart does. That
 * cache is why two tests check that a change, or a part made again under an old ID, shows on the
 * next draw. No engine is shared between tests.
 */
using System.Drawing;
using System.IO;
using FenriRa;
using Xunit;
using static HMI.Tests.Drawing;

namespace HMI.Tests
{
    /// <summary>The host's jobs through DrawEngine.</summary>
    public class EngineTests
    {
        /// <summary>
        /// An opaque red fill written as 0xAARRGGBB. Drawn, it reads back from GetPixel as
        /// Color.FromArgb(255, 255, 0, 0).
        /// </summary>
        const string Red = "<Color name=\"FillColor\">0xFFFF0000</Color>";

        [Fact]
        public void CreatePartKeepsItUnderItsIdAndRefusesADuplicateOrMalformedXml()
        {
            // The part is stored under ID 7, and an ID that was never used (8) reports no part.
            DrawEngine engine = Load(PartXml(Child("Rectangle", 0, 0, 10, 10, Red)), 7);
            Assert.True(engine.DoesPartExist(7));
            Assert.False(engine.DoesPartExist(8));
            // A second create under an ID already taken fails, even though its XML is valid.
            Assert.False(engine.CreatePartFromXML(7, "again", PartXml(""), ""));
            // XML cut off before its closing tags fails, and so does an element type the loader
            // does not know. The check on ID 8 afterwards shows a failed create leaves no part
            // behind.
            Assert.False(engine.CreatePartFromXML(8, "broken", "<Part><Float name=\"X\">0</Float><Array name=\"Children\">", ""));
            Assert.False(engine.CreatePartFromXML(9, "unknown", "<Part><Widget name=\"W\">1</Widget></Part>", ""));
            Assert.False(engine.DoesPartExist(8));
        }

        [Fact]
        public void PropertyChangeShowsOnTheNextDrawAndRefusesAPathWithoutValue()
        {
            // Child 0 is a red rectangle covering 10 to 60 on both axes, so pixel (30, 30) lies
            // inside it. Child 1 is a text, used to check that a string member changes as well.
            DrawEngine engine = Load(PartXml(Child("Rectangle", 10, 10, 50, 50, Red) + Child("Text", 0, 0, 10, 10, "<String name=\"Value\">a</String>")));
            Assert.Equal(Color.FromArgb(255, 255, 0, 0), Draw(engine, 1).GetPixel(30, 30));
            // The new colour must show on the next Draw, even though Drawing.Draw reuses the view
            // it cached on the first one.
            Assert.True(engine.PartPropertyChange(1, "Children[0].FillColor", "0xFF00FF00"));
            Assert.Equal(Color.FromArgb(255, 0, 255, 0), Draw(engine, 1).GetPixel(30, 30));
            Assert.True(engine.PartPropertyChange(1, "Children[1].Value", "b"));
            // FindObject also takes dotted indexes: Children.1.Value names the member written as
            // Children[1].Value.
            Assert.Equal("b", ((HMI.Core.CoreValue)Part(engine, 1).FindObject("Children.1.Value")).ValueAsString());
            // Each of these is refused: a path ending at a struct rather than a value, an index
            // past the two children, and a part ID that was never created.
            Assert.False(engine.PartPropertyChange(1, "Children[0]", "0xFF0000FF"));
            Assert.False(engine.PartPropertyChange(1, "Children[5].FillColor", "0xFF0000FF"));
            Assert.False(engine.PartPropertyChange(2, "Children[0].FillColor", "0xFF0000FF"));
        }

        [Fact]
        public void PartsAreDeletedCollectedAndTheirImagesFoundThroughTheImagePath()
        {
            // A new directory under the temp path, with the image in its images subfolder. The
            // part's starting image path (the directory itself) therefore does not reach the file.
            string dir = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
            Directory.CreateDirectory(dir + "/images");
            using (Bitmap blue = new Bitmap(4, 4))
            {
                using (Graphics g = Graphics.FromImage(blue)) g.Clear(Color.Blue);
                blue.Save(dir + "/images/lamp.png");
            }
            DrawEngine engine = Load(PartXml(Child("Image", 20, 20, 40, 40, "<String name=\"Source\">lamp.png</String>")), 1, dir);
            Assert.True(engine.GetPartImagePath(1, out string imagePath));
            Assert.Equal(dir, imagePath);
            // Looked up under dir, lamp.png is not found, so the image area keeps the black the
            // bitmap was cleared to. Once the image path points at images, the same pixel draws
            // blue.
            Assert.Equal(Color.FromArgb(255, 0, 0, 0), Draw(engine, 1).GetPixel(40, 40));
            engine.SetPartImagePath(1, dir + "/images");
            Assert.Equal(Color.FromArgb(255, 0, 0, 255), Draw(engine, 1).GetPixel(40, 40));
            // After a delete, the part and its image path are gone, and a second delete of the
            // same ID fails.
            Assert.True(engine.DeletePart(1));
            Assert.False(engine.DoesPartExist(1));
            Assert.False(engine.GetPartImagePath(1, out imagePath));
            Assert.False(engine.DeletePart(1));

            // One part goes into a separate engine, and one goes into this engine under ID 3 after
            // the delete. The test expects ForceMemoryCollection to remove part 3 as well.
            Load(PartXml(""), 2);
            engine.CreatePartFromXML(3, "p", PartXml(""), "");
            engine.ForceMemoryCollection();
            Assert.False(engine.DoesPartExist(3));
        }

        [Fact]
        public void AfterForceMemoryCollectionAPartUnderAnIdUsedBeforeIsDrawnAnew()
        {
            // The first part under ID 1 draws red, and its view stays cached under that ID.
            DrawEngine engine = Load(PartXml(Child("Rectangle", 0, 0, 50, 50, Red)));
            Assert.Equal(Color.FromArgb(255, 255, 0, 0), Draw(engine).GetPixel(20, 20));
            // After collection, ID 1 can be created again. The green pixel shows the new part is
            // drawn rather than the old red view.
            engine.ForceMemoryCollection();
            Assert.True(engine.CreatePartFromXML(1, "new", PartXml(Child("Rectangle", 0, 0, 50, 50, "<Color name=\"FillColor\">0xFF00FF00</Color>")), ""));
            Assert.Equal(Color.FromArgb(255, 0, 255, 0), Draw(engine).GetPixel(20, 20));
        }

        [Fact]
        public void TheExamplePartDrawsAndItsBarFollowsItsVariable()
        {
            // demo.xml is read from beside the test assembly, and that directory also serves as
            // the part's image path.
            string dir = Path.GetDirectoryName(typeof(EngineTests).Assembly.Location);
            DrawEngine engine = Load(File.ReadAllText(Path.Combine(dir, "demo.xml")), 1, dir);
            Bitmap b = Draw(engine, 1, 400, 300);
            // At load, child 7 holds the text 75, and the bar colour (green 0xC0) covers x 320 on
            // row 75.
            Assert.Equal("75", ((HMI.Core.CoreValue)Part(engine, 1).FindObject("Children[7].Value")).ValueAsString());
            Assert.Equal(Color.FromArgb(255, 0, 0xC0, 0), b.GetPixel(320, 75));
            // Lowering child 5's Variable to 30 shortens the bar: its colour leaves x 320 but
            // still covers x 240.
            Assert.True(engine.PartPropertyChange(1, "Children[5].Variable", "30"));
            b = Draw(engine, 1, 400, 300);
            Assert.NotEqual(Color.FromArgb(255, 0, 0xC0, 0), b.GetPixel(320, 75));
            Assert.Equal(Color.FromArgb(255, 0, 0xC0, 0), b.GetPixel(240, 75));
        }
    }
}
