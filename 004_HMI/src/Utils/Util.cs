/*
 * Static helpers that turn strings into typed values and arrays, format numbers and text, build
 * fonts, and find image files for themed parts, plus a small lock-guarded value holder. The four
 * numeric array parsers split on commas and replace each unreadable entry with 0, while the bool
 * and hex parsers let parse exceptions escape. Image lookup reads the shared
 * DrawEngine.currentPartImagePath, and its theme and part-type arguments match what GetThemeInfo
 * reads by walking up a CoreStruct's parents. FormatText sends numeric values through
 * FormatNumber.
 */
using System;
using HMI.DataHandling;
using System.Xml;
using FenriRa;
using System.Drawing;
using System.IO;
using System.Globalization;
using HMI.Core;


namespace HMI.Utils
{
	public class Util
	{
		/// <summary>
		/// The result always has one slot per comma-separated piece, so "" gives a single 0 and
		/// "1.5,x" gives [1.5, 0]; parsing uses the invariant culture, so '.' is the decimal
		/// separator.
		/// </summary>
		public static double[] ParseDoubleArray(string arrayStr)
		{
			string[] tmpArray = arrayStr.Split(',');
			double[] valueArray = new double[tmpArray.Length];
			for (int i = 0; i < tmpArray.Length; i++)
			{
				try
				{
                    valueArray[i] = double.Parse(tmpArray[i], System.Globalization.NumberFormatInfo.InvariantInfo);
				}
				catch (Exception)
				{
					valueArray[i] = 0;
				}
			}
			return valueArray;
		}

		public static float[] ParseFloatArray(string arrayStr)
		{
			string[] tmpArray = arrayStr.Split(',');
			float[] valueArray = new float[tmpArray.Length];
			for (int i = 0; i < tmpArray.Length; i++)
			{
				try
				{
                    valueArray[i] = float.Parse(tmpArray[i], System.Globalization.NumberFormatInfo.InvariantInfo);
				}
				catch (Exception)
				{
					valueArray[i] = 0;
				}
			}
			return valueArray;
		}

		/// <summary>
		/// Unlike the double and float versions, Int32.Parse here uses the current culture; a bad
		/// piece still becomes 0.
		/// </summary>
		public static int[] ParseIntArray(string arrayStr)
		{
			string[] tmpArray = arrayStr.Split(',');
			int[] valueArray = new int[tmpArray.Length];
			for (int i = 0; i < tmpArray.Length; i++)
			{
				try
				{
					valueArray[i] = Int32.Parse(tmpArray[i]);
				}
				catch (Exception)
				{
					valueArray[i] = 0;
				}
			}
			return valueArray;
		}

		public static long[] ParseLongArray(string arrayStr)
		{
			string[] tmpArray = arrayStr.Split(',');
			long[] valueArray = new long[tmpArray.Length];
			for (int i = 0; i < tmpArray.Length; i++)
			{
				try
				{
					valueArray[i] = Int64.Parse(tmpArray[i]);
				}
				catch (Exception)
				{
					valueArray[i] = 0;
				}
			}
			return valueArray;
		}

		/// <summary>
		/// Parsing is tried in three steps: "true" or "false" in any letter case, then any whole
		/// number, where every value except 0 is true, then a double in the current culture. Text
		/// that fits none of these throws from Double.Parse.
		/// </summary>
		public static bool ParseBool(string boolStr)
		{
			Boolean boolVal;
			if (Boolean.TryParse(boolStr, out boolVal))
				return boolVal;

			Int64 intVal;
			if (Int64.TryParse(boolStr, out intVal))
				return intVal != 0;

			return Double.Parse(boolStr) != 0;
		}

		/// <summary>
		/// There is no catch here, so a single unreadable piece makes the whole call throw.
		/// </summary>
		public static bool[] ParseBoolArray(string arrayStr)
		{
			string[] tmpArray = arrayStr.Split(',');
			bool[] valueArray = new bool[tmpArray.Length];
			for (int i = 0; i < tmpArray.Length; i++)
			{
				valueArray[i] = Util.ParseBool(tmpArray[i]);
			}
			return valueArray;
		}

		/// <summary>
		/// Each piece is read as base 16, so "ff,10" gives [255, 16] and "FFFFFFFF" gives -1; a bad
		/// piece throws.
		/// </summary>
		public static int[] ParseHexIntArray(string arrayStr)
		{
			string[] tmpArray = arrayStr.Split(',');
			int[] valueArray = new int[tmpArray.Length];
			for (int i = 0; i < tmpArray.Length; i++)
			{
				valueArray[i] = Convert.ToInt32(tmpArray[i], 16);
			}
			return valueArray;
		}

		public static int ParseHexInt(string str)
		{
			return Convert.ToInt32(str, 16);
		}

		/// <summary>
		/// The "name" attribute takes precedence over the element name; a null node gives null.
		/// </summary>
		public static string NameForNode(XmlNode node)
		{
			if (node == null)
				return null;

			if (node.Attributes != null)
			{
				XmlNode nameNode = node.Attributes.GetNamedItem("name");
				if (nameNode != null)
				{
					return nameNode.Value;
				}
			}
			return node.Name;
		}

		public static string Spaces(int numSpaces)
		{
			return new string(' ', numSpaces);
		}

		/// <summary>
		/// Indents the first line and every line after a '\n', so "a\nb" with 2 gives "  a\n  b".
		/// </summary>
		public static string IndentLines(string str, int numSpaces)
		{
			string spaces = Util.Spaces(numSpaces);
			string spaceReplacement = "\n" + spaces;
			str = str.Replace("\n", spaceReplacement);
			str = spaces + str;
			return str;
		}

		/// <summary>
		/// Only the fixed-size numeric types have a length. STRING and unknown types return 0.
		/// </summary>
		public static int ByteLengthForDataType(DataType type)
		{
			switch (type)
			{
				case DataType.INT:
				case DataType.UINT:
					return 2;
				case DataType.DINT:
				case DataType.UDINT:
				case DataType.REAL:
					return 4;
				case DataType.STRING:
				default:
					return 0;
			}
		}

		/// <summary>
		/// Returns 0 for STRING and any unlisted type, as the byte length does.
		/// </summary>
		public static int BitLengthForDataType(DataType type)
		{
			return Util.ByteLengthForDataType(type) * 8;
		}

		public static bool InvariantTryParseFloat(string s, out float f)
		{
			// NumberStyles.Any also accepts whitespace, signs, thousands separators and currency
			// symbols; on failure f is 0.
			if (float.TryParse(s, NumberStyles.Any, NumberFormatInfo.InvariantInfo, out f))
				return true;

			return false;
		}

		public static string GetServerUrl(string ip, int port, string filename)
		{
			return string.Format("http://{0}:{1}/tablet/{2}", ip, port, filename);
		}

		/// <summary>
		/// With groupDigits the "N" format adds group separators in the current culture; otherwise
		/// a custom pattern is built, e.g. 2 digits gives "{0:0.00}", so 3.14159 becomes "3.14".
		/// </summary>
		public static String FormatNumber(double value, int decimalDigits = 0, bool groupDigits = false)
		{
			if (groupDigits == true)
			{
				return value.ToString("N" + decimalDigits);
			}

			string format = "{0:0." + "".PadLeft(decimalDigits, '0') + "}";
			return String.Format(format, value);
		}

		/// <summary>
		/// Both branches use "N" with the invariant culture; the cloned format info only blanks the
		/// group separator, so 1234.5 with 1 digit gives "1234.5" instead of "1,234.5".
		/// </summary>
		public static String FormatNumberInvariant(double value, int decimalDigits = 0, bool groupDigits = false)
		{
			if (groupDigits == true)
			{
				return value.ToString("N" + decimalDigits, System.Globalization.NumberFormatInfo.InvariantInfo);
			}

			var customFormatInfo = (System.Globalization.NumberFormatInfo)System.Globalization.NumberFormatInfo.InvariantInfo.Clone();
			customFormatInfo.NumberGroupSeparator = "";
			return value.ToString("N" + decimalDigits, customFormatInfo);
		}

		public static float DegreesToRadians(float degrees)
		{
			return (float)Math.PI * degrees / 180;
		}

		/// <summary>
		/// Space-less family names are mapped to their spaced forms before the font is made. A
		/// failed Font construction is traced and gives null rather than an exception.
		/// </summary>
		public static Font CreateFont(String typefaceName, float fontSize, FontStyle fontStyle)
		{
			try
			{
				if (typefaceName == "Bauhaus")
					typefaceName = "Bauhaus 93";
				else if (typefaceName == "CourierNew")
					typefaceName = "Courier New";
				else if (typefaceName == "Iris UPC")
					typefaceName = "IrisUPC";
				else if (typefaceName == "Lily UPC")
					typefaceName = "LilyUPC";
				else if (typefaceName == "MonotypeCorsiva")
					typefaceName = "Monotype Corsiva";
				else if (typefaceName == "TimesNewRoman")
					typefaceName = "Times New Roman";

				if (typefaceName == "Monotype Corsiva")
				{
					// Monotype Corsiva is always made italic: Regular becomes Italic and Bold
					// becomes Bold and Italic; other styles are kept as they are.
					if (fontStyle == FontStyle.Regular)
						fontStyle = FontStyle.Italic;
					else if (fontStyle == FontStyle.Bold)
						fontStyle = FontStyle.Bold | FontStyle.Italic;
				}

				Font font = new Font(typefaceName, fontSize, fontStyle, GraphicsUnit.Point);
				return font;
			}
			catch (Exception e)
			{
				Trace.Debug(e.Message);
			}
			return null;
		}

		/// <summary>
		/// currentPartImagePath is read as "base" or "base,partPath". Candidates are tried in this
		/// order, and the first existing file wins: partPath/rel, then
		/// root/theme/partType/images/rel, then root/theme/images/rel, then root/images/rel, then
		/// base followed directly by rel. Here root is base cut off where themeName first appears.
		/// Null is returned if none exists.
		/// </summary>
		public static string FindImagePathForTheme(string imageRelativePath, string themeName, string partType)
		{
			if (imageRelativePath == null)
				return null;

			string currentPartImagePath = DrawEngine.currentPartImagePath;
			string imagePathForPart = null;

			int commaIndex = currentPartImagePath.IndexOf(",");
			if (commaIndex >= 0)
			{
				if (currentPartImagePath.Length > commaIndex + 1)
				{
					imagePathForPart = currentPartImagePath.Substring(commaIndex + 1);
				}
			}

			string imagePath = null;
			if (commaIndex >= 0)
			{
				imagePath = imagePathForPart + "/" + imageRelativePath;
				if (File.Exists(imagePath))
				{
					return imagePath;
				}
			}

			string baseImagePath = currentPartImagePath;

			if (commaIndex >= 0)
			{
				baseImagePath = currentPartImagePath.Substring(0, commaIndex);
			}

			string rootPath = null;
			if (themeName != null)
			{
				int themeIndex = baseImagePath.IndexOf(themeName);
				rootPath = baseImagePath.Substring(0, themeIndex);
				if (partType != null)
				{
					imagePath = rootPath + "/" + themeName + "/" + partType + "/images/" + imageRelativePath;
					if (File.Exists(imagePath))
					{
						return imagePath;
					}
				}
				imagePath = rootPath + "/" + themeName + "/images/" + imageRelativePath;
				if (File.Exists(imagePath))
				{
					return imagePath;
				}
			}
			if (rootPath != null)
			{
				imagePath = rootPath + "/images/" + imageRelativePath;
				if (File.Exists(imagePath))
				{
					return imagePath;
				}
			}

			// No separator is inserted, so this last candidate is only right when baseImagePath
			// already ends with one.
			imagePath = baseImagePath + imageRelativePath;
			if (File.Exists(imagePath))
			{
				return imagePath;
			}
			return null;
		}

		// helper function to retrieve the Theme and Base properties for an Asset or Drawing
		public static void GetThemeInfo(CoreStruct coreStruct, out string themeName, out string partType)
		{
			themeName = null;
			partType = null;
			CoreObject parentStruct = coreStruct.Parent;
			while (CoreObjectFactory.IsPartType(parentStruct.Type) == false)
			{
				parentStruct = parentStruct.Parent;
				if (parentStruct == null)
				{
					themeName = null;
					partType = null;
					return;
				}
			}

			// Theme and Base are read only when the part is a CoreStruct, and each one stays null
			// when that member is absent.
			if (parentStruct is CoreStruct)
			{
				CoreStruct cParentStruct = parentStruct as CoreStruct;
				CoreValue cThemeName = cParentStruct.GetMemberValue("Theme");
				if (cThemeName != null)
				{
					themeName = cThemeName.ValueAsString(false);
				}
				CoreValue cPartType = cParentStruct.GetMemberValue("Base");
				if (cPartType != null)
				{
					partType = cPartType.ValueAsString(false);
				}
			}
		}

		/// <summary>
		/// A null value gives null; Number reads the value as a double and formats it in the
		/// current culture, and AllCaps upper-cases it with current-culture rules.
		/// </summary>
		public static string FormatText(CoreValue value, TextFormat format, int decimalDigits = 0, bool groupDigits = false)
		{
			if (value == null)
				return null;

			double numberValue;
			switch (format)
			{
				case TextFormat.Number:
					numberValue = value.ValueAsDouble();
					return Util.FormatNumber(numberValue, decimalDigits, groupDigits);
				case TextFormat.AllCaps:
					return value.ValueAsString(false).ToUpper();
				case TextFormat.None:
				default:
					return value.ValueAsString(false);
			}
		}

		/// <summary>
		/// The start angle centres the unswept gap on 90 degrees plus the rotation. Example:
		/// rotation 0 and sweep 270 give a correction of 45 + 90 = 135, so the arc runs from 135 to
		/// 405 (45) and the gap lies from 45 to 135. A sweep of 360 normalises to 0 and gives 270.
		/// </summary>
		public static double CalculateStartAngleFromSweepAndRotation(double rotationAngle, double sweepAngle)
		{
			double normSweep = (sweepAngle + 360) % 360;
			double normRotate = (rotationAngle + 360) % 360;

			double correction = ((360 - normSweep) / 2) + 90;
			double startAngle = (correction + normRotate) % 360;

			return startAngle;
		}
	}


	// Class that stores any object, including values, inside a lock to ensure cross-thread safety
	public class Locktainer<T>
	{
		private T _value;
		public T Value
		{
			get
			{
				// Each get and each set takes the lock separately, so a read followed by a write
				// is two separate locked steps and is not one atomic update.
				T retVal;
				lock (this)
				{
					retVal = _value;
				}
				return retVal;
			}
			set
			{
				lock (this)
				{
					_value = value;
				}
			}
		}

		/// <summary>
		/// _value starts as default(T) until it is set.
		/// </summary>
		public Locktainer()
		{
		}

		public Locktainer(T init)
		{
			_value = init;
		}
	}
}
