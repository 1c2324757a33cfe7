using System;
using System.Drawing.Drawing2D;
using System.Linq;

using HMI.Core;

using System.Drawing;

using HMI.App;
using HMI.Utils;

namespace HMI.Views
{
    /// <summary>
    /// Uses the same points as PolyLineView, but each figure is closed back to its first point.
    /// </summary>
    class PolygonView : PolyLineView
    {
        public PolygonView(CoreStruct coreStruct, DisplayObjectView theParentView = null)
            : base(coreStruct, theParentView)
        {
        }


        protected override GraphicsPath PathFromPoints(CoreObject member)
        {
            GraphicsPath gp = base.PathFromPoints(member);

            try
            {
                // XAML Polygon draws path from the first point to the last point, which we close here to 
                // make a proper polygon
                gp.CloseAllFigures();
                return gp;
                
            }
            catch (Exception theException)
            {
                return null;    // Because this wasn't really a float array
            }
        }


        public override void Draw(Graphics g)
        {
            if (!isVisible)
            {
                return;
            }

            if (path != null)
            {
                if (fillPaint != null)
                {
                    g.FillPolygon(fillPaint, this.path.PathPoints);
                }

                if (strokePaint != null)
                {
                    g.DrawPath(strokePaint, this.path); 
                }
                
            }

        }
    }
}
