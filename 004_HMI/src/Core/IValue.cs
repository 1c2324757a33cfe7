/*
 * Contract that every typed value meets: read out as each primitive type, write in from each, copy
 * from another IValue, step or add arithmetic, set or toggle truth, and carry a quality flag. Each
 * implementation decides how its own type converts.
 */
using HMI.Utils;
using HMI.Core;

namespace HMI.Core
{
	public interface IValue
	{
		string ValueAsString(bool localized = false);
		int ValueAsInt();
		long ValueAsLong();
		float ValueAsFloat();
		double ValueAsDouble();
		bool ValueAsBool();

		void SetStringValue(string newValue);
		void SetIntValue(int newValue);
		void SetLongValue(long newValue);
		void SetFloatValue(float newValue);
		void SetDoubleValue(double newValue);
		void SetBoolValue(bool newValue);

		void SetValue(IValue otherValue);

		// Member functions. 
		void Increment();
		void Decrement();
		void AddInt(int amount);
		void AddLong(long amount);
		void AddFloat(float amount);
		void AddDouble(double amount);
		void Add(IValue operand);
		void Subtract(IValue operand);
		void SetTrue();
		void SetFalse();
		void Toggle();

        bool IsQualityGood 
        {
            get; 
            set;
        }
	}
}
