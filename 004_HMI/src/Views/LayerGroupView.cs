/*
 * Draws a group by visiting its child views in list order, so later children paint over earlier
 * ones, and hidden children are skipped.
 */
using System.Drawing;
using HMI.Core;
using HMI.Utils;

namespace HMI.Views
{
    public class LayerGroupView : GroupView
    {
        public LayerGroupView(CoreStruct coreStruct, DisplayObjectView theParentView=null)
            : base (coreStruct, theParentView)
        {
           
        }

        /// <summary>
        /// Its own visibility is not checked here. Each visible child gets BeforeDraw, Draw and
        /// AfterDraw in that order.
        /// </summary>
        public override void Draw(Graphics context)
        {
            foreach (DisplayObjectView v in childViews)
            {
                if (v.isVisible)
                {
                    v.BeforeDraw(context);
                    v.Draw(context);
                    v.AfterDraw(context);
                }
            }
        }
    }
}
