/*
 * Draws an open line through a flat list of coordinates and stores it as a GraphicsPath. When the
 * Points member arrives, PathFromPoints builds the path and writes the path's bounding box back
 * into the model's X, Y, Width and Height. It then refreshes those members and rebuilds the path
 * offset by the view's x and y. Draw strokes the stored path.
 */
using System;
using System.Collections.Generic;
using System.Drawing.Drawing2D;
using System.Linq;

using HMI.Core;

using System.Drawing;

using HMI.App;
using HMI.Utils;

namespace HMI.Views
{
    class PolyLineView : PaintedObjectView
    {
        /// <summary>
        /// The path is replaced on each Points update and disposed before it is replaced.
        /// </summary>
        protected GraphicsPath path;

        public PolyLineView(CoreStruct coreStruct, DisplayObjectView theParentView = null) : base(coreStruct, theParentView)
        {
        }


        /// <summary>
        /// This method is how the CoreModel notifies each view which of its members has been updated.
        /// </summary>
        /// <param name="member"></param>
        public override void UpdateMember(CoreObject member)
        {
            base.UpdateMember(member);

            try
            {
                switch (member.Name)
                {
                    case "Points":
                        // The previous path is released before a new one is built.
                        if (path != null)
                            path.Dispose();
                        path = PathFromPoints(member);
                        break;
                    default:
                        break;
                }

            }
            catch (Exception theException)
            {
                Trace.Debug("Error in UpdateMember() for PolyLineView");
            }

        }

        /// <summary>
        /// Reads the array as pairs: x0, y0, x1, y1 and so on. Returns null when the member is not
        /// a float array and an empty path when the count is below 4 or odd.
        /// </summary>
        virtual protected GraphicsPath PathFromPoints(CoreObject coreObj)
        {
            try
            {
                CoreArray coreArray = (CoreArray)coreObj;
                float[] floatArray = coreArray.GetValuesAsFloatArray();
                if (floatArray != null)
                {
                    Trace.Info("2:coords=" + floatArray);
                    GraphicsPath gp = new GraphicsPath();
                    if (floatArray.Length >= 4 && floatArray.Length % 2 == 0)
                    {
                        // Figure out width and height
                        List<PointF> pointFs = new List<PointF>();
                        for (int i = 0; i < floatArray.Length; i += 2)
                        {
                            pointFs.Add(new PointF(floatArray[i], floatArray[i + 1]));
                        }
                        gp.AddLines(pointFs.ToArray());

                        if (gp != null)
                        {
                            // *** This seems rather obtuse for setting a rect value
                            RectangleF bounds = new RectangleF();
                            bounds = gp.GetBounds();

                            // *** Update the model from the view
                            coreStruct.GetMemberValue("X").SetFloatValue(bounds.Left);
                            coreStruct.GetMemberValue("Y").SetFloatValue(bounds.Top);
                            coreStruct.GetMemberValue("Width").SetFloatValue(bounds.Width);
                            coreStruct.GetMemberValue("Height").SetFloatValue(bounds.Height);

                            // These calls refresh the view's own position and size fields from the
                            // values just written, before the offset points below read x and y.
                            UpdateMemberByName("X");
                            UpdateMemberByName("Y");
                            UpdateMemberByName("Width");
                            UpdateMemberByName("Height");


                            // *** Update the path itself relative to the new coords of the bounds
                            gp.Dispose();
                            gp = new GraphicsPath();
                            List<PointF> newPoints = new List<PointF>();
                            for (int i = 0; i < floatArray.Length; i += 2)
                            {
                                // Points are shifted by the view's current x and y. If those are
                                // 10 and 20, the example points become (0,0) and (20,40).
                                newPoints.Add(new PointF(floatArray[i] - x, floatArray[i + 1] - y));
                            }
                            gp.AddLines(newPoints.ToArray());

                        }

                    }
                    return gp;
                }
                else
                {
                    return null;
                }
            }
            catch (Exception theException)
            {
                // This would indicate that coreObj wasn't really an array
                return null;
            }
        }


        public override void Draw(Graphics g)
        {
            if (!isVisible)
            {
                return;
            }

            // Nothing is drawn until both a path and a stroke paint exist.
            if (path != null && strokePaint != null)
            {
               g.DrawPath(strokePaint, this.path); 
            }
        }
    }
}
