/*
 * Presents a layout-parameter core struct through the core-object view base, passing null as the
 * second constructor argument.
 */
using HMI.Core;
using HMI.Views;

namespace HMI.Layouts
{
    public class LayoutParams : CoreObjectView
    {
        public LayoutParams(CoreStruct coreStruct) : base(coreStruct, null)
        {
            
        }
    }
}
