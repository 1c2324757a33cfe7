/*
 * Wraps a reference to another value so that reads, writes, arithmetic and quality pass through to
 * the target, giving defaults or doing nothing while no target is found. The target is either
 * handed to the first constructor or found lazily: the second constructor keeps a reference string
 * and an owning struct, and the first successful read of ReferencedObject resolves them through
 * CoreObjectFactory and caches the result. When notifications are wanted, the wrapper subscribes
 * to the target's Changed event and re-raises it as its own. Type, Duplicate and FindObject also
 * defer to the target where its kind allows.
 */
using System;
using System.Collections.Generic;
using HMI.Utils;
using HMI.Variables;

namespace HMI.Core
{
    public class CoreValueRef : CoreValue
    {
        /// <summary>
        /// Reference text that ReferencedObject resolves while _referencedObject is still null.
        /// </summary>
        public string refStr;
        /// <summary>
        /// Cached target; in this class, once non-null it is not looked up again, so later changes
        /// to refStr or Part have no effect.
        /// </summary>
        protected IValue _referencedObject;

        /// <summary>
        /// Follows chains of references to the final value: a reference whose target is a CoreValue
        /// (possibly another reference) recurses, while one whose target is missing or not a
        /// CoreValue, such as a variable, gives null. A non-reference input comes back unchanged
        /// and null gives null.
        /// </summary>
        public static CoreValue DereferenceValue(CoreValue obj)
        {
            if (obj is CoreValueRef)
            {
                CoreValueRef valueRef = (CoreValueRef)obj;
                if (valueRef.ReferencedObject is CoreValue)
                {
                    return DereferenceValue(valueRef.ReferencedObject as CoreValue);
                }
            }
            else if (obj != null)
                return obj;
            return null;
        }

        /// <summary>
        /// Binds straight to a known target, so no lookup happens. With notifications on, a
        /// CoreValue target is subscribed directly, and remote or local variables through their
        /// Value member; these casts need refType to match the object's real kind, or they throw
        /// InvalidCastException.
        /// </summary>
        public CoreValueRef(IValue refObj, string name, string type, bool enableNotifications, CoreValueRefType refType, CoreObject parent = null)
            :base(name, type, parent)
        {
            _referencedObject = refObj;
            RefType = refType;
            if (enableNotifications)
            {
                if (ReferencedObject is CoreValue)
                        (ReferencedObject as CoreValue).Changed += OnChanged;
                else if (refType == CoreValueRefType.RemoteVarRef)
                {
                    RemoteVariable pv = (RemoteVariable)ReferencedObject;
                    pv.Value.Changed += new CoreObject.ChangedEventHandler(OnChanged);
                }
                else if(refType ==  CoreValueRefType.LocalVarRef)
                {
                    Variable pv = (Variable) ReferencedObject;
                    pv.Value.Changed += new CoreObject.ChangedEventHandler(OnChanged);
                }
            }
        }

        /// <summary>
        /// Defers the lookup: only the reference text and the struct it is resolved against are
        /// kept, and RefType keeps its default until the first read of ReferencedObject.
        /// </summary>
        public CoreValueRef(string reference, string name, string type, CoreStruct part, CoreObject parent = null)
             :base(name, type, parent)
        {
            refStr = reference;
            Part = part;
        }

        public CoreValueRefType RefType {get; set;}
        public CoreStruct Part{get; set;}

        /// <summary>
        /// While resolution returns null the cache stays null, so each read repeats the lookup and
        /// a target that appears later is still found. Subscription happens only on the read that
        /// first succeeds, and only if the factory reports that the reference string asks for
        /// notifications.
        /// </summary>
        public virtual IValue ReferencedObject
        {
            get
            {
                if (_referencedObject == null)
                {
                    CoreValueRefType refType;
                    _referencedObject = CoreObjectFactory.FindReferencedCoreValue(refStr, out refType, Part);
                    RefType = refType;
                    if (_referencedObject != null 
                        && CoreObjectFactory.IsReferenceNotificationRequested(refStr))
                    {
                        if (_referencedObject is CoreValue)
                            (_referencedObject as CoreValue).Changed += OnChanged;
                        else  if (refType == CoreValueRefType.RemoteVarRef)
                        {
                            RemoteVariable pv = (RemoteVariable)_referencedObject;
                            pv.Value.Changed += new CoreObject.ChangedEventHandler(OnChanged);
                        }
                    }
                 }
 
                return _referencedObject;
            }
            set
            {
            }
        }

        /// <summary>
        /// Reading resolves the target; a CoreValue target's type is reported so the reference
        /// looks like what it points to, otherwise the constructor's type. Setting stores into the
        /// base, which a CoreValue target's answer hides.
        /// </summary>
        public override string Type
        {
            get
            {
                if (ReferencedObject is CoreValue)
                    return (ReferencedObject as CoreValue).Type;

                return base.Type;
            }
            set
            {
                base.Type = value;
            }
        }

        /// <summary>
        /// Copies the target's value, so the copy stops following the target; null when the target
        /// is missing or not a CoreValue.
        /// </summary>
        public override CoreValue Duplicate()
        {
            if (ReferencedObject is CoreValue)
                    return (ReferencedObject as CoreValue).Duplicate();
            return null;
        }

        /// <summary>
        /// Member paths go on to structs, arrays, other references and a Variable's coreStruct; any
        /// other target, or none, gives null.
        /// </summary>
        public override CoreObject FindObject(List<string> namePathList) 
        {
            if ((ReferencedObject is CoreStruct) ||(ReferencedObject is CoreArray) || (ReferencedObject is CoreValueRef))
                return ((CoreObject)ReferencedObject).FindObject( namePathList ); 

            if (ReferencedObject is Variable)
            {
                Variable v = (Variable)ReferencedObject;
                return (v.coreStruct.FindObject(namePathList));
            }
            return null;
        }

        /// <summary>
        /// Each reader resolves the target first; while it is missing, strings read as null,
        /// numbers as 0 and bools as false.
        /// </summary>
        public override string ValueAsString(bool localized = false) 
        {
            if (ReferencedObject == null)
                return null;
            return ReferencedObject.ValueAsString( localized );
        }

        public override int ValueAsInt()
        {
            if (ReferencedObject == null)
                return 0;
            return ReferencedObject.ValueAsInt();
        }

        public override long ValueAsLong()
        {
            if (ReferencedObject == null)
                return 0;
            return ReferencedObject.ValueAsLong();
        }

        public override float ValueAsFloat()
        {
            if (ReferencedObject == null)
                return 0;
            return ReferencedObject.ValueAsFloat();
        }

        public override double ValueAsDouble()
        {
            if (ReferencedObject == null)
                return 0;
            return ReferencedObject.ValueAsDouble();
        }

        public override bool ValueAsBool()
        {
            if (ReferencedObject == null)
                return false;
            return ReferencedObject.ValueAsBool();
        }

        /// <summary>
        /// Writers and arithmetic go to the target and are dropped while it is missing; the
        /// resulting Changed reaches this wrapper only if it subscribed.
        /// </summary>
        public override void SetStringValue(string newValue) 
        {
            if (ReferencedObject == null)
                return;
            ReferencedObject.SetStringValue(newValue); 
        }

        public override void SetIntValue(int newValue) 
        {
            if (ReferencedObject == null)
                return;
            ReferencedObject.SetIntValue(newValue); 
        }

        public override void SetLongValue(long newValue) 
        {
            if (ReferencedObject == null)
                return;
            ReferencedObject.SetLongValue(newValue); 
        }

        public override void SetFloatValue(float newValue) 
        {
            if (ReferencedObject == null)
                return;
            ReferencedObject.SetFloatValue(newValue); 
        }

        public override void SetDoubleValue(double newValue) 
        {
            if (ReferencedObject == null)
                return;
            ReferencedObject.SetDoubleValue(newValue); 
        }

        public override void SetBoolValue(bool newValue) 
        {
            if (ReferencedObject == null)
                return;
            ReferencedObject.SetBoolValue(newValue); 
        }

        public override void SetValue(IValue otherValue)
        {
            if (ReferencedObject == null)
                return;
            ReferencedObject.SetValue(otherValue);
        }

        public override void Increment() 
        {
            if (ReferencedObject == null)
                return;
            ReferencedObject.Increment();
        }

        public override void Decrement() 
        {
            if (ReferencedObject == null)
                return;
            ReferencedObject.Decrement();
        }

        public override void AddInt( int amount ) 
        {
            if (ReferencedObject == null)
                return;
            ReferencedObject.AddInt(amount);
        }

        public override void AddLong( long amount ) 
        {
            if (ReferencedObject == null)
                return;
            ReferencedObject.AddLong(amount);
        }

        public override void AddFloat( float amount ) 
        {
            if (ReferencedObject == null)
                return;
            ReferencedObject.AddFloat(amount);
        }

        public override void AddDouble( double amount ) 
        {
            if (ReferencedObject == null)
                return;
            ReferencedObject.AddDouble(amount);
        }

        public override void Add( IValue operand ) 
        {
            if (ReferencedObject == null)
                return;
            ReferencedObject.Add(operand);
        }

        public override void Subtract( IValue operand ) 
        {
            if (ReferencedObject == null)
                return;
            ReferencedObject.Subtract(operand);
        }

        public override void SetTrue() 
        {
            if (ReferencedObject == null)
                return;
            ReferencedObject.SetTrue();
        }

        public override void SetFalse() 
        {
            if (ReferencedObject == null)
                return;
            ReferencedObject.SetFalse();
        }

        public override void Toggle() 
        {
            if (ReferencedObject == null)
                return;
            ReferencedObject.Toggle();
        }

        #region Quality
        /// <summary>
        /// A missing target counts as bad quality, and setting quality on it is ignored.
        /// </summary>
        public override bool IsQualityGood
        {
            get
            {
                if (ReferencedObject == null)
                    return false;
                return ReferencedObject.IsQualityGood;
            }
            set
            {
                if (ReferencedObject == null)
                    return;

                ReferencedObject.IsQualityGood = value;
            }
        }
        #endregion

        /// <summary>
        /// Handler on the target's Changed event, so listeners on the reference see the target's
        /// updates.
        /// </summary>
        public void OnChanged(object sender, EventArgs e)
        {
            FireChanged();
        }

        #region debug methods

        /// <summary>
        /// A missing target prints as just the newline, since string.Format renders a null argument
        /// as empty.
        /// </summary>
        public override string DebugString()
        {
            return string.Format("{0}\n",
                ValueAsString(false));
        }
        #endregion 
    }// class CoreValueRef

} // namespace HMI.Core
