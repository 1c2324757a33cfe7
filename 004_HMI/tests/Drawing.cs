using System.Collections.Generic;
using System.Drawing;
using System.Reflection;
using FenriRa;
using HMI.Core;
using HMI.Views;

namespace HMI.Tests
{
    /// <summary>
    /// Draws a part of a DrawEngine as DrawPart does (its cached view tree, BeforeDraw, Draw,
    /// AfterDraw), on the Graphics of a bitmap instead of a device context.
    /// </summary>
    static class Drawing
    {
        public static CoreStruct Part(DrawEngine engine, int partID)
        {
            var parts = (Dictionary<int, CoreStruct>)typeof(DrawEngine).GetField("partDictionary", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(engine);
            return parts[partID];
        }

        public static Bitmap Draw(DrawEngine engine, int partID = 1, int width = 200, int height = 120)
        {
            Bitmap bitmap = new Bitmap(width, height);
            using (Graphics g = Graphics.FromImage(bitmap))
            {
                g.Clear(Color.Black);
                // DrawPart points the views at the part's image path first.
                engine.GetPartImagePath(partID, out DrawEngine.currentPartImagePath);
                var views = (Dictionary<int, DisplayObjectView>)typeof(DrawEngine).GetField("partViewDictionary", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(engine);
                if (!views.TryGetValue(partID, out DisplayObjectView view))
                    views.Add(partID, view = ViewFactory.CreateViewForDisplayObject(Part(engine, partID), null));
                view.BeforeDraw(g);
                view.Draw(g);
                view.AfterDraw(g);
            }
            return bitmap;
        }

        public static DrawEngine Load(string xml, int partID = 1, string imagePath = "")
        {
            DrawEngine engine = new DrawEngine();
            Xunit.Assert.True(engine.CreatePartFromXML(partID, "part", xml, imagePath));
            return engine;
        }

        /// <summary>A Part of the given size with the given children.</summary>
        public static string PartXml(string children, int width = 200, int height = 120) =>
            "<Part><Float name=\"X\">0</Float><Float name=\"Y\">0</Float><Float name=\"Width\">" + width + "</Float><Float name=\"Height\">" + height + "</Float>" +
            "<Array name=\"Children\">" + children + "</Array></Part>";

        /// <summary>A child of the given type at x, y with the given size and members.</summary>
        public static string Child(string type, int x, int y, int width, int height, string members) =>
            "<" + type + "><Float name=\"X\">" + x + "</Float><Float name=\"Y\">" + y + "</Float><Float name=\"Width\">" + width + "</Float><Float name=\"Height\">" + height + "</Float>" + members + "</" + type + ">";
    }
}
