using System;
using System.Collections.Generic;

using HMI.Core;
using HMI.Utils;

namespace HMI.Views {
    //* ===============================================
    //NOTES:
    //- This class is intended to be 1-to-1 "platform" version of the CoreTouch code - to be used by ALL platforms
    //- if difference the minimal to control view to platform behavior based on styles that can be set by the platform...
    //* ===============================================

    /// <summary>
    /// Core object view.
    /// </summary>
    public class CoreObjectView : IDisposable {

        /// <summary>
        /// The core struct that is the data model for the view.
        /// </summary>
        public CoreStruct coreStruct;

        /// <summary>
        /// The ID for transactions so that display of the object is not updated in the middle of of a series of changes
        /// </summary>
        protected int transactionDepth;

        /// <summary>
        /// Coreobjects created during this transaction
        /// </summary>
        protected Queue<CoreObject> pendingChanges;

        public CoreObjectView parentView;

        public bool IsInTransaction {
            get { return this.transactionDepth > 0; }
        }

        /// <summary>
        /// Creates the object view.
        /// </summary>
        /// <param name="theCoreStruct">The core struct that is the data model for the view.</param>
        /// <param name="theParentView">The parent view of this object - the one that created it.</param>
        public CoreObjectView(CoreStruct theCoreStruct, CoreObjectView theParentView = null) {
            // Virtual calls run in this constructor before any derived constructor body, so
            // derived overrides of Initialize, UpdateMember and PostInitialize must not rely on
            // fields a derived constructor sets.
            this.coreStruct = theCoreStruct;

            if (this.coreStruct != null) {
                this.coreStruct.MemberChanged += new CoreStruct.MemberChangedEventHandler (OnMemberChanged);
                // Transactions opened on the data model nest with the view's own, so the display
                // is updated once, when the outermost one ends.
                this.coreStruct.OnBeginTransaction += OnModelBeginTransaction;
                this.coreStruct.OnEndTransaction += OnModelEndTransaction;
            }

            this.parentView = theParentView;
            this.pendingChanges = new Queue<CoreObject> ();
            this.transactionDepth = 0;

            // The first transaction holds back PostUpdate while Initialize adds members and
            // InitializeAllMembers pushes every current value, so PostUpdate runs once, in the
            // EndTransaction below.
            BeginTransaction();
            Initialize();
            InitializeAllMembers();
            EndTransaction();

            // We end this transaction and begin another one here. We want the updating
            // of the display to wait until after EndTranstion but only for the 
            // Initializa() and UpdateMember() calls above. It needs to happen for other
            // calls that are subsequently made.   

            BeginTransaction ();
            PostInitialize(); // This will get called after all of the derived versions of Initialize()
            EndTransaction();

            // Children are created outside any transaction, after this view's own rectangles have
            // been worked out.
            InitializeChildren();
        }

        /// <summary>
        /// End all notifications about changes to the data model from InitializeAllMembers()
        /// and be ready to clean up.
        /// </summary>
        public virtual void UnsubscribeFromNotifications() {
            // Unsubscribing means the same as disposing: MemberChanged and the transaction
            // handlers are removed.
            Dispose ();
        }

        private void OnModelBeginTransaction(object sender, EventArgs e) { BeginTransaction (); }

        private void OnModelEndTransaction(object sender, EventArgs e) { EndTransaction (); }

        // We want to be able to call the code under .Net before garbage collection should be called.
        // We want to avoid making Java call dispose.
        public virtual void Dispose(){
            // A view built with a null core struct subscribed nothing.
            if (coreStruct != null) {
                coreStruct.MemberChanged -= OnMemberChanged;
                coreStruct.OnBeginTransaction -= OnModelBeginTransaction;
                coreStruct.OnEndTransaction -= OnModelEndTransaction;
            }
        }

        /// <summary>
        /// Initialize this instance. Do no use InitializeAllMembers() here because that assumes Width and Height have been set.
        /// </summary>
        protected virtual void Initialize() {
        }

        protected virtual void PostInitialize(){
        }

        /// <summary>
        /// Initialize all of the members.
        /// </summary>
        protected virtual void InitializeChildren() {
        }

        /// <summary>
        /// Update all of the members of a data model.
        /// </summary>
        public virtual void InitializeAllMembers(){
            if (this.coreStruct != null) {
                // Each member is sent through OnMemberChanged with a null event, the same path a
                // live change takes, so derived views need only one update routine.
                foreach (KeyValuePair<string,CoreObject> item in this.coreStruct.Members) {
                    CoreObject member = item.Value;
                    OnMemberChanged (member, null);
                }
            }
        }

        /// <summary>
        /// Updates a single member of the data model.
        /// </summary>
        /// <param name="name">Name of the member.</param>
        public void UpdateMemberByName(string name) {
            if (this.coreStruct != null) {
                // A name that is not in the model hands on whatever GetMember returns for it, and
                // UpdateMember must cope with that value.
                this.UpdateMember (this.coreStruct.GetMember (name));
            }
        }

        /// <summary>
        /// Update the specified CoreObject in the data model.
        /// </summary>
        /// <param name="member">The coreobject to update.</param>
        public virtual void UpdateMember(CoreObject member) {
        }

        // This method is used to update the layout, the rect, 
        // the view and to schedule a redraw of the display.
        // It is intended that a derived views can do things
        // like:
        // 1.) Check if the changes have resulted in a position
        //     that sliced off the visible portion of the display
        // 2.) Coalesce MemberChanged() calls to avoid using the 
        //     transaction system

        /// <summary>
        /// Callback for when a child core object has been changed
        /// </summary>
        public virtual void PostUpdate() {
        }

        /// <summary>
        /// Used to let the view know a member of the data model has changed.
        /// </summary>
        /// <param name="sender">Sender.</param>
        /// <param name="e">The event.</param>
        public virtual void OnMemberChanged(Object sender, EventArgs e){
            // The sender must be a CoreObject; any other sender makes this cast throw.
            UpdateMember ((CoreObject)sender);
            // Inside a transaction the change is only stored on the view, and the final
            // EndTransaction runs a single PostUpdate for the whole batch.
            if (!this.IsInTransaction) {
                PostUpdate ();
            }
        }

        /// <summary>
        /// Begins a transaction that will prevent unnecessary display updates.
        /// </summary>
        public void BeginTransaction(){
            this.transactionDepth++;
        }

        /// <summary>
        /// Ends the transaction and updates the display if necessary.
        /// </summary>
        public void EndTransaction(){
            // Calls must pair with BeginTransaction; one call too many throws instead of letting
            // the depth go below zero.
            if (this.transactionDepth > 0) {
                this.transactionDepth--;
                if (this.transactionDepth == 0) {
                    // Only the outermost EndTransaction updates the display, so nested
                    // transactions produce one PostUpdate.
                    this.PostUpdate ();
                }
            } else {
                throw new InvalidOperationException ("CoreObjectView.EndTransaction() called too many times");
            }
        }
    } // End Class CoreObjectView
} // End namespace HMI.Views
