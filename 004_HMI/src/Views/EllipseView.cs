using System.Drawing;
using HMI.Core;

namespace HMI.Views
{
    /// <summary>
    /// An ellipse filling the view's rectangle, as ShellView draws its full circle.
    /// </summary>
    class EllipseView : PaintedObjectView
    {
        public EllipseView(CoreStruct coreStruct, DisplayObjectView theParentView = null)
            : base(coreStruct, theParentView)
        {
        }

        public override void Draw(Graphics g)
        {
            if (!isVisible) return;

            RectangleF rect = new RectangleF(0, 0, width, height);
            if (fillPaint != null)
                g.FillEllipse(fillPaint, rect);
            if (strokePaint != null)
                g.DrawEllipse(strokePaint, rect);
        }
    }
}
