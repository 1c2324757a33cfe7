/*
 * A text value under the shared value contract. Numeric reads parse the text as an
 * invariant-culture double and then cast it, and numeric writes store invariant-culture text.
 * Arithmetic reads the current number, adds to it and writes the result back as text. Every write
 * goes through the hidden Value property, which calls FireChanged.
 */
using System;
using System.Globalization;
using HMI.Utils;

namespace HMI.Core
{
	public class CoreValueString : CoreValue
	{
		/// <summary>
		/// Hides the base Value. Every write, including the constructor's, calls FireChanged.
		/// </summary>
		protected new string Value
		{
		    get { return _value; }
		    set 
		    { 
		        _value = value;
				FireChanged();
		    }
		}
		protected string _value = "";
		
		public CoreValueString(string name, string initialValue, CoreObject parent = null)
		: base(name, "String", parent)
		{
			this.Value = initialValue;
		}

		public override CoreValue Duplicate()
		{
			// The copy carries the name and the text but no parent.
			return new CoreValueString(this.Name, this.Value);
		}

    	public override string ValueAsString(bool localized = false)
        {
			// The stored text is returned as it is; the localized flag is not used.
			return this.Value;
        }

        public override int ValueAsInt()
        {
			// The text is parsed as a double and then cast, so "3.7" gives 3 and "-3.7" gives -3.
			// Text that is not a number makes Double.Parse throw a FormatException.
			return (int)Double.Parse(this.Value, NumberFormatInfo.InvariantInfo);
        }

        public override long ValueAsLong()
        {
			return (long)Double.Parse(this.Value, NumberFormatInfo.InvariantInfo);
        }

        public override float ValueAsFloat()
        {
			return (float)Double.Parse(this.Value, NumberFormatInfo.InvariantInfo);
        }

        public override double ValueAsDouble()
        {
			return Double.Parse(this.Value, NumberFormatInfo.InvariantInfo);
        }

        public override bool ValueAsBool()
        {
			// The words run first: empty text and "false" give false, "true" (what SetBoolValue
			// stores) gives true; other text is read as a number, so "0.5" gives true.
			if ((this.Value.Length == 0) || (this.Value.ToLower() == "false"))
			{
				return false;
			}
			return (this.Value.ToLower() == "true") || (this.ValueAsDouble() != 0);
        }

		public override void SetStringValue(string newValue)
		{
			this.Value = newValue;
		}

		public override void SetIntValue(int newValue)
		{
			// Numbers are written with invariant culture, the form the reads parse.
			this.Value = newValue.ToString(CultureInfo.InvariantCulture);
		}

		public override void SetLongValue(long newValue)
		{
			this.Value = newValue.ToString(CultureInfo.InvariantCulture);
		}

		public override void SetFloatValue(float newValue)
		{
			this.Value = newValue.ToString(CultureInfo.InvariantCulture);
		}

		public override void SetDoubleValue(double newValue)
		{
			this.Value = newValue.ToString(CultureInfo.InvariantCulture);
		}

		public override void SetBoolValue(bool newValue)
		{
			// bool.ToString stores True or False, while SetTrue and SetFalse store 1 and 0.
			// ValueAsBool reads all four forms.
			this.Value = newValue.ToString();
		}

		public override void SetValue(IValue otherValue)
		{
			// Takes the other value's text form, so a CoreValueBool source arrives as 0 or 1.
			this.Value = otherValue.ValueAsString();
		}

		public override void Increment()
		{
			// The step goes through long, so any fraction is dropped: "2.5" reads as 2 and becomes
			// "3".
			this.SetLongValue(this.ValueAsLong() + 1);
		}

		public override void Decrement()
		{
			this.SetLongValue(this.ValueAsLong() - 1);
		}

		public override void AddInt(int amount)
		{
			// Reads, adds and writes back: "10" with an amount of 5 becomes "15".
			this.SetIntValue(this.ValueAsInt() + amount);
		}

		public override void AddLong(long amount)
		{
			this.SetLongValue(this.ValueAsLong() + amount);
		}

		public override void AddFloat(float amount)
		{
			this.SetFloatValue(this.ValueAsFloat() + amount);
		}

		public override void AddDouble(double amount)
		{
			this.SetDoubleValue(this.ValueAsDouble() + amount);
		}

		public override void Add(IValue operand)
		{
			// The operand's runtime type picks the width of the sum. Any other IValue, such as a
			// bool or string value, leaves the text unchanged and fires nothing.
			if (operand as CoreValueInt != null) 
			{
				this.AddInt(operand.ValueAsInt());
			} 
			else if (operand as CoreValueLong != null)
			{
				this.AddLong(operand.ValueAsLong());
			}
			else if (operand as CoreValueFloat != null)
			{
				this.AddFloat(operand.ValueAsFloat());
			}
			else if (operand as CoreValueDouble != null)
			{
				this.AddDouble(operand.ValueAsDouble());
			}
		}

		public override void Subtract(IValue operand)
		{
			// Subtracting adds the negated operand through the same type dispatch.
			if (operand as CoreValueInt != null) 
			{
				this.AddInt(-operand.ValueAsInt());
			} 
			else if (operand as CoreValueLong != null)
			{
				this.AddLong(-operand.ValueAsLong());
			}
			else if (operand as CoreValueFloat != null)
			{
				this.AddFloat(-operand.ValueAsFloat());
			}
			else if (operand as CoreValueDouble != null)
			{
				this.AddDouble(-operand.ValueAsDouble());
			}
		}

		public override void SetTrue()
		{
			this.Value = "1";
		}

		public override void SetFalse()
		{
			this.Value = "0";
		}

		public override void Toggle()
		{
			// Text that is not empty, not a bool word and not a number makes ValueAsBool throw
			// here, before any write.
			if (!this.ValueAsBool()) 
				{ this.Value = "1"; } 
			else 
				{ this.Value = "0"; }
		}

		public override string DebugString()
		{
			return(String.Format("{0} {1} = {2}\n", this.Type, this.Name, this.Value));
		}
	}
}
