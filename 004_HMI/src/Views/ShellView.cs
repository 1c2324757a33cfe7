using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using HMI.Core;
using HMI.Utils;

namespace HMI.Views
{
    class ShellView : PaintedObjectView
    {
        #region Properties

        protected float startAngle;
        protected float sweepAngle;
        protected float rotationAngle;
        protected float innerRadiusPercent;
        protected float borderWidth;
        protected float cornerRadius;
        protected bool isFullCircle = true;
        #endregion Size and Location

        #region Setup
        public ShellView(CoreStruct coreStruct, DisplayObjectView theParentView = null)
            : base(coreStruct, theParentView)
        {
        }
        #endregion

        #region Painting
        public override void UpdateMember(CoreObject member)
        {
            base.UpdateMember(member);

            try
            {
                switch (member.Name)
                {
                    case "RotationAngle":
                        rotationAngle = ((CoreValue)member).ValueAsFloat();
                        startAngle = (float)Util.CalculateStartAngleFromSweepAndRotation(rotationAngle, sweepAngle);
                        break;
                    case "SweepAngle":
                        sweepAngle = ((CoreValue)member).ValueAsFloat();
                        startAngle = (float)Util.CalculateStartAngleFromSweepAndRotation(rotationAngle, sweepAngle);
                        break;
                    case "InnerRadius":
                        innerRadiusPercent = ((CoreValue)member).ValueAsFloat();
                        break;
                    case "BorderWidth":
                        borderWidth = ((CoreValue)member).ValueAsFloat();
                        break;
                    case "CornerRadius":
                        cornerRadius = ((CoreValue)member).ValueAsFloat();
                        break;
                    case "MeterShape":
                        isFullCircle = (Enums.ParseCircularGaugeShape(((CoreValue)member).ValueAsString()) == CircularGaugeShape.Circle);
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
            if (!isVisible) return;

            RectangleF rect = new RectangleF(0, 0, width, height);
            if (isFullCircle)
            {
                if (fillPaint != null)
                    g.FillEllipse(fillPaint, rect);
                if (strokePaint != null)
                    g.DrawEllipse(strokePaint, rect);
            }
            else
            {
                float centerX = width / 2;
                float centerY = height / 2;

                GraphicsPath gp = new GraphicsPath();
                float WX = width / 2;
                float IR = (innerRadiusPercent / 100) * WX;
                float OAngle1 = (float)Math.Asin(borderWidth / WX) * 180 / (float)Math.PI;
                float IAngle1 = (float)Math.Asin(borderWidth / (IR + borderWidth)) * 180 / (float)Math.PI;

                float HSweep = (360 - sweepAngle) % 360;
                float x1 = (float)(borderWidth / Math.Sin((double)(Util.DegreesToRadians(HSweep / 2))));
                // A shape that cannot be built at this size is drawn as a full circle for this draw
                // only, so the arc comes back once the shell is large enough.
                if (borderWidth > WX || ((x1 > WX) && sweepAngle > 180) || (IR + borderWidth > WX))
                {
                    if (fillPaint != null)
                        g.FillEllipse(fillPaint, new RectangleF(0, 0, width, height));
                    if (strokePaint != null)
                        g.DrawEllipse(strokePaint, new RectangleF(0, 0, width, height));
                }
                else
                {
                    isFullCircle = false;

                    RectangleF rec = new RectangleF(0, 0, width, height);
                    float HstartAngle = startAngle - HSweep / 2;
                    float xx = Util.DegreesToRadians(HstartAngle);
                    gp.AddArc(rec, startAngle - OAngle1, sweepAngle + (OAngle1 * 2));
                    RectangleF rec1;
                    if (borderWidth > IR + borderWidth)//particular case (can't make it with the arc)
                    {
                        gp.AddLine(gp.GetLastPoint(), new PointF((float) (centerX + Math.Cos(xx) * borderWidth), (float)(centerY + Math.Sin(xx) * borderWidth)));

                    }
                    else if (x1 >= IR + borderWidth && sweepAngle > 180)//particular case (can't make it with the arc)
                    {
                        gp.AddLine(gp.GetLastPoint(), new PointF((float)(centerX + Math.Cos(xx) * x1), (float)(centerY + Math.Sin(xx) * x1)));
                    }
                    else
                    {
                        rec1 = new RectangleF(centerX - (IR + borderWidth), centerY - (IR + borderWidth), (IR * 2) + (borderWidth * 2), 2 * (IR + borderWidth));
                        gp.AddArc(rec1, startAngle + sweepAngle + IAngle1, 360 - (sweepAngle) - (IAngle1 * 2));
                    }
                    gp.CloseFigure();
                    if (fillPaint != null)
                        g.FillPath(fillPaint, gp);
                    if (strokePaint != null)
                        g.DrawPath(strokePaint, gp);
                    float rrr = borderWidth / WX;
                    if (Math.Abs(rrr) > 1)
                    {
                        if (fillPaint != null)
                            using (Pen pen = new Pen(fillPaint))
                                g.DrawEllipse(pen, rect);
                        if (strokePaint != null)
                            g.DrawEllipse(strokePaint, rect);
                    }
                }
                gp.Dispose();

            }
        }

        #endregion
    }
}
