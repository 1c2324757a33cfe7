/*
 * Turns parsed display definitions into view objects. CreateViewForDisplayObject picks a view
 * class from a CoreStruct's Type string. The two CreateChildViews methods walk a CoreArray, or a
 * CoreStruct's members, and build a view for each item that is a CoreStruct. They add each such
 * view to the given GroupView, which is also passed to the view as its parent. Items that are not
 * structs, and structs whose type yields no view, are skipped, but they still count toward the
 * position passed to AddChildView.
 */
using HMI.Core;
using HMI.Utils;
using System;
using System.Linq;

namespace HMI.Views
{
    class ViewFactory
    {
        /// <summary>
        /// Creates the child views that should be displayed as children of this view
        /// </summary>
        /// <param name="array">Array containing child object view definitions</param>
        public static void CreateChildViewsFromArray(GroupView parentView, CoreArray array)
        {
            // from the CoreArray, look up the child view types
            if (array != null)
            {
                // Reached only for a non-null array; a null one adds no views and logs nothing.
                Trace.Info("Iterating over panel contents...");

                // i is the position in the array, not a count of added views. So [struct, value,
                // struct] adds views at 0 and 2, leaving a gap where the non-struct item was.
                for (int i = 0; i < array.Count; i++)
                {
                    CoreObject theObject = array[i];
                    Trace.Info("Item: name=" + theObject.Name + " type=" + theObject.Type);

                    // add the view representing the child object
                    if (theObject is CoreStruct)
                    {
                        CoreStruct theStruct = (CoreStruct)theObject;
                        // The parent GroupView is handed to the new view as its parent before
                        // AddChildView links it from the parent's side.
                        DisplayObjectView childView = CreateViewForDisplayObject(theStruct, parentView);
                        // The result is null for Callout and unknown types, and such entries are
                        // then skipped apart from their trace line.
                        if (childView != null)
                        {
                            Trace.Info("Adding Child view");
                            parentView.AddChildView(childView, i);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Instantiates the views that should be displayed as children of this view
        /// </summary>
        /// <param name="coreStruct">Struct containing child view definitions</param>
        public static void CreateChildViewsFromStruct(GroupView parentView, CoreStruct coreStruct)
        {
            // from the CoreStruct, look up the child view types
            int index = 0;
            // Members are visited in the order that Members.Values enumerates them, and that order
            // decides the indices.
            foreach (CoreObject theObject in coreStruct.Members.Values)
            {
                Trace.Info("Item: name=" + theObject.Name + " type=" + theObject.Type);

                // add the view representing the child object
                if (theObject is CoreStruct)
                {
                    CoreStruct theStruct = (CoreStruct)theObject;
                    DisplayObjectView childView = CreateViewForDisplayObject(theStruct, parentView);
                    if (childView != null)
                    {
                        Trace.Info("Adding Child view");
                        parentView.AddChildView(childView, index);
                    }
                }
                // Incremented for every member, so skipped members still take up an index, as in
                // the array version.
                index++;
            }
        }

        /// <summary>
        /// Returns a View object that corresponds to the given CoreStruct.  The Struct
        /// must specify a valid Type attribute.
        /// </summary>
        /// <param name="coreStruct">CoreStruct to be represented</param>
        public static DisplayObjectView CreateViewForDisplayObject(CoreStruct coreStruct, DisplayObjectView parentView = null)
        {
            DisplayObjectView newView = null;
            Trace.Info("Building view for " + coreStruct.Type);

            // The match is exact and case-sensitive, so "rectangle" falls to the default and
            // yields null.
            switch (coreStruct.Type)
            {
                // Shapes
                case "Rectangle":
                    newView = new RectangleView(coreStruct, parentView);
                    break;
                case "Ellipse":
                    newView = new EllipseView(coreStruct, parentView);
                    break;
                case "Line":
                    newView = new LineView(coreStruct, parentView);
                    break;
                case "PolyLine":
                    newView = new PolyLineView(coreStruct, parentView);
                    break;
                case "Polygon":
                    newView = new PolygonView(coreStruct, parentView);
                    break;
                case "BezierCurve":
                    newView = new BezierView(coreStruct, parentView);
                    break;
                case "Arc":
                    newView = new ArcView(coreStruct, parentView);
                    break;
                case "Pie":
                    newView = new PieView(coreStruct, parentView);
                    break;
                case "Sector":
                    newView = new SectorView(coreStruct, parentView);
                    break;

                // Objects
                case "Text":
                    newView = new TextView(coreStruct, parentView);
                    break;

                case "Image":
                    newView = new ImageView(coreStruct, parentView);
                    break;

                case "SlicedImage":
                    newView = new SlicedImageView(coreStruct, parentView);
                    break;

                // Application Parts
                case "Part":
                    // Part, Group and LayerGroup all map to GroupView, and nothing here tells them
                    // apart.
                    newView = new GroupView(coreStruct, parentView);
                    break;

                case "Group":
                    newView = new GroupView(coreStruct, parentView);
                    break;

                case "LayerGroup":
                    newView = new GroupView(coreStruct, parentView);
                    break;

                case "SliderPart":
                    newView = new SliderPartView(coreStruct, parentView);
                    break;

                case "BarGraphPart":
                    newView = new BarGraphPartView(coreStruct, parentView);
                    break;

                case "SwitchPart":
                    newView = new SwitchPartView(coreStruct, parentView);
                    break;

                case "Selector":
                    newView = new SelectorView(coreStruct, parentView);
                    break;

                case "Shell":
                    newView = new ShellView(coreStruct, parentView);
                    break;

                case "CircularScale":
                    newView = new CircularScaleView(coreStruct, parentView);
                    break;

                case "CircularScaleLabels":
                    newView = new CircularScaleLabelsView(coreStruct, parentView);
                    break;

                case "LinearScale":
                    newView = new LinearScaleView(coreStruct, parentView);
                    break;

                case "LinearScaleLabels":
                    newView = new LinearScaleLabelsView(coreStruct, parentView);
                    break;

                case "CircularGaugePart":
                    newView = new CircularGaugePartView(coreStruct, parentView);
                    break;

                case "Callout":
                    // Callout is a known type that produces no view and, unlike an unknown type,
                    // logs no message.
                    break;

                default:
                    // Unknown types return null rather than throw, so every caller must check the
                    // result.
                    Trace.Info("Unknown primitive type!");
                    break;
            }

            // parentView defaults to null, so a top-level view can be built without a parent.
            return newView;
        }
    }
}
