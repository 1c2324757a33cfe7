/*
 * Shows a group of child views in which one child, found by a path, is sized as an icon relative
 * to the group. The scale factor is worked out from the group's size, the icon's size and
 * "ImageScale", and written into the icon's own data. The icon is rescaled when the children are
 * created, when "ImageScale" changes, and before every draw.
 */
using HMI.Core;
using HMI.Utils;
using System;
using System.Drawing;

namespace HMI.Views
{
    internal class SwitchPartView : GroupView
    {
        /// <summary>
        /// Stored from "IconViewPath"; nothing is scaled while it is null.
        /// </summary>
        protected string iconViewPath;
        protected DisplayObjectView iconView;
        protected float imageScale;

        public SwitchPartView(CoreStruct coreStruct, DisplayObjectView theParentView = null)
            : base(coreStruct, theParentView)
        {
        }

        protected override void CreateChildViews()
        {
            base.CreateChildViews();
            UpdateIconView();
        }

        void UpdateIconView()
        {
            if (iconViewPath == null)
            {
                return;
            }
            if (iconView == null)
            {
                // Once found, the child is cached and not looked up again.
                iconView = FindChildViewByPath(iconViewPath);
            }

            if (iconView != null)
            {
                
                // Taking the smaller ratio fits the icon inside both dimensions. With imageScale
                // 0.5, a 200x100 group and a 50x50 icon, the ratios are 2 and 1, so the scale is
                // 1.
                float currentScale = Math.Min(imageScale * width / iconView.width, imageScale * height / iconView.height);

                // The "Scale" write is wrapped in a transaction on the icon's data, a begin and
                // end pair around the single change.
                iconView.coreStruct.BeginTransaction();
                iconView.coreStruct.SetMemberFloatValue("Scale", currentScale);
                iconView.coreStruct.EndTransaction();
            }
        }

        public override void UpdateMember(CoreObject member)
        {
            base.UpdateMember(member);

            try
            {
                switch (member.Name)
                {
                    // Only the path is stored; the child is looked up on the next UpdateIconView
                    // call, at the latest on the next draw.
                    case "IconViewPath": iconViewPath = ((CoreValue)member).ValueAsString(false); break;
                    case "ImageScale": imageScale = ((CoreValue)member).ValueAsFloat(); UpdateIconView(); break;
                }

            }
            catch (Exception)
            {
                Trace.Debug("Error in UpdateMember() for SwitchPartView");
            }
        }

        public override void Draw(Graphics context)
        {
            // Rescaling before every draw keeps the icon in step with the group's current size.
            UpdateIconView();
            base.Draw(context);
        }
    }
}
