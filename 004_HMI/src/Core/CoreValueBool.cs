/*
 * A boolean value under the shared value contract: every numeric and text read gives 0 or 1, any
 * nonzero number written counts as true, and the arithmetic calls do nothing. Each write goes
 * through the hidden Value property, which calls FireChanged.
 */
using System;
using HMI.Utils;
using HMI.DataHandling;

namespace HMI.Core
{
	public class CoreValueBool : CoreValue
	{
		/// <summary>
		/// Hides the base Value with new. The setter calls FireChanged on every write, even when
		/// the value does not change, so the constructor's first write also fires.
		/// </summary>
		protected new bool Value
		{
		    get { return _value; }
		    set 
		    { 
		        _value = value;
				FireChanged();
		    }
		}
		protected bool _value = false;
		
		public CoreValueBool(string name, bool initialValue, CoreObject parent = null)
		: base(name, "Bool", parent)
		{
			this.Value = initialValue;
		}

		public override CoreValue Duplicate()
		{
			// The copy gets the name and the value but no parent, because the parent argument is
			// left at null.
			return new CoreValueBool(this.Name, this.Value);
		}

    	public override string ValueAsString(bool localized = false)
        {
			// The text is always 0 or 1, whatever localized says.
			if (!this.Value) { return "0"; }
			return "1";
        }

        public override int ValueAsInt()
        {
			if (!this.Value) { return 0; }
			return 1;
        }

        public override long ValueAsLong()
        {
			return (this.Value)? (long)1 : 0;
        }

        public override float ValueAsFloat()
        {
			if (!this.Value) { return 0; }
			return 1f;
        }

        public override double ValueAsDouble()
        {
			if (!this.Value) { return 0; }
			return (double)1f;
        }

        public override bool ValueAsBool()
        {
			return this.Value;
        }

		public override void SetStringValue(string newValue)
		{
			try 
			{ 
				// When ParseBool throws, the setter is never reached, so the old value stays and
				// no change fires.
				this.Value = Util.ParseBool(newValue); 
			} catch (Exception) { return; }
		}

		public override void SetIntValue(int newValue)
		{
			this.Value = (newValue != 0)? true : false;
		}

		public override void SetLongValue(long newValue)
		{
			this.Value = (newValue != 0)? true : false;
		}

		public override void SetFloatValue(float newValue)
		{
			// Any nonzero float counts as true. NaN also compares unequal to zero, so it gives
			// true as well.
			this.Value = (newValue != 0)? true : false;
		}

		public override void SetDoubleValue(double newValue)
		{
			this.Value = (newValue != 0)? true : false;
		}

		public override void SetBoolValue(bool newValue)
		{
			this.Value = newValue;
		}

		public override void SetValue(IValue otherValue)
		{
			this.Value = otherValue.ValueAsBool();
		}

		/// <summary>
		/// Arithmetic has no meaning for a bool, so Increment through Subtract leave the value
		/// alone and fire nothing.
		/// </summary>
		public override void Increment()
		{
			// No action taken
		}

		public override void Decrement()
		{
			// No action taken
		}

		public override void AddInt(int amount)
		{
			// No action taken
		}

		public override void AddLong(long amount)
		{
			// No action taken
		}

		public override void AddFloat(float amount)
		{
			// No action taken
		}

		public override void AddDouble(double amount)
		{
			// No action taken
		}

		public override void Add(IValue operand)
		{
			// No action taken
		}

		public override void Subtract(IValue operand)
		{
			// No action taken
		}

		public override void SetTrue()
		{
			this.Value = true;
		}

		public override void SetFalse()
		{
			this.Value = false;
		}

		public override void Toggle()
		{
			this.Value = !this.Value;
		}

		public override string DebugString()
		{
			// Here the bool is formatted as True or False, unlike the 0 and 1 that ValueAsString
			// returns.
			return(String.Format("{0} {1} = {2}\n", this.Type, this.Name, this.Value));
		}
	}
}
