using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using HMI.Core;
using HMI.Utils;

namespace HMI.Views
{
    /// <summary>
    /// A view that paints with a fill and a stroke. The part's FillColor, StrokeColor and
    /// StrokeWidth members give them; colours, gradients included, go through Paint and
    /// CoreValueColor.
    /// </summary>
    public class PaintedObjectView : DisplayObjectView
    {
        /// <summary>The brush for the fill, or null when nothing is filled.</summary>
        public Brush fillPaint;

        /// <summary>The pen for the outline, or null when nothing is stroked.</summary>
        public Pen strokePaint;

        /// <summary>The colour the fill brush is made of.</summary>
        public CoreValueColor fillColor;

        protected CoreValueColor strokeColor;
        protected float strokeWidth = 1;

        public PaintedObjectView(CoreStruct coreStruct, DisplayObjectView theParentView = null)
            : base(coreStruct, theParentView)
        {
        }

        public override void UpdateMember(CoreObject member)
        {
            base.UpdateMember(member);
            try
            {
                switch (member.Name)
                {
                    case "FillColor":
                        {
                            // Colour members may be references; only a resolved colour is applied.
                            CoreValue colorVal = CoreValueRef.DereferenceValue((CoreValue)member);
                            if (colorVal is CoreValueColor)
                            {
                                fillColor = (CoreValueColor)colorVal;
                                ApplyColorToPaint(fillColor, out fillPaint);
                            }
                            break;
                        }
                    case "StrokeColor":
                        {
                            CoreValue colorVal = CoreValueRef.DereferenceValue((CoreValue)member);
                            if (colorVal is CoreValueColor)
                            {
                                strokeColor = (CoreValueColor)colorVal;
                                UpdateStrokePaint();
                            }
                            break;
                        }
                    case "StrokeWidth":
                        strokeWidth = ((CoreValue)member).ValueAsFloat();
                        UpdateStrokePaint();
                        break;
                }
            }
            catch (Exception)
            {
                Trace.Debug("Error in UpdateMember() for PaintedObjectView");
            }
        }

        /// <summary>
        /// A gradient spans the view's rectangle, so the paints are made again when it changes.
        /// </summary>
        public override void UpdateView()
        {
            bool resized = ViewIsDirty;
            base.UpdateView();
            if (resized)
            {
                if (fillColor != null)
                    ApplyColorToPaint(fillColor, out fillPaint);
                UpdateStrokePaint();
            }
        }

        /// <summary>A stroke needs a colour and a width above 0.</summary>
        protected void UpdateStrokePaint()
        {
            Brush brush = null;
            if (strokeWidth > 0)
                ApplyColorToPaint(strokeColor, out brush);
            strokePaint = brush == null ? null : new Pen(brush, strokeWidth);
        }

        /// <summary>
        /// Gives views that always paint (texts, images) a fill: black until a FillColor arrives.
        /// </summary>
        protected void AllocateFillPaint()
        {
            if (fillPaint == null)
                fillPaint = new SolidBrush(Color.Black);
        }

        /// <summary>The size the text takes in the font.</summary>
        protected SizeF MeasureString(string text, Font font)
        {
            using (Bitmap bitmap = new Bitmap(1, 1))
            using (Graphics g = Graphics.FromImage(bitmap))
            {
                return g.MeasureString(text, font);
            }
        }

        /// <summary>
        /// Makes the brush of a colour: solid, or a gradient over the path's bounds (the view's
        /// rectangle when no path is given) whose start and end points are fractions of them.
        /// A null colour gives a null brush.
        /// </summary>
        protected void ApplyColorToPaint(CoreValueColor color, out Brush brush, GraphicsPath path = null)
        {
            brush = null;
            if (color == null)
                return;
            Paint paint = new Paint(color);
            if (!paint.IsGradient)
            {
                brush = new SolidBrush(paint.Color);
                return;
            }
            RectangleF bounds = path != null ? path.GetBounds() : new RectangleF(0, 0, width, height);
            PointF start = new PointF(bounds.X + paint.StartPoint.X * bounds.Width, bounds.Y + paint.StartPoint.Y * bounds.Height);
            ColorBlend blend = MakeBlend(paint.Gradient, color.GradientPositions);
            try
            {
                if (paint.GradientType == GradientType.Linear)
                {
                    PointF end = new PointF(bounds.X + paint.EndPoint.X * bounds.Width, bounds.Y + paint.EndPoint.Y * bounds.Height);
                    if (start == end)
                        end.X += 1;
                    LinearGradientBrush linear = new LinearGradientBrush(start, end, blend.Colors[0], blend.Colors[blend.Colors.Length - 1]);
                    linear.InterpolationColors = blend;
                    brush = linear;
                }
                else
                {
                    // Radial and angular gradients run from the start point out to the edge of
                    // the ellipse in the bounds; a path gradient counts its positions inwards.
                    GraphicsPath ellipse = new GraphicsPath();
                    ellipse.AddEllipse(bounds);
                    Array.Reverse(blend.Colors);
                    float[] inwards = new float[blend.Positions.Length];
                    for (int i = 0; i < inwards.Length; i++)
                        inwards[i] = 1 - blend.Positions[blend.Positions.Length - 1 - i];
                    blend.Positions = inwards;
                    PathGradientBrush radial = new PathGradientBrush(ellipse);
                    radial.CenterPoint = start;
                    radial.InterpolationColors = blend;
                    brush = radial;
                }
            }
            catch (Exception)
            {
                // An empty rectangle has no gradient: its first colour stands in.
                brush = new SolidBrush(paint.Gradient[0]);
            }
        }

        /// <summary>Fills the path with the paint's colour; nothing without a paint.</summary>
        protected void FillPathWithPaint(Graphics g, GraphicsPath path, Paint paint)
        {
            if (paint == null)
                return;
            Brush brush;
            ApplyColorToPaint(paint.paintColor, out brush, path);
            if (brush != null)
                g.FillPath(brush, path);
        }

        /// <summary>
        /// Colour stops at their positions; positions that do not run from 0 to 1, one for each
        /// colour, are spread evenly instead.
        /// </summary>
        private static ColorBlend MakeBlend(Color[] colors, float[] positions)
        {
            // A single colour runs from one end to the other.
            if (colors.Length == 1)
                colors = new[] { colors[0], colors[0] };
            ColorBlend blend = new ColorBlend(colors.Length);
            blend.Colors = (Color[])colors.Clone();
            bool valid = positions != null && positions.Length == colors.Length
                && positions[0] == 0 && positions[positions.Length - 1] == 1;
            for (int i = 0; i < colors.Length; i++)
                blend.Positions[i] = valid ? positions[i] : (float)i / (colors.Length - 1);
            return blend;
        }
    }
}
