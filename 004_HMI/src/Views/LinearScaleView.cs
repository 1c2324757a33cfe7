/*
 * Draws a straight ruler-style scale of tick marks inside the view's width and height, horizontal
 * or vertical. UpdateMember receives model members one at a time and copies them into the public
 * fields, creating each tick Paint the first time its color arrives. Draw then reads those fields
 * and picks the horizontal or vertical pair of helpers. Each helper places evenly spaced filled
 * rectangles as fractions of the view size. Major ticks span the full cross-axis, while minor
 * ticks are shortened and aligned within it.
 */
using System;

using HMI.Core;

using System.Drawing;
using System.Drawing.Drawing2D;

using HMI.App;
using HMI.Utils;
using HMI.Layouts;

namespace HMI.Views
{
    class LinearScaleView : PaintedObjectView
    {
        public Orientation orientation;
        /// <summary>
        /// Number of equal spans along the scale; N divisions produce N+1 major ticks, one at each
        /// end.
        /// </summary>
        public int majorTickDivisions;
        /// <summary>
        /// Number of minor spans inside each major span; minor positions that coincide with a major
        /// tick are not drawn.
        /// </summary>
        public int minorTickDivisions;

        public float majorTickThickness;
        public Paint majorTickPaint;
        /// <summary>
        /// Read only by vertical scales, to place the minor ticks across the width.
        /// </summary>
        public HorizAlign minorTickHorizAlign;
        /// <summary>
        /// Read only by horizontal scales, to place the minor ticks across the height.
        /// </summary>
        public VertAlign minorTickVertAlign;
        public float minorTickThickness;
        /// <summary>
        /// Minor tick length as a percentage of the cross-axis size: height when horizontal, width
        /// when vertical.
        /// </summary>
        public float minorTickLengthPercent;
        public Paint minorTickPaint;


        public LinearScaleView(CoreStruct coreStruct, DisplayObjectView theParentView = null) : base(coreStruct, theParentView)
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
                    case "Orientation":
                        // The orientation string is parsed into the enum that Draw switches on.
                        orientation = Enums.ParseOrientation(((CoreValue)member).ValueAsString(false));
                        break;
                    case "MajorTickDivisions":
                        majorTickDivisions = ((CoreValue)member).ValueAsInt();
                        break;
                    case "MajorTickStrokeWidth":
                        majorTickThickness = ((CoreValue)member).ValueAsFloat();
                        break;
                    case "MajorTickStrokeColor":
                        {
                            // Color members may be references, so they are resolved to the
                            // underlying value first; anything that does not resolve to a color
                            // leaves the current paint unchanged.
                            CoreValue colorVal = CoreValueRef.DereferenceValue((CoreValue)member);
                            if (colorVal is CoreValueColor)
                            {
                                // The Paint is created only once, and later color updates change
                                // that same object.
                                AllocateMajorTickStrokePaint();
                                majorTickPaint.SetColor(colorVal as CoreValueColor);
                            }
                            break;
                        }
                    case "MinorTickDivisions":
                        minorTickDivisions = ((CoreValue)member).ValueAsInt();
                        break;
                    case "MinorTickStrokeWidth":
                        minorTickThickness = ((CoreValue)member).ValueAsFloat();
                        break;
                    case "MinorTickStrokeColor":
                        {
                            CoreValue colorVal = CoreValueRef.DereferenceValue((CoreValue)member);
                            if (colorVal is CoreValueColor)
                            {
                                AllocateMinorTickStrokePaint();
                                minorTickPaint.SetColor(colorVal as CoreValueColor);
                            }
                            break;
                        }
                    case "MinorTickStrokeLength":
                        minorTickLengthPercent = ((CoreValue)member).ValueAsFloat();
                        break;
                    case "MinorTickAlignment":
                        // The alignment is stored by the orientation already set when this member
                        // arrives, so Orientation has to be applied first for the value to land in
                        // the field that Draw reads.
                        if (orientation == Orientation.Horizontal)
                        {
                            minorTickVertAlign = Enums.ParseVertAlign(((CoreValue)member).ValueAsString(false));
                        }
                        else
                        {
                            minorTickHorizAlign = Enums.ParseHorizAlign(((CoreValue)member).ValueAsString(false));
                        }
                        break;
                    default:
                        break;
                }

            }
            catch (Exception theException)
            {
                // A failed cast or parse is only traced, so the field keeps its previous value.
                Trace.Debug("Error in UpdateMember() for LinearScaleView");
            }

        }

        /// <summary>
        /// Creates the Paint on first use, so repeated color updates reuse one object.
        /// </summary>
        protected void AllocateMajorTickStrokePaint()
        {
            if (majorTickPaint == null)
            {
                majorTickPaint = new Paint();
            }
        }

        protected void AllocateMinorTickStrokePaint()
        {
            if (minorTickPaint == null)
            {
                minorTickPaint = new Paint();
            }
        }


        public override void Draw(Graphics context)
        {
            Trace.Debug("*** Draw LinearScaleView");
            if (!isVisible)
            {
                return;
            }

            // Any other orientation value draws nothing.
            switch (orientation)
            {
                case Orientation.Horizontal:
                    DrawMajorTicksHoriz(context);
                    DrawMinorTicksHoriz(context);
                    break;
                case Orientation.Vertical:
                    DrawMajorTicksVert(context);
                    DrawMinorTicksVert(context);
                    break;
                default:
                    break;
            }


        }

        protected void DrawMajorTicksHoriz(Graphics context)
        {
            // Half the thickness is subtracted from each position, so every tick is centered on
            // its exact fraction of the length.
            float thickOffset = majorTickThickness / 2.0f;
            // Example: 4 divisions, width 200 and thickness 2 give ticks at x = -1, 49, 99, 149
            // and 199, each 2 wide and full height.
            for (int i = 0; i < majorTickDivisions + 1; i++)
            {
                float f = (float)i / (float)majorTickDivisions;
                float xft = f * width;
                RectangleF rf = new RectangleF(xft - thickOffset, 0, majorTickThickness, height);
                GraphicsPath gp = new GraphicsPath();
                gp.AddRectangle(rf);
                FillPathWithPaint(context, gp, majorTickPaint);
                gp.Dispose();
            }
        }

        protected void DrawMajorTicksVert(Graphics context)
        {
            float thickOffset = majorTickThickness / 2.0f;
            for (int i = 0; i < majorTickDivisions + 1; i++)
            {
                float f = (float)i / (float)majorTickDivisions;
                float yft = f * height;
                RectangleF rf = new RectangleF(0, yft - thickOffset, width, majorTickThickness);
                GraphicsPath gp = new GraphicsPath();
                gp.AddRectangle(rf);
                FillPathWithPaint(context, gp, majorTickPaint);
                gp.Dispose();
            }
        }

        protected void DrawMinorTicksHoriz(Graphics context)
        {
            float thickOffset = minorTickThickness / 2.0f;
            // Example: height 40 at 50 percent gives a tick 20 tall. Its top is 10 for Middle, 0
            // for Top and 20 for Bottom.
            float minorTickHeight = height * (minorTickLengthPercent / 100.0F);
            float top;
            switch (minorTickVertAlign)
            {
                case VertAlign.Top:
                    top = 0;
                    break;
                case VertAlign.Middle:
                    top = (height / 2.0F) - (minorTickHeight / 2.0F);
                    break;
                case VertAlign.Bottom:
                    top = height - minorTickHeight;
                    break;
                default:
                    // Any unrecognised alignment is centered, the same as Middle.
                    top = (height / 2.0F) - (minorTickHeight / 2.0F);
                    break;
            }

            // *** This is going to draw a minor tick where the major tick was but that's okay
            int majorAndMinorPlusOne = (majorTickDivisions * minorTickDivisions) + 1;
            // The total count of minor steps is major times minor divisions. Example: 4 and 5 give
            // i = 1 to 20 and f = i / 20.
            for (int i = 1; i < majorAndMinorPlusOne; i++)
            {
                // Multiples of the minor division count fall on major ticks and are skipped. In
                // the 4×5 example, i = 5, 10, 15 and 20 are skipped, leaving 16 minor ticks.
                if (i % minorTickDivisions != 0)
                {
                    float f = (float)(i) / (float)(majorAndMinorPlusOne - 1);
                    float xft = f * width;
                    RectangleF rf = new RectangleF(xft - thickOffset, top, minorTickThickness, minorTickHeight);
                    GraphicsPath gp = new GraphicsPath();
                    gp.AddRectangle(rf);
                    FillPathWithPaint(context, gp, minorTickPaint); 
                    gp.Dispose();
                }
            }
        }


        protected void DrawMinorTicksVert(Graphics context)
        {
            float thickOffset = minorTickThickness / 2.0f;
            // Same scheme as the horizontal case with the axes swapped. The length is a percentage
            // of the width, and xf is the left edge chosen by the horizontal alignment.
            float minorTickWidth = width * (minorTickLengthPercent / 100.0F);
            float xf;
            switch (minorTickHorizAlign)
            {
                case HorizAlign.Left:
                    xf = 0;
                    break;
                case HorizAlign.Center:
                    xf = (width / 2.0F) - (minorTickWidth / 2.0F);
                    break;
                case HorizAlign.Right:
                    xf = width - minorTickWidth;
                    break;
                default:
                    xf = (width / 2.0F) - (minorTickWidth / 2.0F);
                    break;
            }

            // *** This is going to draw a minor tick where the major tick was but that's okay
            int majorAndMinorPlusOne = (majorTickDivisions * minorTickDivisions) + 1;
            for (int i = 1; i < majorAndMinorPlusOne; i++)
            {
                if (i % minorTickDivisions != 0)
                {
                    float f = (float)(i) / (float)(majorAndMinorPlusOne - 1);
                    float yft = f * height;
                    // Each tick is centered vertically on its fraction of the height and runs
                    // horizontally for the computed minor length.
                    RectangleF rf = new RectangleF(xf, yft - thickOffset, minorTickWidth, minorTickThickness);
                    GraphicsPath gp = new GraphicsPath();
                    gp.AddRectangle(rf);
                    FillPathWithPaint(context, gp, minorTickPaint); 
                    gp.Dispose();
                }
            }
        }

    }
}
