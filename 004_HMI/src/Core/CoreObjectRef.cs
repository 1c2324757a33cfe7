using System;
using System.Collections.Generic;
using HMI.Utils;

namespace HMI.Core {
    /// <summary>
    /// CoreObjects being very variable in structure and type, 
    /// any number of other objects may reference another CoreObject. 
    /// This may lead to cyclic references (eg. if an object Foo has 
    /// a link to Bar, while Bar links to Foo). These cyclic 
    /// references are then broken by CoreObjectRef objects.
    /// 
    /// CoreObjectRef derives from CoreObject, is a placeholder for 
    /// "some" CoreObject, and containes the reference of how to determine 
    /// the CoreObject it references.
    /// 
    /// It may or may not monitor any changes 
    /// to the referenced CoreObject.
    /// 
    /// Usually, when creating a CoreObjectRef, it is not known what the 
    /// referenced CoreObject is supposed to be. Therefore, the referenced 
    /// object is not retrieved in the constructor. Rather, it is 
    /// determined "just in time" when it is first used.
    /// 
    /// Once the referenced CoreObject has been identified, it will 
    /// be cached in the _referencedObject variable. If desired, the
    /// reference to another CoreObject may also be monitored for changes.
    /// </summary>
    public class CoreObjectRef : CoreObject {

        /// <summary>
        /// string describing the object that this
        /// CoreObjectRef is referencing. The format of this
        /// string determines the CoreObjectRefType.
        /// </summary>
        public string refStr;

        /// <summary>
        /// Cached CoreObject that this object refers to.
        /// It is retrieved when it is actually needed, at
        /// which point this variable is then set.
        /// 
        /// With this "just in time" reference determination,
        /// it is ensured that the 'other' CoreObject which
        /// may actually have been configured after this
        /// CoreObjectRef had been created, is actually found.
        /// </summary>
        protected CoreObject _referencedObject;

        /// <summary>
        /// The type of CoreObject that this CoreObjectRef is 
        /// referring to. Like CoreObject.Type, but actually 
        /// derived from the Type of the referenced object.
        /// </summary>
        public override string Type {
            // Reading Type resolves the reference, so the first read triggers the lookup and any
            // change subscription; a null resolution makes this throw.
            get {
                return ReferencedObject.Type;
            }
            // The setter only stores into the base; the getter never returns that stored value.
            set { base.Type = value; }
        }

        /// <summary>
        /// Determines the kind of reference this CoreObjectRef holds.
        /// </summary>
        public CoreObjectRefType RefType {
            get;
            set;
        }

        /// <summary>
        /// References the CoreObject that this CoreObjectRef is 
        /// pointing to.
        /// 
        /// The referenced CoreObject is resolved from the reference string
        /// the first time it is needed and then cached.
        /// 
        /// If some monitoring for changes in the just resolved CoreObject reference is requested,
        /// this will be set up after the referenced CoreObject is actually found.
        /// </summary>
        public virtual CoreObject ReferencedObject {
            get {
                // A failed lookup leaves the cache null, so every later access retries the lookup
                // until it succeeds.
                if (_referencedObject == null) {
                    _referencedObject = CoreObjectFactory.FindReferencedCoreObject(refStr, out CoreObjectRefType theRefType, Part);
                    // RefType is overwritten with whatever kind the lookup reports, replacing any
                    // value set earlier.
                    RefType = theRefType;

                    // The subscription is made only once, on the access that first finds the
                    // object, so the handler is not added twice by later accesses.
                    if (_referencedObject != null && CoreObjectFactory.IsReferenceNotificationRequested(refStr)) {
                        _referencedObject.Changed += OnChanged;
                    }
                }
                return _referencedObject;
            }
            // Assignments are ignored; the referenced object can only come from the constructor or
            // from resolving refStr.
            set { }
        }

        /// <summary>
        /// The CoreStruct in which the reference string is resolved
        /// (see CoreObjectFactory.FindReferencedCoreObject()).
        /// </summary>
        public CoreStruct Part {
            get;
            set;
        }

#region Constructors

        /// <summary>
        /// Creates a new CoreObjectRef that already has a reference to another CoreObject. 
        /// Whether this reference is monitored for changes, is determined by the
        /// parameter enableNotifications.
        /// </summary>
        /// <param name="refObj">a CoreObject that this CoreObjectRef is referring to.</param>
        /// <param name="name">not relevant</param>
        /// <param name="type">not relevant</param>
        /// <param name="enableNotifications">whether the reference is monitored for changes.</param>
        /// <param name="refType">the kind of reference</param>
        public CoreObjectRef(CoreObject refObj, string name, string type, bool enableNotifications, CoreObjectRefType refType, CoreObject parent = null)
            : base(name, type, parent) {
            _referencedObject = refObj;
            RefType = refType;
            // Reading ReferencedObject here returns refObj directly unless it is null, in which
            // case it tries refStr, which this constructor never sets.
            if (enableNotifications) {
                ReferencedObject.Changed += OnChanged;
            }
        }

        /// <summary>
        /// Creates a new CoreObjectRef that also sets the reference 
        /// string for the CoreObject to which this object is pointing.
        /// </summary>
        /// <param name="reference">the reference string</param>
        /// <param name="name">not relevant</param>
        /// <param name="type">not relevant</param>
        /// <param name="part">the CoreStruct in which the reference is resolved</param>
        public CoreObjectRef(string reference, string name, string type, CoreStruct part, CoreObject parent = null) : base(name, type, parent) {
            // Nothing is resolved here; the lookup waits until ReferencedObject is first read, so
            // the target may be configured after this object is created.
            refStr = reference;
            Part = part;
        }
#endregion
        
        /// <summary>
        /// finds a CoreObject within the CoreObject referenced by this CoreObjectRef.
        /// </summary>
        /// <returns>The found CoreObject, or null if it cannot be found</returns>
        /// <param name="namePathList">A list of object names in the referenced objects namespace, representing the path to the object being searched</param>
        public override CoreObject FindObject(List<string> namePathList) {
            // Each check may start a lookup; if the reference stays unresolved, all three fail and
            // null is returned.
            if (ReferencedObject is CoreStruct || ReferencedObject is CoreArray || ReferencedObject is CoreValueRef)
                return ReferencedObject.FindObject(namePathList);
            return null;
        }

        /// <summary>
        /// Notification from referenced CoreObject. Just propagates the event out.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        public void OnChanged(object sender, EventArgs e) {
            // Change notices from the referenced object are passed on as changes of this
            // reference, so listeners of the reference see them.
            FireChanged();
        }

        public override string DebugString() {
            return "NOT IMPLEMENTED";

        }
    }
}
