/*
 * Keeps parts parsed from XML strings under integer IDs, each with an image path and a view that
 * is built on first draw, and renders them onto a device context given as a handle.
 * CreatePartFromXML fills a CoreStruct through CoreObjectFactory; DrawPart creates and caches the
 * view on first use. Changing a property value or an image path drops the cached view, so the next
 * draw rebuilds it from the current struct. The static currentPartImagePath is set to the part's
 * path just before its view is created and drawn. Exceptions are traced and reported as false or
 * an early return.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using System.Xml;
using System.Drawing;
using System.Drawing.Drawing2D;
using HMI.Core;
using HMI.Views;
using HMI.Drawing;
using HMI.AnimationRules;
using HMI.Utils;
namespace FenriRa
{
    public class DrawEngine : IDrawEngine
    {
        public Graphics g;
        Dictionary<Int32, CoreStruct> partDictionary;
        Dictionary<Int32, DisplayObjectView> partViewDictionary;
        Dictionary<Int32, String> partImagePath;
        /// <summary>
        /// Static, so it is shared by every DrawEngine instance; DrawPart overwrites it for each
        /// part it draws, with "" when the part has no path.
        /// </summary>
        public static String currentPartImagePath;
        public DrawEngine()
        {
            partDictionary = new Dictionary<int, CoreStruct>();
            partViewDictionary = new Dictionary<int, DisplayObjectView>();
            partImagePath = new Dictionary<Int32, string>();
        }
        /// <summary>
        /// Drops every part with its cached view and image path, so a part created afterwards
        /// under an ID used before gets a view of its own.
        /// </summary>
        public void Dispose()
        {
            partDictionary.Clear();
            partViewDictionary.Clear();
            partImagePath.Clear();
            currentPartImagePath = "";
        }
        public void ForceMemoryCollection()
        {
            Dispose();
            GC.Collect();
        }
        /// <summary>
        /// Each part gets its own DrawPart call and its own Graphics from the handle; DrawPart
        /// catches its own exceptions, so a failing part does not stop the others.
        /// </summary>
        public void Draw(Int32 hDC)
        {
            try
            {
                foreach (KeyValuePair<Int32, CoreStruct> part in partDictionary)
                {
                    
                    DrawPart(hDC, part.Key);
                  
                }
            }
            catch (Exception e)
            {
                Trace.Debug(e.Message);
                return;
            }
           
        }
        public Boolean DrawPart(Int32 hDC, Int32 partID)
        {
            try
            {
                using (Graphics graphics = Graphics.FromHdc(new IntPtr(hDC)))
                {
                    graphics.SmoothingMode = SmoothingMode.AntiAlias;
                    graphics.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAliasGridFit;
                    CoreStruct partStruct;
                    if (partDictionary.TryGetValue(partID, out partStruct))
                    {
                        // TryGetValue sets the out value to null on a miss, hence the reset to "".
                        if (!partImagePath.TryGetValue(partID, out currentPartImagePath))
                        {
                            currentPartImagePath = "";
                        }
                        DisplayObjectView view;
                        // A view exists only after a first draw and is reused until DeletePartView
                        // removes it.
                        if (!partViewDictionary.TryGetValue(partID, out view))
                        {
                            view = ViewFactory.CreateViewForDisplayObject(partStruct, null);
                            partViewDictionary.Add(partID, view);
                        }
                        view.BeforeDraw(graphics);
                        view.Draw(graphics);
                        view.AfterDraw(graphics);
                        return true;
                    }
                    else
                        return false;
                }
            }
            catch (Exception e)
            {
                Trace.Debug(e.Message);
                return false;
            }
        }

        public Boolean CreatePartFromXML(Int32 partID, String partNameToLoad, String partXml, String imagePath)
        {
            Boolean result = false;
            try
            {
                Byte[] byteArray = Encoding.Unicode.GetBytes(partXml);
                using (MemoryStream stream = new MemoryStream(byteArray))
                {
                    CoreStruct coreStruct = null;
                 

                    using (XmlTextReader r = new XmlTextReader(stream))
                    {
                        // With no resolver, external DTDs and entities are not fetched.
                        r.XmlResolver = null;
                        // Whitespace nodes are skipped, so the factory loops see only elements,
                        // text and end elements.
                        r.WhitespaceHandling = WhitespaceHandling.None;
                        r.MoveToContent();
                        if (r.NodeType.Equals(XmlNodeType.Element))
                        {
                            // The root element's local name becomes the type name and
                            // partNameToLoad its name; the root's attributes are not read.
                            coreStruct = new CoreStruct(partNameToLoad, r.LocalName);
                            if (coreStruct != null)
                            {
                                // Stepping inside the root makes ParseObjectMembers take the first
                                // child's depth minus one, the root's depth, so parsing stops at
                                // the root's end element.
                                r.Read();
           
                                // Pushing the struct lets "@Part:" and "#Part:" references in the
                                // members resolve against this part.
                                CoreObjectFactory.AddPart(coreStruct);
                                CoreObjectFactory.ParseObjectMembers(r, coreStruct);
                                // Add throws on a duplicate ID; that is caught below and returns
                                // false, and RemoveAllParts is then skipped so the pushed part
                                // stays until the next load clears it. An image path set for the
                                // ID beforehand is replaced.
                                partDictionary.Add(partID, coreStruct);
                                partImagePath[partID] = imagePath;
                                CoreObjectFactory.RemoveAllParts();
                                Trace.Debug("Parsing Part done");
                                result = true;
                            }
                        }
                    }
                    // Stays false when the content does not start with an element.
                    return result;
                }
            }
            catch (Exception e)
            {
                Trace.Debug(e.Message);
                return false;
            }

           
        }
        /// <summary>
        /// The view is unsubscribed before it is dropped; returns false when no view is cached.
        /// </summary>
        public Boolean DeletePartView(Int32 partID)
        {
            DisplayObjectView view;
            if (partViewDictionary.TryGetValue(partID, out view))
            {
                view.UnsubscribeFromNotifications();
                return partViewDictionary.Remove(partID);
            }
            return false;
        }
        /// <summary>
        /// The return value reflects only whether the part itself was removed.
        /// </summary>
        public Boolean DeletePart(Int32 partID)
        {
            DeletePartView(partID);
            partImagePath.Remove(partID);
            return partDictionary.Remove(partID);
        }
        /// <summary>
        /// Returns true whenever the path names a CoreValue, even if the value is unchanged. It
        /// returns false for an unknown ID or path, a non-value member, or a value SetStringValue
        /// rejects.
        /// </summary>
        public Boolean PartPropertyChange(Int32 partID, String propertyPath, String value)
        {
            Boolean result = false;
            try
            {
                CoreStruct coreStruct;
                if (partDictionary.TryGetValue(partID, out coreStruct))
                {
                    CoreObject coreObject = coreStruct.FindObject(propertyPath);
                    if (coreObject != null && coreObject is CoreValue)
                    {
                        String current = ((CoreValue)coreObject).ValueAsString();
                        // Comparison is on string forms, so for example "1.0" against a stored 1
                        // may still count as a change and rebuild the view.
                        if ( current != value)
                        {
                            ((CoreValue)coreObject).SetStringValue(value);
                            DeletePartView(partID);
                        }
                        result = true;
                    }
                }
            }
            catch (Exception e)
            {
                Trace.Debug(e.Message);
                return false;
            }
            return result;
        }
        public Boolean DoesPartExist(Int32 partID)
        {
            CoreStruct partStruct;
            if (partDictionary.TryGetValue(partID, out partStruct))
            {
                return true;
            }
            return false;
        }

        public bool GetPartImagePath(Int32 partID, out String imagePath)
        {
            return partImagePath.TryGetValue(partID, out imagePath);
        }

        /// <summary>
        /// Adds an entry even for an ID with no part; dropping the view makes the next DrawPart
        /// rebuild it while currentPartImagePath holds the new path.
        /// </summary>
        public void SetPartImagePath(Int32 partID, String imagePath)
        {
            partImagePath[partID] = imagePath;
            DeletePartView(partID);
        }

     }
}
