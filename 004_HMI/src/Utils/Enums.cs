/*
 * Turns the text values of configuration attributes into enum values, with one static method per
 * enum type. Each method matches its input exactly and with case, using a switch on the string.
 * Input that matches no case, including null or a differently cased spelling, does not throw; the
 * method returns a fixed fallback instead. Because of this, a misspelled attribute shows up only
 * as the default behaviour, not as an error.
 */
using HMI.DataHandling;


namespace HMI.Utils
{
    public class Enums
    {
		/// <summary>
		/// Falls back to Horizontal. For example, "tangent" in lower case returns Horizontal, not
		/// Tangent.
		/// </summary>
		public static CircularGaugeLabelOrientation ParseCircularGaugeLabelRotation(string str)
		{
            switch (str)
            {
                case "Horizontal":
                    return CircularGaugeLabelOrientation.Horizontal;

                case "Tangent":
                    return CircularGaugeLabelOrientation.Tangent;

                case "Radial":
                    return CircularGaugeLabelOrientation.Radial;

            }

            return CircularGaugeLabelOrientation.Horizontal;
		}

		/// <summary>
		/// An unknown encoding name, such as "UTF-8" with a hyphen, does not match "UTF8" and
		/// becomes ASCII.
		/// </summary>
		public static HMI.DataHandling.StringFormat ParseStringFormat(string str)
		{
            switch (str)
            {
                case "ASCII":
                    return StringFormat.ASCII;

                case "UTF8":
                    return StringFormat.UTF8;

                case "UTF16":
                    return StringFormat.UTF16;

                case "Shift_JIS":
                    return StringFormat.Shift_JIS;

            }

            return StringFormat.ASCII;
		}

		/// <summary>
		/// "Integer" and "INT" are separate spellings that map to separate enum members. Any
		/// unknown type name, including null, is handled by the default branch and becomes STRING.
		/// </summary>
		public static HMI.DataHandling.DataType ParseDataType(string str)
		{
            switch (str)
            {
                case "BOOL":
                    return DataType.BOOL;

                case "Integer":
                    return DataType.Integer;

                case "INT":
                    return DataType.INT;

                case "UINT":
                    return DataType.UINT;

                case "DINT":
                    return DataType.DINT;

                case "UDINT":
                    return DataType.UDINT;

                case "REAL":
                    return DataType.REAL;

                case "STRING":
                    return DataType.STRING;

                default:
                    return DataType.STRING;
            }
		}

		/// <summary>
		/// Falls back to None, the same value as the explicit "None" case.
		/// </summary>
		public static TextFormat ParseTextFormat(string str)
		{
            switch (str)
            {
                case "None":
                    return TextFormat.None;

                case "Number":
                    return TextFormat.Number;

                case "AllCaps":
                    return TextFormat.AllCaps;

            }

            return TextFormat.None;
		}

		/// <summary>
		/// Falls back to Inside.
		/// </summary>
		public static CircularGaugeLabelPosition ParseCircularGaugeLabelPosition(string str)
		{
            switch (str)
            {
                case "Inside":
                    return CircularGaugeLabelPosition.Inside;

                case "Outside":
                    return CircularGaugeLabelPosition.Outside;

            }

            return CircularGaugeLabelPosition.Inside;

		}

		/// <summary>
		/// Falls back to None, so an unknown gradient name turns the gradient off.
		/// </summary>
		public static GradientType ParseGradientType(string str)
		{
            switch (str)
            {
                case "None":
                    return GradientType.None;

                case "Linear":
                    return GradientType.Linear;

                case "Radial":
                    return GradientType.Radial;

                case "Angular":
                    return GradientType.Angular;

            }

            return GradientType.None;

		}

		/// <summary>
		/// The input "Normal" maps to FontStyle.Regular, so the input names do not all match the
		/// enum member names.
		/// </summary>
		public static System.Drawing.FontStyle ParseFontStyle(string str)
		{
            switch (str)
            {
                case "Normal":
                    return System.Drawing.FontStyle.Regular;

                case "Bold":
                    return System.Drawing.FontStyle.Bold;

                case "Italic":
                    return System.Drawing.FontStyle.Italic;

                // Both spellings give the combined flag value Bold | Italic, because FontStyle is
                // a flags enum.
                case "Bold-Italic":
                case "BoldItalic":
                    return System.Drawing.FontStyle.Bold | System.Drawing.FontStyle.Italic;
            }

            return System.Drawing.FontStyle.Regular;

		}

		/// <summary>
		/// The input "Bin" gives Binary, and the full word "Binary" is not matched; it reaches the
		/// Binary fallback anyway.
		/// </summary>
		public static HMI.DataHandling.DataFormat ParseDataFormat(string str)
		{
            switch (str)
            {
                case "Bin":
                    return DataFormat.Binary;

                case "BCD":
                    return DataFormat.BCD;
            }

            return DataFormat.Binary;
		}

		/// <summary>
		/// Six input names map onto only four enum members. The high-word-first big-endian form and
		/// the low-word-first little-endian form give the plain BigEndian and LittleEndian values.
		/// </summary>
		public static HMI.DataHandling.ByteOrder ParseByteOrder(string str)
		{
            switch (str)
            {
                case "BigEndian":
                    return ByteOrder.BigEndian;

                case "LittleEndian":
                    return ByteOrder.LittleEndian;

                case "BigEndianLowWordFirst":
                    return ByteOrder.BigEndianLowWordFirst;

                // Gives the same result as "BigEndian".
                case "BigEndianHighWordFirst":
                    return ByteOrder.BigEndian;

                // Gives the same result as "LittleEndian".
                case "LittleEndianLowWordFirst":
                    return ByteOrder.LittleEndian;

                case "LittleEndianHighWordFirst":
                    return ByteOrder.LittleEndianHighWordFirst;


            }

            // Unknown input becomes LittleEndian.
            return ByteOrder.LittleEndian;
		}

		/// <summary>
		/// The inputs use a slash, as in "Left/Bottom", while the enum members use an underscore.
		/// Unknown input becomes Left_Bottom.
		/// </summary>
		public static ObjectPosition ParseObjectPosition(string str)
		{
            switch (str)
            {
                case "Left/Bottom":
                    return ObjectPosition.Left_Bottom;

                case "Right/Top":
                    return ObjectPosition.Right_Top;

            }

            return ObjectPosition.Left_Bottom;
		}

        /// <summary>
        /// Falls back to Outer.
        /// </summary>
        public static HMI.Layouts.CircularVertAlign ParseCircularVertAlign(string str)
        {
            switch (str)
            {
                case "Outer":
                    return HMI.Layouts.CircularVertAlign.Outer;

                case "Center":
                    return HMI.Layouts.CircularVertAlign.Center;

                case "Inner":
                    return HMI.Layouts.CircularVertAlign.Inner;

            }

            return HMI.Layouts.CircularVertAlign.Outer;

        }

        /// <summary>
        /// Falls back to Outer.
        /// </summary>
        public static RingPosition ParseRingPosition(string str)
		{
            switch (str)
            {
                case "Outer":
                    return RingPosition.Outer;

                case "Middle":
                    return RingPosition.Middle;

                case "Inner":
                    return RingPosition.Inner;

            }

            return RingPosition.Outer;

		}

		/// <summary>
		/// Unlike most methods here, the fallback is the middle case, not the first case.
		/// </summary>
		public static HMI.Layouts.VertAlign ParseVertAlign(string str)
		{
            switch (str)
            {
                case "Top":
                    return HMI.Layouts.VertAlign.Top;

                case "Middle":
                    return HMI.Layouts.VertAlign.Middle;

                case "Bottom":
                    return HMI.Layouts.VertAlign.Bottom;

            }

            return HMI.Layouts.VertAlign.Middle;

		}

		/// <summary>
		/// Falls back to TwosComplement.
		/// </summary>
		public static HMI.DataHandling.SignFormat ParseSignFormat(string str)
		{
            switch (str)
            {
                case "TwosComplement":
                    return SignFormat.TwosComplement;

                case "Unsigned":
                    return SignFormat.Unsigned;

                case "MSB":
                    return SignFormat.MSB;

            }

            return SignFormat.TwosComplement;

		}

		/// <summary>
		/// Falls back to Center, not to the first case, Left.
		/// </summary>
		public static HMI.Layouts.HorizAlign ParseHorizAlign(string str)
		{

            switch (str)
            {
                case "Left":
                    return HMI.Layouts.HorizAlign.Left;

                case "Center":
                    return HMI.Layouts.HorizAlign.Center;

                case "Right":
                    return HMI.Layouts.HorizAlign.Right;

            }

            return HMI.Layouts.HorizAlign.Center;

		}

		/// <summary>
		/// Falls back to Horizontal.
		/// </summary>
		public static Orientation ParseOrientation(string str)
		{
            switch (str)
            {
                case "Horizontal":
                    return Orientation.Horizontal;

                case "Vertical":
                    return Orientation.Vertical;

            }

            return Orientation.Horizontal;
		}

        /// <summary>
        /// Falls back to Circle.
        /// </summary>
        public static CircularGaugeShape ParseCircularGaugeShape(string str)
		{
            switch (str)
            {
                case "Circle":
                    return CircularGaugeShape.Circle;

                case "Pie":
                    return CircularGaugeShape.Pie;

            }

            return CircularGaugeShape.Circle;

		}

	}
}
