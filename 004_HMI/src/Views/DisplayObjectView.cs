using System;
using System.Drawing;
using System.Collections.Generic;
using System.Drawing.Drawing2D;
using HMI.Layouts;
using HMI.Utils;
using HMI.Core;

namespace HMI.Views {

    /// <summary>
    /// Display object view. This is the base class for all visible objects that can make their own drawing.
    /// </summary>
    public class DisplayObjectView : CoreObjectView, IDisposable {

        /// <summary>
        /// The size of the BORDER_SIZE
        /// </summary>
        public const int BORDER_SIZE = 20;

        /// <summary>
        /// The X position 
        /// </summary>
        public float x;

        /// <summary>
        /// The Y position 
        /// </summary>
        public float y;

        /// <summary>
        /// The width
        /// </summary>
        public float width;

        /// <summary>
        /// The height
        /// </summary>
        public float height;

        /// <summary>
        /// The alpha
        /// </summary>
        public float alpha;

        /// <summary>
        /// The amount of rotation
        /// </summary>
        public float rotation;

        /// <summary>
        /// The amount of scale to change when drawing
        /// </summary>
        public float scale;

        /// <summary>
        /// Whether the object is pressed or not
        /// </summary>
        public bool isPressed;

        /// <summary>
        /// Whether the view accepts touch events
        /// </summary>
        public bool isTouchEnabled;

        /// <summary>
        /// Visibility
        /// </summary>
        public bool isVisible;

        /// <summary>
        /// The rect for touch and layout stuff
        /// </summary>
        public RectangleF rect;

        /// <summary>
        /// The rect to draw to in relative coordinates
        /// </summary>
        public RectangleF drawRect;

        /// <summary>
        /// The rect of the view, inflated by the layer border for content views
        /// </summary>
        public RectangleF viewRect;

        /// <summary>
        /// Whether layout parameters are dirty
        /// </summary>
        public bool LayoutParamsAreDirty { get; set; }

        /// <summary>
        /// Whether the size of the rect has been updated
        /// </summary>
        public bool RectIsDirty { get; set; }

        /// <summary>
        /// Whether the view needs to be redrawn
        /// </summary>
        public bool ViewIsDirty { get; set; }

        /// <summary>
        /// Whether needs redraw.
        /// </summary>
        public bool NeedsRedraw { get; set; }

        /// <summary>
        /// The layout parameters 
        /// </summary>
        public LayoutParams layoutParams;

        /// <summary>
        /// The border size of the layer
        /// </summary>
        public int LayerBorderSizeValue = BORDER_SIZE;

        /// <summary>
        /// The states stack
        /// </summary>
        public Stack<GraphicsState> savedStates;

        /// <summary>
        /// The clip rectangle
        /// </summary>
        private RectangleF clipRect;

        /// <summary>
        /// Whether the clip rectangle is set
        /// </summary>
        private Boolean IsClipRectSet = false;

        /// <summary>
        /// Whether the view rect is inflated by the layer border
        /// </summary>
        public bool IsContentView;

        /// <summary>
        /// Initializes a new instance of the <see cref="HMI.Views.DisplayObjectView"/> class.
        /// </summary>
        /// <param name="theCoreStruct">Core object.</param>
        /// <param name="theParentView">The parent view.</param>
        public DisplayObjectView(CoreStruct theCoreStruct, DisplayObjectView theParentView = null)
            : base(theCoreStruct, theParentView) {
        }

        /// <summary>
        /// Sets the clip rectangle for the draw context
        /// </summary>
        public RectangleF ClipRect {
            // Setting ClipRect turns clipping on for good; no member here clears IsClipRectSet.
            get { return this.clipRect; }
            set {
                this.clipRect = value;
                this.IsClipRectSet = true;
                this.NeedsRedraw = true;
                ScheduleRedraw();
            }
        }

        public virtual float LayerBorderSize() {
            return LayerBorderSizeValue;
        }

        /// <summary>
        /// Initialize the object.
        /// </summary>
        protected override void Initialize() {
            base.Initialize ();
            
            // Content views have viewRect grown by the layer border on every side in UpdateView.
            this.IsContentView = true;

            // This call runs for its side effect, adding default layout params when the model has
            // neither LayoutParams nor X; the result is not used here.
            CoreStruct layout = GetLayout(this.coreStruct);

            // all views have positions and a size
            this.coreStruct.AddMember(new CoreValueFloat("X", 0, null));
            this.coreStruct.AddMember(new CoreValueFloat("Y", 0, null));
            this.coreStruct.AddMember(new CoreValueFloat("Width", 0, null));
            this.coreStruct.AddMember(new CoreValueFloat("Height", 0, null));
            // all visible views should allow touch events to be bound to them
            this.coreStruct.AddMember(new CoreValueBool("TouchEnabled", false, null));
            this.coreStruct.AddMember(new CoreValueBool("IsVisible", true, null));

            // Create the save states stack
            this.savedStates = new Stack<GraphicsState>();
        }

        protected CoreStruct GetLayout(CoreStruct coreStruct){
            CoreObject layout = coreStruct.GetMember("LayoutParams");
            if (layout == null) {
                // A model that already has an X member is taken to be placed by absolute position,
                // so no default layout is added and the method returns null.
                CoreObject x = coreStruct.GetMember("X");
                if (x == null) {
                    layout = CreateDefaultLayoutParams ();
                    coreStruct.AddMember(layout);
                }
            }

            // This cast throws when a LayoutParams member exists but is not a CoreStruct.
            return (CoreStruct)layout;
        }

        /// <summary>
        /// Sets the defaults.
        /// </summary>
        protected void SetDefaults(){
            // SetDefaults is not called by this class; derived views that need these starting
            // values must call it.
            this.x = this.y = this.width = this.height = 0;

            this.alpha = 1;
            this.rotation = 0;
            this.scale = 1;

            this.isPressed = false;
            this.isTouchEnabled = false;
            this.isVisible = true;

            this.LayoutParamsAreDirty = false;
            this.RectIsDirty = false;

            this.NeedsRedraw = false;
        }

        protected override void PostInitialize ()
        {
            base.PostInitialize ();
            // Layout params are built after all members are set up, so the defaults added by
            // GetLayout are already in the model.
            InitializeLayout ();
        }

        /// <summary>
        /// Initialize layout parameters
        /// </summary>
        protected void InitializeLayout(){
            CoreObject layout = GetLayout(this.coreStruct);

            if (layout != null && layout is CoreStruct) {
                Trace.Debug ("Creating layout params for " + this.coreStruct.Name);
                this.layoutParams = LayoutFactory.CreateLayoutParameters ((CoreStruct)layout);
            }
        }

        /// <summary>
        /// Create a default set of layout parameters
        /// </summary>
        protected CoreStruct CreateDefaultLayoutParams() {
            CoreStruct layout = new CoreStruct("LayoutParams", "StandardLayoutParams", null);

            CoreValueString pointX = new CoreValueString("X", "0", null);
            layout.AddMember(pointX);

            CoreValueString pointY = new CoreValueString("Y", "0", null);
            layout.AddMember(pointY);

            // The layout sizes are strings, so values such as "100%" can be stored; here the
            // default view fills its parent.
            CoreValueString width = new CoreValueString("Width", "100%", null);
            layout.AddMember(width);

            CoreValueString height = new CoreValueString("Height", "100%", null);
            layout.AddMember(height);
            
            return layout;
        }

        /// <summary>
        /// Update one CoreObject member.
        /// </summary>
        /// <param name="member">Member.</param>
        public override void UpdateMember(CoreObject member) {
            base.UpdateMember (member);

            // A member whose type does not match its name, or a null member, is logged and
            // skipped, so one bad value does not stop the other updates.
            try {

                switch (member.Name) {
                case "X": 
                {
                    this.x = ((CoreValue)member).ValueAsFloat ();
                    this.RectIsDirty = true;
                    break;
                }

                case "Y": 
                {
                    this.y = ((CoreValue)member).ValueAsFloat ();
                    this.RectIsDirty = true;
                    break;
                }

                case "Width": 
                {
                    this.width = ((CoreValue)member).ValueAsFloat ();
                    this.RectIsDirty = true;
                    break;
                }

                case "Height": 
                {
                    this.height = ((CoreValue)member).ValueAsFloat ();
                    this.RectIsDirty = true;
                    break;
                }

                case "IsVisible": 
                {
                    // A visibility change only marks the view for redraw; the rect does not
                    // change.
                    this.isVisible = ((CoreValue)member).ValueAsBool ();
                    UpdateVisibility ();
                    break;
                }

                case "Alpha": 
                {
                    // Alpha sets no dirty flag, so it shows up only with the next redraw caused by
                    // some other change.
                    this.alpha = ((CoreValue)member).ValueAsFloat ();
                    break;
                }

                case "Rotation": 
                {
                    this.rotation = ((CoreValue)member).ValueAsFloat ();
                    this.NeedsRedraw = true;
                    break;
                }

                case "Scale": 
                {
                    // Scale is the only case that checks the member's type; other value types are
                    // ignored instead of being logged.
                    if (member is CoreValue) {
                        this.scale = ((CoreValue)member).ValueAsFloat ();
                        this.NeedsRedraw = true;
                    }
                    break;
                }

                case "TouchEnabled": 
                {
                    this.isTouchEnabled = ((CoreValue)member).ValueAsBool ();
                    break;
                }

                case "LayoutParams": 
                {
                    // Layout is only marked dirty here; UpdateLayout rebuilds it in PostUpdate.
                    this.LayoutParamsAreDirty = true;
                    break;
                }

                default: 
                {
                    break;
                }
                }

            } catch(Exception e) {
                Trace.Debug ("Error in UpdateMember() for DisplayObjectView");
                Trace.Debug ("Stack Trace = " + e.StackTrace);
            }
        }

        /// <summary>
        /// Used to update the layout, the rect, the view and to schedule a redraw of the display.
        /// </summary>
        public override void PostUpdate() {
            // This method is used to update the layout, the rect, 
            // the view and to schedule a redraw of the display.
            // It is intended that a derived views can do things
            // like:
            // 1.) Check if the changes have resulted in a position
            //     that sliced off the visible portion of the display
            // 2.) Coalesce MemberChanged() calls to avoid using the 
            //     transaction system

            UpdateLayout();
            UpdateRect();
            UpdateView();
            ScheduleRedraw();
        }

        /// <summary>
        /// Indicates whether the Action type is a touch event
        /// </summary>
        protected Boolean IsTouchEvent(string actionType) {
            if (actionType == "OnTouchDown" || actionType == "OnTouchMove" ||
                    actionType == "OnTouchUp" || actionType == "OnTouchCanceled") {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Flag that visibility needs to be updated. Most views will just need to be redrawn.
        /// </summary>
        public void UpdateVisibility() {
            NeedsRedraw = true;
        }

        /// <summary>
        /// Applies the layout parameters
        /// </summary>
        public virtual void UpdateLayout() {
            if (this.LayoutParamsAreDirty && this.layoutParams != null && this.parentView != null) {
                // The flag is cleared before LayoutChild so that work done during the layout pass
                // does not run it again.
                this.LayoutParamsAreDirty = false;

                // Any view with layout params and a parent needs that parent to be a GroupView;
                // any other parent type makes this cast throw.
                GroupView parent = (GroupView)this.parentView;
                parent.LayoutChild(this);
                this.RectIsDirty = true;
            }
        }

        /// <summary>
        /// Update rectangles based on current values 
        /// </summary>
        public virtual Boolean UpdateRect() {
            if (this.RectIsDirty) {
                this.rect = new RectangleF(x, y, width, height);
                // drawRect starts at the origin because BeforeDraw has already translated the
                // context to x and y.
                this.drawRect = new RectangleF (0, 0, width, height);

                this.RectIsDirty = false;
                this.ViewIsDirty = true;

                return true;
            }

            return false;
        }

        /// <summary>
        /// Update rectangles based on current values 
        /// </summary>
        public virtual void UpdateView() {
            if (this.ViewIsDirty) {

                this.viewRect = new RectangleF(rect.Left, rect.Top, rect.Width, rect.Height);
                if (IsContentView) {
                    // With the border at 20, a 100 by 50 rect at (10, 10) becomes 140 by 90 at
                    // (-10, -10).
                    this.viewRect.Inflate (this.LayerBorderSize (), this.LayerBorderSize ());
                }

                this.ViewIsDirty = false;
                this.NeedsRedraw = true;
            }
        }

        /// <summary>
        /// Indicates whether this rect contains a point
        /// </summary>
        public virtual Boolean Contains(float x, float y) {
            // CoreTouch points are already translated.
            return rect.Contains(x, y);
        }

        /// <summary>
        /// This is the CoreTouch before draw operation
        /// </summary>
        /// <param name="context">The context.</param>
        public virtual void BeforeDraw(Graphics context) {
            UpdateRect();

            // Each BeforeDraw pushes one state, which must be popped by exactly one AfterDraw;
            // otherwise the stack and the transforms no longer match.
            this.savedStates.Push (context.Save ());

            context.TranslateTransform (this.x, this.y);

            // Rotate to the new rotation factor
            if (this.rotation != 0) {
                // Rotation turns the view about its own centre instead of its top-left corner.
                context.TranslateTransform(this.width / 2, this.height / 2);
                context.RotateTransform(this.rotation);
                context.TranslateTransform(-this.width / 2, -this.height / 2);
            }

            // Scale to the new scale factor
            if (this.scale != 0) {
                context.TranslateTransform(this.width / 2, this.height / 2);
                context.ScaleTransform(this.scale, this.scale);
                context.TranslateTransform(-this.width / 2, -this.height / 2);
            }

            if (IsClipRectSet) {
                // The clip is set after the transforms, so clipRect is read in the view's local,
                // rotated and scaled coordinates.
                context.SetClip(clipRect);
            }
        }

        /// <summary>
        /// This is the corresponding CoreTouch after draw operation
        /// </summary>
        /// <param name="context">The context.</param>
        public virtual void AfterDraw(Graphics context) {
            context.Restore (this.savedStates.Pop ());
        }

        /// <summary>
        /// Draws the DisplayObjectView
        /// </summary>
        /// <param name="context">The context.</param>
        public virtual void Draw(Graphics context) {
        }

        /// <summary>
        /// Schedule a redraw
        /// </summary>
        public void ScheduleRedraw() {
            if (!NeedsRedraw) {
                return;
            }

            DisplayObjectView view = this;

            // This walk ends at the root view, which must be a DisplayObjectView for the cast to
            // work.
            while (view.parentView != null) {
                view = (DisplayObjectView)view.parentView;
            }
        }

        /// <summary>
        /// Overridden by derived classes when an UpdateMember call is required.
        /// </summary>
        /// <returns><c>true</c>, if redraw requires updatemember was asked, <c>false</c> otherwise.</returns>
        /// <param name="memberName">Member name.</param>
        public virtual bool MemberUpdateRequiresRedraw(string memberName){
            return true;
        }
    }  // End DisplayObjectView
}  // End namespace HMI.Views
