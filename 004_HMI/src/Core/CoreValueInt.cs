/*
 * Holds one 32-bit integer behind the CoreValue interface. It converts the number to and from
 * strings, other numeric types and booleans, and applies arithmetic and toggle operations to it.
 * Every write goes through the Value property, so the constructor, each setter and each arithmetic
 * call raise one FireChanged notification, even when the number is unchanged.
 */
using System;

namespace HMI.Core
{
  public class CoreValueInt : CoreValue
  {
    protected int _value;
    protected int Value
    {
      get { return _value; }
      set
      {
        _value = value;
        FireChanged();
      }
    }

    public CoreValueInt(string name, int initialValue, CoreObject parent = null)
    : base(name, "Int", parent)
    {
      Value = initialValue;
    }

    /// <summary>
    /// The copy keeps name and number but is created with no parent.
    /// </summary>
    public override CoreValue Duplicate()
    {
      return new CoreValueInt(Name, Value);
    }

    public override string ValueAsString(bool localized = false)
    {
      return Value.ToString();
    }

    public override int ValueAsInt()
    {
      return Value;
    }

    public override long ValueAsLong()
    {
      return (long)Value;
    }

    public override float ValueAsFloat()
    {
      return (float)Value;
    }

    public override double ValueAsDouble()
    {
      return (double)Value;
    }

    public override bool ValueAsBool()
    {
      return Value != 0;
    }

    public override void SetStringValue(string newValue)
    {
      // A string that fails to parse leaves the value unchanged and fires no notification, because
      // the exception comes before Value is assigned.
      try
      {
        if (newValue.StartsWith("0x"))
        {
          // Base-16 conversion, so "0x1F" gives 31 and "0xFFFFFFFF" gives -1.
          Value = Convert.ToInt32(newValue, 16);
        }
        else if (newValue.StartsWith("#"))
        {
          // Drops the leading "#" so that "#FF" is read as hex and gives 255.
          string s = newValue.Substring(1);
          Value = Convert.ToInt32(s, 16);
        }
        else
        {
          Value = int.Parse(newValue);
        }
      }
      catch (Exception)
      {
      }
    }

    public override void SetIntValue(int newValue)
    {
      Value = newValue;
    }

    public override void SetLongValue(long newValue)
    {
      Value = (int)newValue;
    }

    public override void SetFloatValue(float newValue)
    {
      // The cast truncates toward zero, so 2.9 becomes 2 and -2.9 becomes -2.
      Value = (int)newValue;
    }

    public override void SetDoubleValue(double newValue)
    {
      Value = (int)newValue;
    }

    public override void SetBoolValue(bool newValue)
    {
      Value = newValue ? 1 : 0;
    }

    public override void SetValue(IValue otherValue)
    {
      Value = otherValue.ValueAsInt();
    }

    public override void Increment()
    {
      Value += 1;
    }

    public override void Decrement()
    {
      Value -= 1;
    }

    public override void AddInt(int amount)
    {
      Value += amount;
    }

    public override void AddLong(long amount)
    {
      Value += (int)amount;
    }

    public override void AddFloat(float amount)
    {
      // The amount is truncated before adding, so repeated AddFloat(0.9f) calls never change the
      // value.
      Value += (int)amount;
    }

    public override void AddDouble(double amount)
    {
      Value += (int)amount;
    }

    public override void Add(IValue operand)
    {
      Value += operand.ValueAsInt();
    }

    public override void Subtract(IValue operand)
    {
      Value -= operand.ValueAsInt();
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
      // Any nonzero value toggles to 0, and only 0 toggles to 1.
      Value = Value == 0 ? 1 : 0;
    }
    
    public override string DebugString()
    {
      return string.Format("{0} {1} = {2}\n", Type, Name, Value);
    }
  }
}
