/*
 * Shows one of several alternative child views, chosen by an index. Initialize reads theme
 * information, and PostInitialize then builds one view per struct entry in the model's Selections
 * array. These views go into both the shared childViews list and selectionViews. UpdateMember
 * keeps selectedIndex current, and Draw renders only the selection at that index.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;

using HMI.Core;

using HMI.App;
using HMI.Core;
using HMI.Utils;
using HMI.Widgets;

namespace HMI.Views
{
    public class SelectorView : GroupView
    {

        // Class-specific
        public List<DisplayObjectView> selectionViews;
        /// <summary>
        /// An index into selectionViews. Any value outside its range draws nothing.
        /// </summary>
        public int selectedIndex;   // zero-based
        /// <summary>
        /// Counts every entry in Selections, including non-struct entries that get no view.
        /// </summary>
        public int numSelections;

        protected string themeName;
        protected string partType;



        /*
         * Custom methods
         */

        // Constructor
        public SelectorView(CoreStruct coreStruct, DisplayObjectView theParentView = null)
            : base(coreStruct, theParentView)
        {

        }

        // Override base class's virtual methods
        protected override void Initialize()
        {
            base.Initialize();

            // partType is used later as the fallback rule for an unreadable SelectedIndex.
            Util.GetThemeInfo(coreStruct, out themeName, out partType);
        }

        // Selections are child objects
        protected override void PostInitialize()
        {
            base.PostInitialize();

            // The selection views are built after the base post-initialisation, and Draw relies on
            // selectionViews existing.
            CreateSelectionViews();
        }

        // Creates a view for each selection (which exist as child objects in the core model)
        protected void CreateSelectionViews()
        {
            selectionViews = new List<DisplayObjectView>();
            CoreArray coreChildDisplayObjects = (CoreArray)coreStruct.GetMember("Selections");
            numSelections = coreChildDisplayObjects.Count;
            for (int i = 0; i < numSelections; i++)
            {
                // Entries that are not structs are skipped, so later selections shift down one
                // slot in selectionViews.
                if (coreChildDisplayObjects[i] is CoreStruct)
                {
                    CoreStruct coreChild = (CoreStruct)coreChildDisplayObjects[i];
                    DisplayObjectView v = ViewFactory.CreateViewForDisplayObject(coreChild);
                    // Each view is also added to childViews, the list the base group keeps.
                    childViews.Add(v);
                    v.UpdateRect();
                    selectionViews.Add(v);
                }
            }
        }

        public override void Dispose()
        {
            base.Dispose();
        }

        /// <summary>
        /// This method is how the CoreModel notifies each view which of its members has been updated.
        /// </summary>
        /// <param name="member"></param>
        public override void UpdateMember(CoreObject member)
        {
            base.UpdateMember(member);

            try
            {
                switch (member.Name)
                {
                    case "Selections":
                        // View should have been notified via base class implementation
                        break;
                    case "SelectedIndex":
                        // When the value cannot be read as an int, the index falls back to 0, or
                        // to 1 for the Lamp part type.
                        int value = 0;
                        try
                        {
                            value = ((CoreValue)member).ValueAsInt();
                        }
                        catch (Exception theException)
                        {
                            if (partType == "Lamp")
                            {
                                value = 1;
                            }
                        }
                        selectedIndex = value;

                        break;
                    default:
                        break;
                }
            }
            catch (Exception theException)
            {
                Trace.Debug("Error in UpdateMember() for SelectorView");
            }

        }

        public override void Draw(Graphics context)
        {
            Trace.Debug("Begin Draw");
            if (!isVisible)
                return;

            // Draw the visible child view
            if (selectedIndex >= 0 && selectedIndex < selectionViews.Count && selectionViews[selectedIndex] != null)
            {
                // Only the one selected child is drawn; the other selections stay hidden.
                selectionViews[selectedIndex].Draw(context);
            }

            Trace.Debug("End Draw");
        }
    }
}
