/*
 * Keeps a list of child views, built from the struct's Children array, and positions them with a
 * layout object that is built from its Layout struct. Initialize makes sure a Layout member
 * exists, defaulting to a StandardLayout struct, and UpdateMember replaces the layout field
 * whenever a Layout struct arrives. When UpdateRect reports that the group's rectangle changed,
 * LayoutChildren applies the layout to each child and recurses into nested groups. Draw and
 * Dispose pass through the children in list order, and the group paints nothing of its own.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using HMI.Core;
using HMI.Utils;
using HMI.Layouts;

namespace HMI.Views
{
    public class GroupView : PaintedObjectView
    {
        #region Properties
        /// <summary>
        /// Children in insertion order, which layout and drawing both follow, so a later child
        /// paints over an earlier one where they overlap.
        /// </summary>
        public List<DisplayObjectView> childViews;
        /// <summary>
        /// Assigned only when UpdateMember receives a Layout struct; LayoutChild calls through it,
        /// so it has to be set before any layout pass runs.
        /// </summary>
        public ViewLayout layout;
        public GroupView(CoreStruct coreStruct, DisplayObjectView theParentView = null) : base(coreStruct, theParentView)
        {
        }
        #endregion

        #region Private Methods

        /// <summary>
        /// The list is created here so AddChildView, layout, drawing and Dispose always have one to
        /// walk. A missing Layout member is added as a StandardLayout struct, so later layout
        /// handling always finds a member under that name.
        /// </summary>
        protected override void Initialize()
        {
            base.Initialize();

            IsContentView = false;
            childViews = new List<DisplayObjectView>();
            if (this.coreStruct.GetMember("Layout") == null)
                this.coreStruct.AddMember(new CoreStruct("Layout", "StandardLayout"));
        }

        protected override void PostInitialize()
        {
            base.PostInitialize();
            EnsureLayoutExists();
        }

        protected override void InitializeChildren()
        {
            CreateChildViews();
        }

        /// <summary>
        /// Only a Children member that is a CoreArray produces children; a missing or differently
        /// typed member leaves the group empty. ViewFactory is given this group as the owner of the
        /// views it creates.
        /// </summary>
        protected virtual void CreateChildViews()
        {
            CoreObject member = this.coreStruct.GetMember("Children");
            if (member != null && member is CoreArray)
            {
                CoreArray itemsValue = (CoreArray)member;
                ViewFactory.CreateChildViewsFromArray(this, itemsValue);
            }
        }

        protected void EnsureLayoutExists()
        {
            CoreObject member = this.coreStruct.GetMember("Layout");
            if (member != null && member is CoreStruct)
            {
                CoreStruct layoutStruct = (CoreStruct)member;
                LayoutFactory.CreateLayout(layoutStruct);
            }
        }

        public override void Dispose()
        {
            if (childViews != null)
            {
                foreach (DisplayObjectView child in childViews)
                    child.Dispose();
            }
            base.Dispose();
        }

        /// <summary>
        /// Depth first: each child is placed by the layout, and a child that is itself a group then
        /// lays out its own children before the next sibling is handled. The Sectors check only
        /// writes a debug trace carrying the struct's hash code.
        /// </summary>
        public virtual void LayoutChildren()
        {
            if (this.coreStruct.Name == "Sectors")
            {
                Trace.Debug("Sectors again: " + this.coreStruct.GetHashCode());
            }

            Trace.Debug("GroupView.LayoutChildren() for " + coreStruct.Name);
            foreach (DisplayObjectView childView in childViews)
            {
                this.LayoutChild(childView);

                // iterate through inner groups
                if (childView is GroupView)
                {
                    GroupView innerGroup = (GroupView)childView;
                    innerGroup.LayoutChildren();
                }
            }
        }

        public virtual void LayoutChild(DisplayObjectView childView)
        {
            Trace.Debug("GroupView.LayoutChild() for " + childView.coreStruct.Name);
            layout.ApplyLayout(this, childView);
        }

        /// <summary>
        /// Only Layout changes state here, swapping in a layout object built from the new struct;
        /// Width and Height are matched but add nothing beyond the base handling. Any exception
        /// thrown inside the switch is caught and traced.
        /// </summary>
        public override void UpdateMember(CoreObject member)
        {
            base.UpdateMember(member);

            try
            {
                switch (member.Name)
                {
                    case "Layout":
                        if (member != null && member is CoreStruct)
                        {
                            CoreStruct layoutStruct = (CoreStruct)member;
                            layout = LayoutFactory.CreateLayout(layoutStruct);
                        }
                        break;

                    case "Width":
                        break;

                    case "Height":
                        break;
                }
            }
            catch (Exception)
            {
                Trace.Debug("Error in UpdateMember() for ContainerView");
            }
        }

        /// <summary>
        /// childIndex is ignored, so the view is always appended at the end of the list, and its
        /// parentView is pointed at this group.
        /// </summary>
        public virtual void AddChildView(DisplayObjectView newChildView, int childIndex)
        {
            childViews.Add(newChildView);
            newChildView.parentView = this;
        }

        /// <summary>
        /// Compares each direct child's struct by reference and returns the first match, or null;
        /// nested groups are not searched.
        /// </summary>
        protected DisplayObjectView FindChildByCoreObject(CoreObject coreObject)
        {
            foreach (DisplayObjectView child in childViews)
            {
                if (child.coreStruct == coreObject)
                {
                    return child;
                }
            }

            return null;
        }

        /// <summary>
        /// Walks a dot-separated path of struct names. For example, "A.B" takes child A of this
        /// group and then child B of A, using the first child with each name. A missing or
        /// non-group intermediate step returns null, and the result of the last step is returned as
        /// it is, null when absent.
        /// </summary>
        protected DisplayObjectView FindChildViewByPath(string path)
        {
            GroupView v = this;
            Queue<string> queue = new Queue<string>(path.Split('.'));

            while (queue.Count > 0)
            {
                string name = queue.Dequeue();
                DisplayObjectView c = v.childViews.Find(v2 => v2.coreStruct.Name == name);
                if (queue.Count == 0)
                    return c;
                v = c as GroupView;
                if (v == null)
                    return null;
            }

            return null;
        }

        /// <summary>
        /// Children are laid out again only when the base reports that the rectangle changed, and
        /// that same true or false is returned.
        /// </summary>
        public override bool UpdateRect()
        {
            if (base.UpdateRect())
            {
                Trace.Debug("GroupView.UpdateRect() for " + coreStruct.Name);
                this.LayoutChildren();
                return true;
            }
            return false;
        }

        /// <summary>
        /// A hidden group draws none of its children. Each child gets BeforeDraw, Draw and
        /// AfterDraw in that order, which lets a child such as TextView refresh its state just
        /// before drawing.
        /// </summary>
        public override void Draw(Graphics context)
        {
            if (!this.isVisible)
                return;

            foreach (DisplayObjectView childView in this.childViews)
            {
                childView.BeforeDraw(context);
                childView.Draw(context);
                childView.AfterDraw(context);
            }
        }
        #endregion
    }
}
