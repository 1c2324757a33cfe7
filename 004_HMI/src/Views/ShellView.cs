/*
 * Draws a circular shell either as a full ellipse or as a ring-like arc with a gap. UpdateMember
 * copies members of the backing struct into fields by name, deriving the start angle from rotation
 * and sweep together. Draw uses those fields with the size and fill and stroke paints from
 * PaintedObjectView, and falls back to a full ellipse whenever the arc does not fit.
 */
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
        /// <summary>
        /// Percent of the outer radius, which is half the width; 50 means half of it.
        /// </summary>
        protected float innerRadiusPercent;
        protected float borderWidth;
        protected float cornerRadius;
        /// <summary>
        /// True at start, so a shell draws as an ellipse until a MeterShape member says otherwise.
        /// </summary>
        protected bool isFullCircle = true;
        #endregion Size and Location

        #region Setup
        public ShellView(CoreStruct coreStruct, DisplayObjectView theParentView = null)
            : base(coreStruct, theParentView)
        {
        }
        #endregion

        #region Painting
        /// <summary>
        /// Rotation and sweep both feed the start angle, so it is recomputed on either using the
        /// other field's current value, and their arrival order does not matter. A member that is
        /// not a CoreValue throws InvalidCastException, which is only logged.
        /// </summary>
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
                        // Any shape other than Circle selects the arc path.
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
                // The arc is sized from the width alone, while the ellipse cases fill the whole
                // width and height.
                float outerRadius = width / 2;
                float innerRadius = (innerRadiusPercent / 100) * outerRadius;
                // Half-angles in degrees that the border spans at the outer and inner edges:
                // border 5 on radius 50 gives asin(0.1), about 5.74. A ratio above 1 gives NaN,
                // and the fit check sends such borders to the ellipse.
                float outerBorderAngle = (float)Math.Asin(borderWidth / outerRadius) * 180 / (float)Math.PI;
                float innerBorderAngle = (float)Math.Asin(borderWidth / (innerRadius + borderWidth)) * 180 / (float)Math.PI;

                // Open angle left by the sweep: sweep 270 gives 90, and sweeps of 360 or 0 give 0.
                float gapSweep = (360 - sweepAngle) % 360;
                // Distance from the centre to where the border edges meet on the gap's midline:
                // border 5 with gap 90 gives 5 / sin 45°, about 7.07, and a zero gap gives
                // infinity.
                float gapCornerDistance = (float)(borderWidth / Math.Sin(Util.DegreesToRadians(gapSweep / 2)));
                // A shape that cannot be built at this size is drawn as a full circle for this draw
                // only, so the arc comes back once the shell is large enough.
                if (borderWidth > outerRadius || ((gapCornerDistance > outerRadius) && sweepAngle > 180) || (innerRadius + borderWidth > outerRadius))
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
                    // Gap midline, half the gap behind the start angle.
                    float gapMiddleAngle = startAngle - gapSweep / 2;
                    float gapMiddleRadians = Util.DegreesToRadians(gapMiddleAngle);
                    // Outer edge, widened at both ends by the outer border angle.
                    gp.AddArc(rec, startAngle - outerBorderAngle, sweepAngle + (outerBorderAngle * 2));
                    RectangleF innerRect;
                    if (borderWidth > innerRadius + borderWidth)//particular case (can't make it with the arc)
                    {
                        gp.AddLine(gp.GetLastPoint(), new PointF((float) (centerX + Math.Cos(gapMiddleRadians) * borderWidth), (float)(centerY + Math.Sin(gapMiddleRadians) * borderWidth)));

                    }
                    else if (gapCornerDistance >= innerRadius + borderWidth && sweepAngle > 180)//particular case (can't make it with the arc)
                    {
                        // When the corner point lies beyond the inner edge, a line to it on the
                        // gap midline replaces the inner arc.
                        gp.AddLine(gp.GetLastPoint(), new PointF((float)(centerX + Math.Cos(gapMiddleRadians) * gapCornerDistance), (float)(centerY + Math.Sin(gapMiddleRadians) * gapCornerDistance)));
                    }
                    else
                    {
                        innerRect = new RectangleF(centerX - (innerRadius + borderWidth), centerY - (innerRadius + borderWidth), (innerRadius * 2) + (borderWidth * 2), 2 * (innerRadius + borderWidth));
                        // Inner circle runs through the gap from past the sweep end round to
                        // before the start, so the gap is cut out only beyond innerRadius plus
                        // borderWidth.
                        gp.AddArc(innerRect, startAngle + sweepAngle + innerBorderAngle, 360 - (sweepAngle) - (innerBorderAngle * 2));
                    }
                    gp.CloseFigure();
                    if (fillPaint != null)
                        g.FillPath(fillPaint, gp);
                    if (strokePaint != null)
                        g.DrawPath(strokePaint, gp);
                    float borderRatio = borderWidth / outerRadius;
                    if (Math.Abs(borderRatio) > 1)
                    {
                        if (fillPaint != null)
                            using (Pen pen = new Pen(fillPaint))
                                g.DrawEllipse(pen, rect);
                        if (strokePaint != null)
                            g.DrawEllipse(strokePaint, rect);
                    }
                }
                // Releases the path on both branches of the fit check.
                gp.Dispose();

            }
        }

        #endregion
    }
}
