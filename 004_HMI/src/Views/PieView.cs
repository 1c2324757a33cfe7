/*
 * Draws a filled pie wedge from the start and sweep angles that ArcView collects, then outlines
 * its curved edge.
 */
using System.Drawing;
using HMI.Core;

namespace HMI.Views
{
    class PieView : ArcView
    {
        public PieView(CoreStruct coreStruct, DisplayObjectView theParentView=null)
            : base(coreStruct, theParentView)
        {
            
        }

        public override void Draw(Graphics g)
        {
            if (isVisible == false) return;

            if (fillPaint != null)
            {
                // Fill comes first so the outline stays on top. Both calls use drawRect rather
                // than ArcView's origin rectangle.
                g.FillPie(fillPaint, drawRect.X, drawRect.Y, drawRect.Width,  drawRect.Height, startAngle, sweepAngle);
            }

            if (strokePaint != null)
            {
                // DrawArc strokes only the curve, not the two straight edges of the wedge.
                g.DrawArc(strokePaint, drawRect, startAngle, sweepAngle);

            }

        }
    
    }
}
