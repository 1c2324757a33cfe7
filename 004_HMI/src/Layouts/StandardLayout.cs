/*
 * Positions and sizes a child view inside its parent from percentage-and-offset parameters.
 * ApplyLayout reads the child's StandardLayoutParams and derives width and height from the
 * parent's size. It then picks an alignment origin and adds percentage and offset shifts to get X
 * and Y. All four values are written into the child's core struct.
 */
using HMI.Core;
using HMI.Utils;
using HMI.Views;

namespace HMI.Layouts
{
    //---------------------------------------------
    internal class StandardLayout : ViewLayout
    {
        
        //----------------------------------------------------------------------
        public StandardLayout(CoreStruct coreStruct, DisplayObjectView theParentView = null) : base(coreStruct, theParentView)
        {
        }

        //-----------------------------------------------------------
        public override void ApplyLayout(GroupView parentView, DisplayObjectView childView)
        {
            // Children whose layout parameters are of any other kind are left untouched.
            if (childView.layoutParams is StandardLayoutParams)
            {
                StandardLayoutParams layoutParam = (StandardLayoutParams)childView.layoutParams;
                Trace.Debug("============ ApplyLayout for " + childView.coreStruct.Name);
                // The four member writes are bracketed by one BeginTransaction/EndTransaction pair
                // so they form a single batch, and EndTransaction must stay after the Y write.
                childView.coreStruct.BeginTransaction();

                // Percent values act as fractions of the parent size: a parent width of 200,
                // widthPercent 0.5 and widthOffset 10 give 110.
                float newWidth = parentView.width * layoutParam.widthPercent + layoutParam.widthOffset;
                childView.coreStruct.SetMemberFloatValue("Width", newWidth);

                float newHeight = parentView.height * layoutParam.heightPercent + layoutParam.heightOffset;
                childView.coreStruct.SetMemberFloatValue("Height", newHeight);

                float x_origin = 0;
                // Alignment only sets the origin, and the percent and offset terms below shift the
                // child from there; Left, or any value not listed, keeps the origin at 0.
                switch(layoutParam.horizAlign)
                {
                    case HorizAlign.Left:
                        break;

                    case HorizAlign.Center:
                        x_origin = (parentView.width - newWidth) / 2;
                        break;

                    case HorizAlign.Right:
                        x_origin = parentView.width - newWidth;
                        break;
                }

                // Continuing the example with Center alignment, the origin is (200 - 110) / 2 =
                // 45, so xPercent 0.1 and xOffset 5 give X = 45 + 20 + 5 = 70.
                float newX = x_origin + parentView.width * layoutParam.xPercent + layoutParam.xOffset;
                childView.coreStruct.SetMemberFloatValue("X", newX);

                float y_origin = 0;
                // Vertical placement follows the same rules as horizontal placement, using the
                // parent's height and the new height.
                switch (layoutParam.vertAlign)
                {
                    case VertAlign.Top:
                        break;

                    case VertAlign.Middle:
                        y_origin = (parentView.height - newHeight) / 2;
                        break;

                    case VertAlign.Bottom:
                        y_origin = parentView.height - newHeight;
                        break;
                }

                float newY = y_origin + parentView.height * layoutParam.yPercent + layoutParam.yOffset;
                childView.coreStruct.SetMemberFloatValue("Y", newY);


                childView.coreStruct.EndTransaction();
            }
        }

    }

    
}
