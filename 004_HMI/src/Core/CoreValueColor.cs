/*
 * Holds a colour setting that is either one packed 32-bit solid colour or a linear, radial or
 * angular gradient, and converts it to and from text. Text enters through the constructor or
 * SetStringValue, both via ParseColor, and leaves through ValueAsString, which writes the same
 * forms back so Duplicate can copy by round trip. Every numeric setter and arithmetic override
 * writes SolidColor, whose setter clears the gradient, so any such call turns a gradient into a
 * solid colour. While a gradient is held, SolidColor is 0, so the numeric getters return 0.
 */
using System.Drawing;

namespace HMI.Core {
    public class CoreValueColor : CoreValue {
        /// <summary>
        /// Backing field; ParseColor writes it directly so the gradient it has just stored is not
        /// cleared by the setter.
        /// </summary>
        protected int _solidColor;
        public HMI.Utils.GradientType GradientType;
        public float[] GradientStart;
        public float[] GradientEnd;
        /// <summary>
        /// The gradient arrays only mean something while GradientType is not None; ParseColor sets
        /// GradientEnd to null for radial and angular gradients.
        /// </summary>
        public int[] GradientColors;
        public float[] GradientPositions;
        /// <summary>
        /// Setting this always switches to a solid colour and fires one change notification, even
        /// when the number is unchanged.
        /// </summary>
        public int SolidColor {
            get { return _solidColor; }
            set {
                _solidColor = value;
                GradientType = HMI.Utils.GradientType.None;
                FireChanged();
            }
        }
        public CoreValueColor(string name, string initialValue, CoreObject parent = null) : base(name, "Color", parent) {
            // Text starting with G:, R: or A: is read as a gradient; when parsing returns false,
            // for other text or too few gradient parts, the colour falls back to opaque black.
            if (!ParseColor(initialValue)) {
                SolidColor = unchecked((int)0xff000000);
            }
        }
        public override CoreValue Duplicate() {
            // Copies through the text form, so the gradient arrays are parsed anew rather than
            // shared; the copy has no parent.
            return new CoreValueColor(Name, ValueAsString(), null);
        }

        public bool IsGradient {
            get { return GradientType != HMI.Utils.GradientType.None; }
        }
        public override string ValueAsString(bool localized = false) {
            // Solid colours print as eight hex digits, e.g. opaque black gives 0xFF000000.
            if (GradientType == HMI.Utils.GradientType.None)
                return "0x" + SolidColor.ToString("X8");
            string start;
            string end;
            if (GradientType == HMI.Utils.GradientType.Linear) {
                start = "G";
                // Linear example: start (0,0) and end (1,1) give G:0,0|1,1| before the colour
                // list.
                end = Invariant(GradientStart[0]) + "," + Invariant(GradientStart[1]) + "|" +
                          Invariant(GradientEnd[0]) + "," + Invariant(GradientEnd[1]) + "|";
            } else if (GradientType == HMI.Utils.GradientType.Radial) {
                start = "R";
                // Radial and angular gradients store only a start point, so their text has one
                // token fewer than a linear one.
                end = Invariant(GradientStart[0]) + "," + Invariant(GradientStart[1]) + "|";
            } else if (GradientType == HMI.Utils.GradientType.Angular) {
                start = "A";
                end = Invariant(GradientStart[0]) + "," + Invariant(GradientStart[1]) + "|";
            } else {
                // Reached for any GradientType other than the three handled kinds.
                return "<Invalid Color>";
            }
            string gradientText = start + ":" + end;
            int i;
            // Colours are comma-joined hex, then a bar, then the positions, e.g.
            // R:0.5,0.5|0xFFFF0000,0xFF0000FF|0,1.
            for (i = 0; i < GradientColors.Length; i++) {
                if (i > 0)
                    gradientText += ",";
                gradientText += "0x" + GradientColors[i].ToString("X8");
            }
            gradientText += "|";
            for (i = 0; i < GradientPositions.Length; i++) {
                if (i > 0)
                    gradientText += ",";
                // Positions are written as plain floats, the form the parser reads back.
                gradientText += Invariant(GradientPositions[i]);
            }
            return gradientText;
        }
        /// <summary>
        /// Invariant culture keeps a period as the decimal mark, since a comma would clash with the
        /// array separator.
        /// </summary>
        private static string Invariant(float f) { return f.ToString(System.Globalization.CultureInfo.InvariantCulture); }
        public override int ValueAsInt() { return SolidColor; }
        public override long ValueAsLong() { return SolidColor; }
        public override float ValueAsFloat() { return SolidColor; }
        public override double ValueAsDouble() { return SolidColor; }
        /// <summary>
        /// Both zero and opaque black count as false, matching what SetFalse and
        /// SetBoolValue(false) store.
        /// </summary>
        public override bool ValueAsBool() { return SolidColor != 0 && SolidColor != unchecked((int)0xff000000); }
        /// <summary>
        /// Malformed text, such as too few gradient tokens, leaves the value as it was.
        /// </summary>
        public override void SetStringValue(string newValue) {
            try {
                ParseColor(newValue);
            } catch (System.Exception) {
            }
        }
        public override void SetIntValue(int newValue) { SolidColor = newValue; }
        public override void SetLongValue(long newValue) { SolidColor = (int)newValue; }
        public override void SetFloatValue(float newValue) { SolidColor = (int)newValue; }
        public override void SetDoubleValue(double newValue) { SolidColor = (int)newValue; }
        public override void SetBoolValue(bool newValue) { SolidColor = newValue ? unchecked((int)0xffffffff) : unchecked((int)0xff000000); }
        public override void SetValue(IValue otherValue) { SolidColor = otherValue.ValueAsInt(); }
        /// <summary>
        /// Arithmetic acts on the packed integer, so Increment on 0xFF000000 gives 0xFF000001,
        /// changing only the lowest byte; on a gradient it starts from 0.
        /// </summary>
        public override void Increment() { SolidColor += 1; }
        public override void Decrement() { SolidColor -= 1; }
        public override void AddInt(int amount) { SolidColor += amount; }
        public override void AddLong(long amount) { SolidColor += (int)amount; }
        public override void AddFloat(float amount) { SolidColor += (int)amount; }
        public override void AddDouble(double amount) { SolidColor += (int)amount; }
        public override void Add(IValue operand) { SolidColor += operand.ValueAsInt(); }
        public override void Subtract(IValue operand) { SolidColor -= operand.ValueAsInt(); }
        public override void SetTrue() { SolidColor = unchecked((int)0xffffffff); }
        public override void SetFalse() { SolidColor = unchecked((int)0xff000000); }
        /// <summary>
        /// A false colour (0 or opaque black, what SetFalse stores) toggles to white; every other
        /// colour, white included, becomes opaque black.
        /// </summary>
        public override void Toggle() { SolidColor = !ValueAsBool() ? unchecked((int)0xffffffff) : unchecked((int)0xff000000); }
        public override string DebugString() { return $"{Type} {Name} = {ValueAsString()}\n"; }
        /// <summary>
        /// Returns true once a solid or gradient value is stored and false for text with no known
        /// prefix or too few gradient tokens; Convert.ToInt32 throws on invalid hex digits, which
        /// SetStringValue catches.
        /// </summary>
        protected bool ParseColor(string colorStr) {
            if (colorStr.StartsWith("0x")) {
                // Convert.ToInt32 with base 16 accepts the 0x prefix, and eight digits with the
                // top bit set come out negative, e.g. 0xFF000000 is -16777216.
                SolidColor = System.Convert.ToInt32(colorStr, 16);
                return true;
            } else if (colorStr.StartsWith("#")) {
                // The hash form is read the same way without its prefix; six digits such as
                // #00FF00 give 0x0000FF00, whose top byte is zero.
                SolidColor = System.Convert.ToInt32(colorStr.Substring(1), 16);
                return true;
            } else {
                HMI.Utils.GradientType gradientType;
                if (colorStr.StartsWith("G:"))
                    gradientType = HMI.Utils.GradientType.Linear;
                else if (colorStr.StartsWith("R:"))
                    gradientType = HMI.Utils.GradientType.Radial;
                else if (colorStr.StartsWith("A:"))
                    gradientType = HMI.Utils.GradientType.Angular;
                else
                    return false;

                // Strips the two-character type prefix; tokens follow as start|end (linear
                // only)|colours|positions. Too few tokens leave the value as it was.
                string gradientStr = colorStr.Substring(2);
                // Example: G:0,0|1,1|0xFFFF0000,0xFF0000FF|0,1 splits into four tokens, start,
                // end, colours and positions; tokens past those are ignored.
                string[] tokens = gradientStr.Split('|');
                if (tokens.Length < (gradientType == HMI.Utils.GradientType.Linear ? 4 : 3))
                    return false;
                int i = 0;
                float[] start = Utils.Util.ParseFloatArray(tokens[i++]);
                float[] end = null;
                if (gradientType == HMI.Utils.GradientType.Linear) {
                    end = Utils.Util.ParseFloatArray(tokens[i++]);
                }
                // Invalid hex throws here, before anything is changed.
                int[] colors = Utils.Util.ParseHexIntArray(tokens[i++]);
                GradientType = gradientType;
                GradientStart = start;
                GradientEnd = end;
                GradientColors = colors;
                GradientPositions = Utils.Util.ParseFloatArray(tokens[i++]);
                // Writes the field rather than SolidColor, so the type just set stays a gradient
                // and only the single FireChanged below is raised.
                _solidColor = 0;
                FireChanged();
                return true;
            }
        }
    }
}
