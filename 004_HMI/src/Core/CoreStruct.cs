using System;
using System.Collections.Generic;
using System.Linq;
using HMI.Utils;

namespace HMI.Core
{
    /**
     *   Base class for all value containers
     *   
     *   Could also be called "CoreCollection"
     */ 


    public class CoreStruct : CoreObject
    {
        #region Delegates/Events

        /// <summary>
        /// The sender passed to handlers is the member that changed, not this struct.
        /// </summary>
        public delegate void MemberChangedEventHandler(object sender, EventArgs e);
        public event MemberChangedEventHandler MemberChanged;
        public virtual void FireMemberChanged(CoreObject member)
        {
            if (MemberChanged != null)
            {
                MemberChanged(member, EventArgs.Empty);
            }
        }


        #region Transaction Related
        public delegate void BeginTransactionEventHandler(object sender, EventArgs e);
        public event BeginTransactionEventHandler OnBeginTransaction;
        public virtual void FireBeginTransaction()
        {
            if (OnBeginTransaction != null)
            {
                OnBeginTransaction(this, EventArgs.Empty);
            }
        }

        public delegate void EndTransactionEventHandler(object sender, EventArgs e);
        public event EndTransactionEventHandler OnEndTransaction;
        public virtual void FireEndTransaction()
        {
            if (OnEndTransaction != null)
            {
                OnEndTransaction(this, EventArgs.Empty);
            }
        }


        public void BeginTransaction()
        {
            // Depth is counted so nested batches only flush when the outermost one ends; for
            // example, two Begins need two Ends before anything is sent.
            TransactionDepth++;
            FireBeginTransaction();
        }

        public void EndTransaction()
        {
            // Ending with no open transaction throws rather than letting the depth go negative.
            if (TransactionDepth > 0)
            {
                TransactionDepth--;
                if (TransactionDepth == 0)
                {
                    // Queued member changes are sent in arrival order, one per change, so a member
                    // edited twice is reported twice; EndTransaction and Changed follow only after
                    // the queue is empty.
                    while (pendingNotifications.Count > 0)
                    {
                        CoreObject sender = pendingNotifications.Dequeue();
                        FireMemberChanged(sender);
                    }
                    FireEndTransaction();
                    FireChanged();
                }
            }
            else {
                throw new InvalidOperationException("CoreStruct.EndTransaction() called too many times");
            }
        }
        #endregion


        #endregion

        #region Member Variables

        /**
         *  The list of child objects of this CoreStruct
         */
        private Dictionary<string, CoreObject> members;

        #endregion       

        /**
         *   Pending notifications during transactions
         */
        protected Queue<CoreObject> pendingNotifications;

        #region public properties
        public Dictionary<string, CoreObject> Members
        {
            get { return members;  }
        }

        #endregion

		#region Ctors

        /// <summary>
        /// Members are keyed by name and start empty, as does the queue of held-back notifications.
        /// </summary>
        public CoreStruct(string name, string type, CoreObject parent=null) :
            base(name, type, parent)
        {
            members = new Dictionary<string,CoreObject>();
            pendingNotifications = new Queue<CoreObject>();
        }
		#endregion

        #region Setters for CoreValue members

        /*
         *  Set the value of the CoreValue child named name to an int value
         */

      

        public bool SetMemberIntValue(string name, int newValue)
        {
            // Each SetMember*Value returns false without effect when the name is missing or the
            // member is not a CoreValue; the conversion itself is left to the CoreValue setter.
            CoreObject obj = GetMember(name);
            if ((obj != null) && (obj is CoreValue))
            {
                CoreValue cv = (CoreValue)obj;
                cv.SetIntValue(newValue);
                return true;

            }
            return false;
        }

       

        /*
         *  Set the value of the CoreValue child named name to a long value
         */
        public bool SetMemberLongValue(string name, long newValue)
        {
            CoreObject obj = GetMember(name);
            if ((obj != null) && (obj is CoreValue))
            {
                CoreValue cv = (CoreValue)obj;
                cv.SetLongValue(newValue);
                return true;

            }
            return false;
        }

        /*
         *  Set the value of the CoreValue child named name to a float value
         */

        public bool SetMemberFloatValue(string name, float newValue)
        {
            CoreObject obj = GetMember(name);
            if ((obj != null) && (obj is CoreValue))
            {
                CoreValue cv = (CoreValue)obj;
                cv.SetFloatValue(newValue);
                return true;

            }
            return false;
        }

        /*
         *  Set the value of the CoreValue child named name to a 64 bit float value
         */
        public bool SetMemberDoubleValue(string name, double newValue)
        {
            CoreObject obj = GetMember(name);
            if ((obj != null) && (obj is CoreValue))
            {
                CoreValue cv = (CoreValue)obj;
                cv.SetDoubleValue(newValue);
                return true;

            }
            return false;
        }

        /*
         *  Set the value of the CoreValue child named name to a boolean value
         */
        public bool SetMemberBoolValue(string name, bool newValue)
        {
            CoreObject obj = GetMember(name);
            if ((obj != null) && (obj is CoreValue))
            {
                CoreValue cv = (CoreValue)obj;
                cv.SetBoolValue(newValue);
                return true;

            }
            return false;
        }

        /*
         *  Set the value of the CoreValue child named name to a string value
         */
        public bool SetMemberStringValue(string name, string newValue)
        {
            CoreObject obj = GetMember(name);
            if ((obj != null) && (obj is CoreValue))
            {
                CoreValue cv = (CoreValue)obj;
                cv.SetStringValue(newValue);
                return true;

            }
            return false;
        }

        #endregion

        #region Getters for StructMembers

		/**
		 *   Get the member (e.g. child) object of the specified
		 *   name, if any, or null.
		 */

        public CoreObject GetMember(string name)
        {
			Trace.Info("GetMember: object has " + members.Count + " members");
			CoreObject foundMember;

			// TryGetValue avoids a KeyNotFoundException for an unknown name; a null name still
			// throws from the dictionary.
			if (members.TryGetValue(name, out foundMember))
			{
				return foundMember;
			}
            return null;
        }

        /**
         *   Return the member with the specified name, which is supposed to
         *   be a CoreValue.   This just helps typecast things appropriately.
         */

        public CoreValue GetMemberValue(string name)
        {
            CoreObject member = GetMember(name);
            if ((member != null) && (member is CoreValue))
            {
                return (CoreValue)member;
            }
            return null;
        }

        #endregion

        #region member handling

        /**
         *  Add a member to the current object
         *  
         *  But if it has a name already, leave it alone.
         */
        public void AddMember(CoreObject newMember)
        {
            if (newMember != null)
            {
                // A name already present keeps its first member; the new object is silently not
                // added, not reparented, and not subscribed.
                if (!Members.ContainsKey(newMember.Name))
                {
                    Members.Add(newMember.Name, newMember);
                    newMember.Parent = this;
                    // Subscribing here lets member changes bubble up through OnChanged to this
                    // struct's own listeners.
                    newMember.Changed += new ChangedEventHandler(OnChanged);
                }
            }
        }

        /*
         *   Inherit a value reference from our parent
         *   
         *   We do this by creating a CoreValueRef and adding it as a child 
         *   of this object.   That CoreValueRef will then (later automatically 
         *   track our parent's value.
         */

        public void InheritParentValue(CoreStruct parentObj, string valueName)
        {
            // The cast throws if the parent's member is not a CoreValue, and a missing name leaves
            // parentVal null so reading its Type throws.
            CoreValue parentVal = (CoreValue)parentObj.GetMember(valueName);
			
			CoreValueRef newValueRef = new CoreValueRef(parentVal, valueName, parentVal.Type, true, 
                                                        CoreValueRefType.ParentRef);
			AddMember(newValueRef);
        }


		public void RemoveMember(CoreObject memberToRemove)
		{
			// Removal is by name, so whatever member currently holds that name is dropped from the
			// dictionary; unsubscribing stops its changes reaching this struct.
			Members.Remove(memberToRemove.Name);
			memberToRemove.Parent = null;
			memberToRemove.Changed -= OnChanged;
		}


        public void OnChanged(object sender, EventArgs e)
        {
            // During a transaction the change is queued and both events wait for the outermost
            // EndTransaction; otherwise MemberChanged and then Changed fire at once.
            if (IsInTransaction)
            {
                pendingNotifications.Enqueue((CoreObject)sender);
            }
            else
            {
                FireMemberChanged((CoreObject)sender);
                FireChanged();
            }
        }

        #endregion

        #region path-based searching

        /// <summary>
        /// Consumes the first path segment and recurses into the match with the rest; a member that
        /// is not a struct ends the search with null, since the base FindObject has no children.
        /// The caller's list is shortened as it goes, and an empty list throws on index 0.
        /// </summary>
        public override CoreObject FindObject(List<string> namePathList)
        {
            CoreObject matchingMember;

            if (members.TryGetValue(namePathList[0], out matchingMember))
            {
                namePathList.RemoveAt(0);
                if (namePathList.Count >= 1) 
                {
                    matchingMember = matchingMember.FindObject(namePathList);
                }
                return (matchingMember);
            }
            return null;
        }
        #endregion

        #region Debug Display
        public override string DebugString()
        {
            // Doubled braces are literal braces in string.Format; members are listed through their
            // ToString, each indented four spaces.
            string result = string.Format("{0} {1} = {{\n", Type, Name);
            string memberString;
            foreach(KeyValuePair<string, CoreObject> kvp in members)
            {
                memberString = kvp.Value.ToString();
                memberString = Util.IndentLines(memberString, 4);

                result += string.Format("{0},\n", memberString);
            }
            result +=  "}";
            return result;
        }
        #endregion
    }
}
