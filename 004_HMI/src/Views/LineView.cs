/*
 * Draws a straight line whose endpoints come from the struct's Points member. UpdateMember stores
 * the coordinates and rewrites X, Y, Width and Height as the bounding box of the endpoints. Draw
 * then paints the line in coordinates relative to that box.
 */
using System;
using System.Linq;
using System.Drawing;
using HMI.Core;
using HMI.Utils;

namespace HMI.Views
{
    /// <summary>
    /// NOTE: rotation and transforms are not yet supported for LineViews
    /// </summary>
    class LineView : PaintedObjectView
    {
        //---------------------------------------------
        protected float[] coords;

        //----------------------------------------------------------------------
        public LineView(CoreStruct coreStruct, DisplayObjectView theParentView = null) : base(coreStruct, theParentView)
        {
        }


        //---------------------------------------------------------------------
        public override void UpdateMember(CoreObject member)
        {
            base.UpdateMember(member);

            try
            {
                switch (member.Name)
                {
                    case "Points":
                        {
                            // Only the first four values are used, as x1, y1, x2, y2. A failed
                            // cast throws and is caught below; fewer than four values are ignored.
                            CoreArray coreArray = (CoreArray)member;
                            float[] values = coreArray.GetValuesAsFloatArray();
                            if (values.Length < 4)
                                break;
                            // The whole array is kept, but Draw reads only indexes 0 to 3; points
                            // (10, 40, 50, 20) give X 10, Y 20, Width 40 and Height 20.
                            coords = values;
                            // The four box writes share one transaction so they are applied as a
                            // single batch.
                            coreStruct.BeginTransaction();
                            coreStruct.SetMemberFloatValue("X", Math.Min(coords[0], coords[2]));
                            coreStruct.SetMemberFloatValue("Y", Math.Min(coords[1], coords[3]));
                            coreStruct.SetMemberFloatValue("Width", Math.Max(coords[0], coords[2]) - Math.Min(coords[0], coords[2]));
                            coreStruct.SetMemberFloatValue("Height", Math.Max(coords[1], coords[3]) - Math.Min(coords[1], coords[3]));
                            coreStruct.EndTransaction();
                            break;
                        }
                    default: break;
                }
            }
            catch (Exception)
            {
                Trace.Debug("Error in UpdateMember() for LineView");
            }
        }



        //----------------------------------------------------------------------
        public override void Draw(Graphics g)
        {
            if (!isVisible)
                return;

            // Nothing is drawn until a Points update with four or more values has set coords and a
            // stroke paint exists. The endpoints are shifted by the view's x and y, so the example
            // line runs from (0, 20) to (40, 0).
            if(strokePaint != null && coords != null)
                g.DrawLine(strokePaint, coords[0] - x, coords[1] - y, coords[2] - x, coords[3] - y);
        }

    }
}
