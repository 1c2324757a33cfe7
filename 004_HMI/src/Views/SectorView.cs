using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using HMI.Core;
using HMI.Utils;

namespace HMI.Views
{
    /// <summary>
    /// A sector of the ellipse in the view's rectangle, from StartAngle over SweepAngle (as
    /// PieView), cut back to a ring band by InnerRadius, a percent of the outer radius (as
    /// ShellView); 0 gives the whole pie slice.
    /// </summary>
    class SectorView : PieView
    {
        protected float innerRadiusPercent;

        public SectorView(CoreStruct coreStruct, DisplayObjectView theParentView = null)
            : base(coreStruct, theParentView)
        {
        }

        public override void UpdateMember(CoreObject member)
        {
            base.UpdateMember(member);
            try
            {
                if (member.Name == "InnerRadius")
                    innerRadiusPercent = ((CoreValue)member).ValueAsFloat();
            }
            catch (Exception)
            {
                Trace.Debug("Error in UpdateMember() for SectorView");
            }
        }

        public override void Draw(Graphics g)
        {
            if (!isVisible) return;
            if (innerRadiusPercent <= 0)
            {
                base.Draw(g);
                return;
            }

            RectangleF outer = new RectangleF(0, 0, width, height);
            RectangleF inner = RectangleF.Inflate(outer, -width * (100 - innerRadiusPercent) / 200, -height * (100 - innerRadiusPercent) / 200);
            using (GraphicsPath path = new GraphicsPath())
            {
                path.AddArc(outer, startAngle, sweepAngle);
                path.AddArc(inner, startAngle + sweepAngle, -sweepAngle);
                path.CloseFigure();
                if (fillPaint != null)
                    g.FillPath(fillPaint, path);
                if (strokePaint != null)
                    g.DrawPath(strokePaint, path);
            }
        }
    }
}
