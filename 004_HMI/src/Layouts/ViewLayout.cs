/*
 * Base view whose ApplyLayout hook takes a group and one child view and, as written here, does
 * nothing.
 */
using HMI.Core;
using HMI.Views;

namespace HMI.Layouts
{
    public class ViewLayout : CoreObjectView
    {
        public ViewLayout(CoreStruct coreStruct, DisplayObjectView theParentView = null)
            : base(coreStruct, theParentView)
        {
        }

        public virtual void ApplyLayout(GroupView parentView, DisplayObjectView childView)
        {
        }

    }
}
