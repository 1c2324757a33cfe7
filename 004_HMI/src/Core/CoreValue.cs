/*
 * Defines the abstract contract for a named, typed value node in the core object tree. It covers
 * reading the value as string, int, long, float, double or bool, and writing it from those types
 * or from another IValue. It also covers stepping and adding, boolean set and toggle, duplication
 * and a quality flag. Subclasses supply every operation, while the base only passes name, type and
 * parent to CoreObject.
 */
namespace HMI.Core
{
    public abstract class CoreValue : CoreObject, IValue
    {
        public CoreValue(string name, string type, CoreObject parent = null)
            : base(name, type, parent)
        {

        }

        /// <summary>
        /// Seeds the value by parsing s through the subclass's SetStringValue; because this runs
        /// inside the base constructor, the override executes before the derived constructor body
        /// has run.
        /// </summary>
        public CoreValue(string name, string type, string s, CoreObject parent = null)
            : base(name, type, parent)
        {
            SetStringValue(s);
        }

        #region Property section

        /// <summary>
        /// Plain flag here; virtual so that CoreValueRef can route it to its target instead.
        /// </summary>
        public virtual bool IsQualityGood { get; set; }

        #endregion 

        /// <summary>
        /// CoreValueRef answers with a copy of its target, not of itself.
        /// </summary>
        public abstract CoreValue Duplicate();

        public abstract string ValueAsString(bool localized = false);
        public abstract int ValueAsInt();
        public abstract long ValueAsLong();
        public abstract float ValueAsFloat();
        public abstract double ValueAsDouble();
        public abstract bool ValueAsBool();

        public abstract void SetStringValue(string newValue);
        public abstract void SetIntValue(int newValue);
        public abstract void SetLongValue(long newValue);
        public abstract void SetFloatValue(float newValue);
        public abstract void SetDoubleValue(double newValue);
        public abstract void SetBoolValue(bool newValue);
        public abstract void SetValue(IValue otherValue);

        public abstract void Increment();
        public abstract void Decrement();
        public abstract void AddInt(int amount);
        public abstract void AddLong(long amount);
        public abstract void AddFloat(float amount);
        public abstract void AddDouble(double amount);
        public abstract void Add(IValue operand);
        public abstract void Subtract(IValue operand);

        public abstract void SetTrue();
        public abstract void SetFalse();
        public abstract void Toggle();
    }  // class CoreValue


} // namespace HMI.Core
