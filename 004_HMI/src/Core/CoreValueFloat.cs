/*
 * Holds a single-precision number behind the CoreValue interface. It converts the number on read
 * to int, long, double, bool and string, and accepts each of those types on write. Every write
 * goes through the Value property, including the constructor, arithmetic and toggling, so each one
 * raises FireChanged even when the new number equals the old. Narrowing reads truncate toward
 * zero. Writes from int, long or double round to the nearest float.
 */
using HMI.Utils;
using System;

namespace HMI.Core
{
    public class CoreValueFloat : CoreValue
    {
        /// <summary>
        /// Backing store, which this class changes only through Value so that no write skips the
        /// change notification.
        /// </summary>
        protected float _value = 0;

        protected float Value
        {
            get { return _value; }
            set { 
                _value = value;
                FireChanged();
            }
        }

        public CoreValueFloat(String name, float initialValue, CoreObject parent = null) : 
            base(name, "Float", parent)
        {
            Value = initialValue;
        }

        public override CoreValue Duplicate()
        {
            // The copy keeps the name and number but gets no parent, because the optional parent
            // argument is left at null; its constructor raises its own change event.
            return new CoreValueFloat(Name, Value);
        }

        public override String ValueAsString(bool localized = false)
        {
            if (!localized)
            {
                // Invariant formatting always uses '.' as the decimal separator, so 1.5f gives
                // "1.5" on any machine; the localized branch uses the current culture and may give
                // "1,5".
                return Value.ToString(System.Globalization.NumberFormatInfo.InvariantInfo);
            }
            else
                return Value.ToString();
        }

        public override int ValueAsInt()
        {
            // The cast truncates toward zero: 2.9f gives 2 and -2.9f gives -2.
            return (int)Value;
        }

        public override long ValueAsLong()
        {
            return (long)Value;
        }

        public override float ValueAsFloat()
        {
            return Value;
        }

        public override double ValueAsDouble()
        {
            return (double)Value;
        }

        public override Boolean ValueAsBool()
        {
            // Any nonzero number reads as true, and so does NaN.
            return Value != 0f;
        }

        public override void SetStringValue(String newValue)
        {
            try
            {
                // Parsed with invariant culture, the form ValueAsString writes. When parsing
                // fails the value is left unchanged.
                Value = Single.Parse(newValue, System.Globalization.NumberFormatInfo.InvariantInfo);
            }
            catch (Exception) { }
            return;
        }

        public override void SetIntValue(int newValue)
        {
            Value = newValue;
        }

        public override void SetLongValue(long newValue)
        {
            // A long wider than 24 significant bits may not fit a float exactly: 16777217 is
            // stored as 16777216.
            Value = newValue;
        }

        public override void SetFloatValue(float newValue)
        {
            Value = newValue;
        }

        public override void SetDoubleValue(double newValue)
        {
            // Narrowing rounds to the nearest float, and a double beyond the float range becomes
            // infinity.
            Value = (float)newValue;
        }

        public override void SetBoolValue(bool newValue)
        {
            Value = (newValue)? 1.0f: 0.0f;
        }

        public override void SetValue(IValue otherValue)
        {
            // Relies on the other value's own float conversion, so a CoreValueLong source goes
            // through its (float) cast.
            Value = otherValue.ValueAsFloat();
        }

        public override void Increment()
        {
            Value = Value + 1.0f;
        }

        public override void Decrement()
        {
            Value = Value - 1.0f;
        }

        public override void AddInt(int amount)
        {
            Value = Value + amount;
        }

        public override void AddLong(long amount)
        {
            Value = Value + amount;
        }

        public override void AddFloat(float amount)
        {
            Value = Value + amount;
        }

        public override void AddDouble(double amount)
        {
            Value = Value + (float)amount;
        }

        public override void Add(IValue operand)
        {
            Value = Value + operand.ValueAsFloat();
        }

        public override void Subtract(IValue operand)
        {
            Value = Value - operand.ValueAsFloat();
        }

        public override void SetTrue()
        {
            Value = 1.0f;
        }

        public override void SetFalse()
        {
            Value = 0.0f;
        }

        public override void Toggle()
        {
            // Zero, or negative zero, becomes 1. Every other number, NaN included, becomes 0, so
            // 3.5f toggles to 0.
            Value = (Value == 0) ? 1f : 0f;
        }

        public override String DebugString()
        {
            // Formats Value with the current culture, unlike the invariant default of
            // ValueAsString.
            return String.Format("{0} {1} = {2}\n", Type, Name, Value);
            
        }
    }
}
