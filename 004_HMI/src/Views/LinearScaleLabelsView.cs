/*
 * Draws numeric labels spaced evenly along a linear scale, either across the width or down the
 * height. UpdateMember fills in the orientation, label count, value range and direction from named
 * members. Draw picks the horizontal or vertical routine. For each label, that routine works out a
 * position along the axis and a value from the range. It then formats the value, builds a
 * rectangle path the size of the text, and offsets it by the alignment settings. Last, it draws
 * the string at that spot and disposes the path. Font, fill paint, colour, alignments and digit
 * settings come from the TextView base.
 */
using System.Drawing;
using System.Drawing.Drawing2D;
using HMI.Core;
using HMI.Layouts;
using HMI.Utils;

namespace HMI.Views
{
    internal class LinearScaleLabelsView : TextView
    {
        public Orientation orientation = Orientation.Horizontal;
        /// <summary>
        /// Count of labels actually drawn, one more than the NumLabels member.
        /// </summary>
        public int numLabels;
        public double minValue;
        public double maxValue;
        public bool reverseScaleDirection = false;

        public LinearScaleLabelsView(CoreStruct coreStruct, DisplayObjectView theParentView = null)
            : base(coreStruct, theParentView)
        {
        }

        public override void UpdateMember(CoreObject member)
        {
            base.UpdateMember(member);

            //setting values from UIComponent
            try
            {
				switch (member.Name)
				{
                    case "Orientation":
                        orientation = Enums.ParseOrientation(((CoreValue)member).ValueAsString(false));
                        break;
                    case "NumLabels":
                        numLabels = ((CoreValue)member).ValueAsInt() + 1; // SHMI numLabels includes first label
                        break;
                    case "MinValue":
                        minValue = ((CoreValue)member).ValueAsDouble();
                        break;
                    case "MaxValue":
                        maxValue = ((CoreValue)member).ValueAsDouble();
                        break;
                    case "ReverseScaleDirection":
                        reverseScaleDirection = ((CoreValue)member).ValueAsBool();
                        break;
                    default:
                        break;
				}
            }
            catch (System.Exception)
            {
                Trace.Debug("Error in UpdateMember() for LinearScaleLabelsView");
            }
        }

        public override void Draw(Graphics context)
        {
			Trace.Debug("*** Draw LinearScaleLabelsView");

            // The trace above runs on every call; nothing is drawn while the view is hidden.
            if (!isVisible)
                return;

            switch (orientation)
            {
                case Orientation.Horizontal:
                    DrawLabelsHoriz(context);
                    break;
                case Orientation.Vertical:
                    DrawLabelsVert(context);
                    break;
                default:
                    break;
            }
        }

        protected void DrawLabelsHoriz(Graphics context)
        {
            double valueRange = maxValue - minValue;

            // Labels are spaced evenly from end to end: with 5 labels, ratio runs 0, 0.25, 0.5,
            // 0.75, 1.
            for (int i = 0; i < numLabels; i++)
            {
                float ratio = (float)i / (numLabels - 1);
                float labelRatio = ratio;
                // Reversing moves only the position, not the value, so the Min label sits at the
                // right end: with width 200, label 0 lands at x 200.
                if (reverseScaleDirection)
                {
                    labelRatio = 1.0f - labelRatio;
                }
                float pos = labelRatio * width;
                // Value at this ratio: with Min 0, Max 100 and ratio 0.25 the label reads 25.
                double labelValue = minValue + (ratio * valueRange);

                string labelStr;
                GraphicsPath labelPath = CreateLabelPath(labelValue, out labelStr);
                RectangleF labelPathBounds = labelPath.GetBounds();

                float horizPos = 0f;
                // Despite its name, horizPos holds the vertical offset inside the view height:
                // with height 40 and a label 12 high, Top gives 0, Middle 14 and Bottom 28.
                switch (vertAlignment)
                {
                    case VertAlign.Top:
                        horizPos = 0f;
                        break;
                    case VertAlign.Middle:
                        horizPos = height / 2f - labelPathBounds.Height / 2f;
                        break;
                    case VertAlign.Bottom:
                        horizPos = height - labelPathBounds.Height;
                        break;
                    default:
                        break;
                }

                float alignmentOffset = 0F;
                // Offset from the label position: Left puts the label's right edge on it, Center
                // centres the label on it, Right starts the label there; a 30 wide label gets -30,
                // -15 or 0.
                switch (horizAlignment)
                {
                    case HorizAlign.Left:
                        alignmentOffset = -labelPathBounds.Width;
                        break;
                    case HorizAlign.Center:
                        alignmentOffset = -labelPathBounds.Width / 2F;
                        break;
                    case HorizAlign.Right:
                        alignmentOffset = 0F;
                        break;
                    default:
                        break;
                }

                float labelX = pos + alignmentOffset;
                float labelY = horizPos;
                DrawLabelPath(context, labelStr, labelPath, labelX, labelY);
                // Each label's path is disposed once drawn.
                labelPath.Dispose();
            }
        }

        protected void DrawLabelsVert(Graphics context)
        {
            double valueRange = maxValue - minValue;

            for (int i = 0; i < numLabels; i++)
            {
                float ratio = (float)i / (numLabels - 1);
                float labelRatio = ratio;
                // Screen y grows downward, so without reversing the ratio is flipped to put the
                // Min label at the bottom: with height 100, label 0 lands at y 100.
                if (!reverseScaleDirection)
                {
                    labelRatio = 1.0f - labelRatio;
                }
                float pos = labelRatio * height;
                double labelValue = minValue + (ratio * valueRange);

                string labelStr;
                GraphicsPath labelPath = CreateLabelPath(labelValue, out labelStr);
                RectangleF labelPathBounds = labelPath.GetBounds();

                float vertPos = 0f;
                switch (vertAlignment)
                {
                    case VertAlign.Top:
                        // Top raises the label by its full line height, which is ascent plus
                        // descent, plus a quarter of the line spacing. These sizes come in font
                        // design units and are scaled by Size over EmHeight, so the text sits
                        // above its position.
                        float topOffset = font.FontFamily.GetLineSpacing(FontStyle.Regular) / 4f;
                        float descent = font.FontFamily.GetCellDescent(FontStyle.Regular);
                        vertPos = -((font.FontFamily.GetCellAscent(FontStyle.Regular) + descent + topOffset) * font.Size / font.FontFamily.GetEmHeight(FontStyle.Regular));                       
                        break;
                    case VertAlign.Middle:
                        // Middle centres the label on its position; Bottom (0) hangs the label
                        // just below it.
                        vertPos = -(labelPathBounds.Height / 2F);
                        break;
                    case VertAlign.Bottom:
                        vertPos = 0F;
                        break;
                    default:
                        break;
                }

                float horizPos = 0f;
                // Horizontal placement here is inside the view width: Left at 0, Center in the
                // middle, Right flush with the right edge.
                switch (horizAlignment)
                {
                    case HorizAlign.Left:
                        horizPos = 0f;
                        break;
                    case HorizAlign.Center:
                        horizPos = width/2f - labelPathBounds.Width/2f;
                        break;
                    case HorizAlign.Right:
                        horizPos = width - labelPathBounds.Width;
                        break;
                    default:
                        break;
                }

                float labelX = horizPos;
                float labelY = pos + vertPos;
                DrawLabelPath(context, labelStr, labelPath, labelX, labelY);
                labelPath.Dispose();
            }
        }

        protected GraphicsPath CreateLabelPath(double value, out string labelStr)
        {
			// Formats the value with the base's decimal digits and digit grouping; the string is
			// returned through labelStr for drawing.
			labelStr = Util.FormatNumber(value, decimalDigits, enableDigitGrouping);

            SizeF labelStrSize = MeasureString(labelStr, font);

            GraphicsPath labelPath = new GraphicsPath();
            RectangleF labelRect = new RectangleF(new PointF(0f, 0f), labelStrSize);
            // The path is only a rectangle at the origin sized to the measured text; callers read
            // its bounds for alignment and use it as the layout box when drawing.
            labelPath.AddRectangle(labelRect);
            return labelPath;
        }

        protected void DrawLabelPath(Graphics context, string labelString, GraphicsPath labelPath, float x, float y)
        {
			if (fillPaint != null && font != null) {
				// The state is saved and restored around the translation, so offsets do not build
				// up from one label to the next.
				savedStates.Push(context.Save());
				context.TranslateTransform(x, y);
				// Sets fillPaint from fillColor right before drawing.
				ApplyColorToPaint(fillColor, out fillPaint, null);
				// The bounds start at the origin, so after the translation the text box starts at
				// (x, y).
				context.DrawString(labelString, font, fillPaint, labelPath.GetBounds());
				context.Restore(savedStates.Pop());
			}
        }
    }
}
