/*
 * Wraps a core struct as a typed value whose Value member is created to match DataType, and
 * forwards every read, write and arithmetic call to that member. PostInitialize adds the Value and
 * IsQualityGood members. UpdateMember keeps the DataType and DataLength properties in step with
 * the struct's members. The virtual accessors let derived classes change how the value is read or
 * modified. Value is looked up in the struct on each access, so callers reach whatever member is
 * currently named Value.
 */
using System;
using HMI.Core;
using HMI.DataHandling;
using HMI.Utils;
using HMI.Views;

namespace HMI.Variables
{
    public class Variable : CoreObjectView, IValue
    {
        public DataType DataType { get; set; }
        public int DataLength { get; set; }

        //------------------------------------------------------------------------
        public string Name
        {
            // Writes are ignored; the name is always read from the core struct.
            private set { }
            get
            {
                return coreStruct.Name;
            }
        }

        
        //------------------------------------------------------------------------
        public CoreValue Value
        {
            // The member is fetched from the struct on every read rather than cached, and the cast
            // throws if that member is not a CoreValue.
            get { return (CoreValue)coreStruct.GetMember("Value"); }
            protected set { } // value can only be accessed through any of the set() methods, to enforce thread safety
        }

        //------------------------------------------------------------------------
        public Variable(CoreStruct theCoreStruct) : base(theCoreStruct)
        {
        }

        //------------------------------------------------------------------------
        protected override void Initialize()
        {
            base.Initialize();
        }

        //------------------------------------------------------------------------
        protected override void PostInitialize()
        {
            // Whatever DataType holds at this point fixes the type of the Value member, so
            // DataType has to be known before post-initialization; the quality flag starts true.
            AddValueFieldByDataType();
            coreStruct.AddMember(new CoreValueBool("IsQualityGood", true));
        }

        //------------------------------------------------------------------------
        protected virtual void AddValueFieldByDataType()
        {
            // INT, UINT and DINT share an int member, UDINT gets a long since its upper range
            // exceeds int, REAL maps to float, and STRING or any other type falls back to an empty
            // string.
            switch (DataType)
            {
                case DataType.BOOL:
                    coreStruct.AddMember(new CoreValueBool("Value", false));
                    break;

                case DataType.INT:
                case DataType.UINT:
                case DataType.DINT:
                    coreStruct.AddMember(new CoreValueInt("Value", 0));
                    break;

                case DataType.UDINT:
                    coreStruct.AddMember(new CoreValueLong("Value", 0));
                    break;

                case DataType.REAL:
                    coreStruct.AddMember(new CoreValueFloat("Value", 0));
                    break;

                case DataType.STRING:
                    coreStruct.AddMember(new CoreValueString("Value", ""));
                    break;

                default:
                    coreStruct.AddMember(new CoreValueString("Value", ""));
                    break;
            }
        }



        //-------------------------------------------------------------------
        public override void UpdateMember(CoreObject member)
        {
            // The base class handles the member first; the cases below only refresh the two
            // properties cached on this object.
            base.UpdateMember(member);

            try
            {
                switch(member.Name)
                {
                    // No extra work is needed here, as Value is read straight from the struct.
                    case "IsQualityGood":
                        break;

                    case "Value":
                        break;

                    case "DataType":
                        if (member is CoreValue)
                        {
                            CoreValue coreStringValue = (CoreValue)member;
                            // The member's text form is parsed into the enum; a member that is not
                            // a CoreValue leaves DataType unchanged.
                            DataType = Enums.ParseDataType(coreStringValue.ValueAsString());
                        }
                        break;

                    case "DataLength":
                        if (member is CoreValue)
                        {
                            CoreValue coreValue = (CoreValue)member;
                            DataLength = coreValue.ValueAsInt();
                        }
                        break;

                    default:
                        break;
                }
            }
            catch (Exception)
            {
                // Any exception from a cast or parse is only logged, so the affected property
                // keeps its previous value.
                Trace.Debug("Error in UpdateMember() for Variable");
            }
        }

        //------------------------------------------------------------------------
        // virtual functions that can be augmented by derived classes -------------
        public virtual string ValueAsString(bool localized = false)
        {
            return Value.ValueAsString();
        }

        public virtual int ValueAsInt()
        {
            return Value.ValueAsInt();
        }

        public virtual long ValueAsLong()
        {
            return Value.ValueAsLong();
        }

        public virtual float ValueAsFloat()
        {
            return Value.ValueAsFloat();
        }

        public virtual double ValueAsDouble()
        {
            return Value.ValueAsDouble();
        }

        public virtual bool ValueAsBool()
        {
            return Value.ValueAsBool();
        }


        // virtual functions --------------------------------------------------
        public virtual void SetStringValue(string newValue)
        {
            Value.SetStringValue(newValue);
        }

        public virtual void SetIntValue(int newValue)
        {
            Value.SetIntValue(newValue);
        }

        public virtual void SetLongValue(long newValue)
        {
            Value.SetLongValue(newValue);
        }

        public virtual void SetFloatValue(float newValue)
        {
            Value.SetFloatValue(newValue);
        }

        public virtual void SetDoubleValue(double newValue)
        {
            Value.SetDoubleValue(newValue);
        }

        public virtual void SetBoolValue(bool newValue)
        {
            Value.SetBoolValue(newValue);
        }

        public virtual void SetValue(IValue otherValue)
        {
            Value.SetValue(otherValue);
        }

        public virtual void Increment()
        {
            Value.Increment();
        }

        public virtual void Decrement()
        {
            Value.Decrement();
        }

        public virtual void AddInt(int amount)
        {
            Value.AddInt(amount);
        }

        public virtual void AddLong(long amount)
        {
            Value.AddLong(amount);
        }

        public virtual void AddFloat(float amount)
        {
            Value.AddFloat(amount);
        }

        public virtual void AddDouble(double amount)
        {
            Value.AddDouble(amount);
        }

        public virtual void Add(IValue operand)
        {
            Value.Add(operand);
        }

        public virtual void Subtract(IValue operand)
        {
            Value.Subtract(operand);
        }

        public virtual void SetTrue()
        {
            Value.SetTrue();
        }

        public virtual void SetFalse()
        {
            Value.SetFalse();
        }

        public virtual void Toggle()
        {
            Value.Toggle();
        }

        //-------------------------------------------------------------------
        public virtual bool IsQualityGood
        {
            get { return Value.IsQualityGood; }
            // The flag lives in two places: on the Value object and in the struct's IsQualityGood
            // member. The setter updates both, while the getter reads only the Value object.
            set
            {
                Value.IsQualityGood = value;
                coreStruct.SetMemberBoolValue("IsQualityGood", value);
            }
        }
	}
}
