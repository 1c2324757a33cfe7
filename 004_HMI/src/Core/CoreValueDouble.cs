/*
 * Wraps a double as a CoreValue: each read converts the stored number to the requested type, and
 * each write, arithmetic included, goes through the Value setter, which fires a change
 * notification every time, even when the number is unchanged.
 */
namespace HMI.Core {
    #region Value facades

    public class CoreValueDouble : CoreValue {
		protected double _value;
		protected double Value {
			get { return _value; }
			set {
				this._value = value;
                FireChanged();
            }
		}
        public CoreValueDouble(string name, double initialValue, CoreObject parent = null) : base(name, "Double", parent) {
            Value = initialValue;
        }
		public override CoreValue Duplicate() {
			// Copies only the name and number; the copy gets no parent.
			return new CoreValueDouble(this.Name, this.Value);
		}

		/*******************
		 * Value retrieval *
		 *******************/

		public override string ValueAsString(bool localized = false) {
			// Localized text uses the current culture, so 1.5 may show as 1,5; the invariant form
			// is the one SetStringValue reads back.
			return localized ? Value.ToString() : Value.ToString(System.Globalization.NumberFormatInfo.InvariantInfo);
		}
		public override int ValueAsInt() {
			// Casts truncate toward zero, so 2.7 gives 2 and -2.7 gives -2.
			return (int)Value;
		}
		public override long ValueAsLong() {
			return (long)Value;
		}
		public override float ValueAsFloat() {
			return (float)Value;
		}
		public override double ValueAsDouble() {
			return (double)Value;
		}
		public override bool ValueAsBool() {
			// Any non-zero value is true, NaN included, since NaN compares unequal to 0.
			return Value != 0;
		}

		/*******************
		 * Value assigment *
		 *******************/

		public override void SetStringValue(string newValue) {
			// Text that does not parse leaves the value as it was and fires no notification.
			try {
				// Parsed with invariant culture, the form ValueAsString writes.
				Value = double.Parse(newValue, System.Globalization.NumberFormatInfo.InvariantInfo);
			} catch(System.Exception) {}
		}
		public override void SetIntValue(int newValue) {
			Value = (double)newValue;
		}
		public override void SetLongValue(long newValue) {
			// Longs beyond 2^53 in magnitude can lose precision when converted to double.
			Value = (double)newValue;
		}
		public override void SetFloatValue(float newValue) {
			Value = (double)newValue;
		}
		public override void SetDoubleValue(double newValue) {
			Value = (double)newValue;
		}
		public override void SetBoolValue(bool newValue) {
			Value = newValue ? 1 : 0;
		}
		public override void SetValue(IValue otherValue) {
			Value = otherValue.ValueAsDouble();
		}
		public override void Increment() {
			Value += 1;
		}
		public override void Decrement() {
			Value -= 1;
		}
		public override void AddInt(int amount) {
			Value += amount;
		}
		public override void AddLong(long amount) {
			Value += amount;
		}
		public override void AddFloat(float amount) {
			Value += amount;
		}
		public override void AddDouble(double amount) {
			Value += amount;
		}
		public override void Add(IValue operand) {
			Value += operand.ValueAsDouble();
		}
		public override void Subtract(IValue operand) {
			Value -= operand.ValueAsDouble();
		}
		public override void SetTrue() {
			Value = 1;
		}
		public override void SetFalse() {
			Value = 0;
		}
		public override void Toggle() {
			// Any non-zero value, such as 2.5, toggles to 0; only 0 becomes 1.
			Value = (Value == 0) ? 1 : 0;
		}
		public override string DebugString() {
			// Interpolating Value uses the current culture, unlike the default invariant
			// ValueAsString.
			return $"{Type} {Name} = {Value}\n";
		}
    }

    #endregion
}
