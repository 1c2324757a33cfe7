/*
 * Holds a 64-bit integer behind the CoreValue interface. It converts the integer to the other
 * numeric types, bool and string on read, and accepts each of them on write. All writes pass
 * through the Value property, so every setter, arithmetic step and toggle raises FireChanged, even
 * when the number stays the same. Fractional input is truncated toward zero before it is stored or
 * added. Strings may be decimal or hexadecimal.
 */
using HMI.Utils;
using System;

namespace HMI.Core
{
    public class CoreValueLong : CoreValue
    {
        /// <summary>
        /// Backing store, changed in this class only through Value so that every write notifies.
        /// </summary>
        protected long _value = 0;

        protected long Value
        {
            get { return _value; }
            set
            { 
                _value = value;
                FireChanged();
            }
        }

        public CoreValueLong(String name, long initialValue, CoreObject parent = null)
			: base(name, "Long", parent)
        {
            Value = initialValue;
        }

        public override CoreValue Duplicate()
        {
            // The copy gets the same name and number but no parent, since the optional argument
            // stays null.
            return new CoreValueLong(Name, Value);
        }

        public override String ValueAsString(bool localized = false)
        {
            // The localized flag is ignored: both cases use ToString with the current culture.
            return Value.ToString();
        }

        public override int ValueAsInt()
        {
            // Under the default unchecked arithmetic only the low 32 bits survive: 4294967297
            // gives 1.
            return (int)Value;
        }

        public override long ValueAsLong()
        {
            return Value;
        }

        public override float ValueAsFloat()
        {
            // Magnitudes above 2^24 may round: 16777217 reads back as 16777216.
            return (float)Value;
        }

        public override double ValueAsDouble()
        {
            return (double)Value;
        }

        public override Boolean ValueAsBool()
        {
            return Value != 0;
        }

        public override void SetStringValue(String newValue)
        {
            // A null or unparsable string leaves the value unchanged, because any exception is
            // swallowed. Only a lowercase "0x" prefix takes the hex path; "0X1F" goes to
            // Int64.Parse, fails and is ignored.
            try { 
                
                // handle hex prefix (0x or #)
                if (newValue.StartsWith("0x"))
                {
                    // Convert.ToInt64 with base 16 accepts the 0x prefix itself and reads a full
                    // 16 digits as two's complement: "0xFF" gives 255, "0xFFFFFFFFFFFFFFFF" gives
                    // -1.
                    Value = Convert.ToInt64(newValue, 16);
                }
                else if (newValue.StartsWith("#"))
                {
                    // The '#' is stripped before converting: "#1A" becomes "1A", which parses to
                    // 26.
                    String temp = newValue.Substring(1);
                    Value = Convert.ToInt64(temp, 16);
                }
                else
                {
                    // Plain decimal text, parsed with the current culture.
                    Value = Int64.Parse(newValue);
                }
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
            Value = newValue;
        }

        public override void SetFloatValue(float newValue)
        {
            // Truncation is toward zero: 2.9f stores 2 and -2.9f stores -2.
            Value = (long)newValue;             //truncation
        }

        public override void SetDoubleValue(double newValue)
        {
            Value = (long)newValue;             //truncation
        }

        public override void SetBoolValue(bool newValue)
        {
            Value = (newValue) ? 1 : 0;
        }

        public override void SetValue(IValue otherValue)
        {
            Value = otherValue.ValueAsLong();
        }
        public override void Increment()
        {
            Value = Value + 1;
        }

        public override void Decrement()
        {
            Value = Value - 1;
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
            // The amount is truncated before adding, so calling AddFloat(0.6f) twice changes
            // nothing and AddFloat(-1.5f) subtracts 1.
            Value = Value + (long)amount;       // truncation
        }

        public override void AddDouble(double amount)
        {
            Value = Value + (long)amount;       // truncation
        }

        public override void Add(IValue operand)
        {
            // Uses the operand's own ValueAsLong; for a CoreValueFloat operand that is a cast that
            // drops the fraction.
            Value = Value + operand.ValueAsLong();      // dont truncate this one
        }

        public override void Subtract(IValue operand)
        {
            Value = Value - operand.ValueAsLong();      // dont truncate this one
        }

        public override void SetTrue()
        {
            Value = 1;
        }

        public override void SetFalse()
        {
            Value = 0;
        }

        public override void Toggle()
        {
            // Any nonzero number becomes 0 and zero becomes 1, so 5 toggles to 0.
            Value = (Value != 0) ? 0 : 1;
        }

        public override String DebugString()
        {
            return String.Format("{0} {1} = {2}\n", Type, Name, Value);
	    }
    }
}
