/*
 * Draws an arc outline whose angles come from core members. UpdateMember stores StartAngle and
 * SweepAngle as floats, and Draw strokes the arc inside a rectangle at the origin sized by width
 * and height.
 */
using System;
using System.Drawing;
using HMI.Core;
using HMI.Utils;

namespace HMI.Views
{
    class ArcView: PaintedObjectView
    {
        protected float  startAngle;
        protected float  sweepAngle;

        public ArcView(CoreStruct coreStruct, DisplayObjectView theParentView=null)
            : base(coreStruct, theParentView)
        {
            
        }

        public override void UpdateMember(CoreObject member)
        {
            base.UpdateMember(member);
            try
            {
                // Members with other names are left to the base call. An exception from the cast
                // or conversion is only traced, so the previous angle stays in use.
                switch (member.Name)
                {
                    case "StartAngle":
                        startAngle = ((CoreValue)member).ValueAsFloat();
                        break;
                    case "SweepAngle":
                        sweepAngle = ((CoreValue)member).ValueAsFloat();
                        break;
                }
            }
            catch (Exception)
            {
                Trace.Debug("Error in UpdateMember() for ArcView");
            }
        }

        public override void Draw(Graphics g)
        {
            if (isVisible == false) return;

            // The rectangle starts at 0,0, so the arc is placed only by whatever transform g
            // carries.
            RectangleF r = new RectangleF(0,0, width, height);
 
            // Without a stroke paint nothing is drawn; the fill paint is not used here.
            if (strokePaint != null)
            {
                g.DrawArc(strokePaint, r, startAngle, sweepAngle);
            }

        }


    }
}
