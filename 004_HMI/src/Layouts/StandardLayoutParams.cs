/*
 * Holds how a view is placed and sized inside its parent: horizontal and vertical alignment, a
 * fractional position and size, and pixel-style offsets added to them. SetDefaults gives a centred
 * item with every percent and offset at zero, and UpdateMember then changes only the fields named
 * by each incoming X, Y, Width or Height member. Each of those strings is parsed by the same
 * scheme: an optional alignment letter (X and Y only), then either a plain offset or
 * "percent%offset". Percent values are stored divided by 100, so 50% becomes 0.5.
 */
using System;
using System.Linq;
using HMI.Core;
using HMI.Utils;

namespace HMI.Layouts
{
	public class StandardLayoutParams : LayoutParams
	{
		public HorizAlign horizAlign;
		public VertAlign vertAlign;
		public float xOffset;
		public float yOffset;
		public float xPercent;
		public float yPercent;
		protected float _widthPercent;
		/// <summary>
		/// Going through this property rather than the field logs every change to the width
		/// fraction.
		/// </summary>
		public float widthPercent
		{
			get
			{
				return _widthPercent;
			}
			set
			{
				Trace.Debug("Setting layoutParams.widthPercent to " + value);
				_widthPercent = value;
			}
		}
		public float heightPercent;
		public float widthOffset;
		public float heightOffset;
			
		public StandardLayoutParams(CoreStruct coreStruct)
			: base(coreStruct)
		{
			
		}

		protected override void Initialize()
		{
			Trace.Debug("New instance of StandardLayoutParams");
			// The base initialisation runs first, and the defaults are then written over whatever
			// state the instance has.
			base.Initialize();
			SetDefaults();
		}

		protected void SetDefaults()
		{
			horizAlign = HorizAlign.Center;
			vertAlign = VertAlign.Middle;
			xOffset = 0.0f;
			yOffset = 0.0f;
			xPercent = 0.0f;
			yPercent = 0.0f;
			widthPercent = 0.0f;
			heightPercent = 0.0f;
			widthOffset = 0.0f;
			heightOffset = 0.0f;
		}

		/// <summary>
		/// Only the four geometry names are handled and any other member is ignored; for these
		/// names the member must be a CoreValue, or the cast throws.
		/// </summary>
		public override void UpdateMember(CoreObject member)
		{
			switch (member.Name)
			{
				case "X":
					UpdateX(((CoreValue)member).ValueAsString(false));
					break;
				case "Y":
					UpdateY(((CoreValue)member).ValueAsString(false));
					break;
				case "Width":
					UpdateWidth(((CoreValue)member).ValueAsString(false));
					break;
				case "Height":
					UpdateHeight(((CoreValue)member).ValueAsString(false));
					break;
			}
		}

		/// <summary>
		/// Example "C50%-10": the leading C sets Center and is stripped, splitting "50%-10" gives
		/// ["50","-10"], so xPercent is 0.5 and xOffset is -10. A first character other than L, C
		/// or R means Left and the whole string is kept, so "25%" is left-aligned at 0.25.
		/// </summary>
		protected void UpdateX(string xStr)
		{
			if (string.IsNullOrEmpty(xStr))
				return;

			switch (xStr[0])
			{
				case 'L':
					horizAlign = HorizAlign.Left;
					xStr = xStr.Substring(1);
					break;
				case 'C':
					horizAlign = HorizAlign.Center;
					xStr = xStr.Substring(1);
					break;
				case 'R':
					horizAlign = HorizAlign.Right;
					xStr = xStr.Substring(1);
					break;
				default:
					horizAlign = HorizAlign.Left;
					break;
			}

			// With no '%' only the offset changes and xPercent keeps its earlier value; an
			// unreadable number, including the empty rest of a bare "R", leaves xOffset at 0,
			// because a failed float.TryParse outputs 0.
			if (xStr.Contains("%"))
			{
				string[] xArray = xStr.Split('%');
				if (xArray.Length > 1)
				{
					Util.InvariantTryParseFloat(xArray[0], out xPercent);
					xPercent /= 100;
				}
				// "50%" splits into ["50",""], so the offset is parsed from an empty string and
				// reset to 0; a string with two '%' signs gives three parts, and the offset is
				// then left unchanged.
				if (xArray.Length == 2)
				{
					Util.InvariantTryParseFloat(xArray[1], out xOffset);
				}
			}
			else
			{
				Util.InvariantTryParseFloat(xStr, out xOffset);
			}
		}

		/// <summary>
		/// Mirrors UpdateX on the vertical axis: T, M or B set the alignment and are stripped, and
		/// any other first character means Top with nothing stripped.
		/// </summary>
		protected void UpdateY(string yStr)
		{
			if (string.IsNullOrEmpty(yStr))
				return;

			switch (yStr[0])
			{
				case 'T':
					vertAlign = VertAlign.Top;
					yStr = yStr.Substring(1);
					break;
				case 'M':
					vertAlign = VertAlign.Middle;
					yStr = yStr.Substring(1);
					break;
				case 'B':
					vertAlign = VertAlign.Bottom;
					yStr = yStr.Substring(1);
					break;
				default:
					vertAlign = VertAlign.Top;
					break;
			}

			if (yStr.Contains("%"))
			{
				string[] yArray = yStr.Split('%');
				if (yArray.Length >= 1)
				{
					Util.InvariantTryParseFloat(yArray[0], out yPercent);
					yPercent /= 100;
				}
				if (yArray.Length == 2)
				{
					Util.InvariantTryParseFloat(yArray[1], out yOffset);
				}
			}
			else
			{
				Util.InvariantTryParseFloat(yStr, out yOffset);
			}
		}

		/// <summary>
		/// Unlike X and Y there is no alignment letter, and only null is skipped: an empty string
		/// reaches the plain branch and sets widthOffset to 0.
		/// </summary>
		protected void UpdateWidth(string widthStr)
		{
			if (widthStr == null)
				return;

			if (widthStr.Contains("%"))
			{
				string[] widthArray = widthStr.Split('%');
				if (widthArray.Length >= 1)
				{
					// A property cannot be passed as an out argument, so the value is parsed into
					// a local and then assigned through widthPercent.
					float wp;
					Util.InvariantTryParseFloat(widthArray[0], out wp);
					widthPercent = wp / 100;
				}
				if (widthArray.Length == 2)
				{
					Util.InvariantTryParseFloat(widthArray[1], out widthOffset);
				}
			}
			else
			{
				Util.InvariantTryParseFloat(widthStr, out widthOffset);
			}
		}

		/// <summary>
		/// Same rules as UpdateWidth: "100%-20" gives heightPercent 1.0 and heightOffset -20.
		/// </summary>
		protected void UpdateHeight(string heightStr)
		{
			if (heightStr == null)
				return;

			if (heightStr.Contains("%"))
			{
				string[] heightArray = heightStr.Split('%');
				if (heightArray.Length >= 1)
				{
					Util.InvariantTryParseFloat(heightArray[0], out heightPercent);
					heightPercent /= 100;
				}
				if (heightArray.Length == 2)
				{
					Util.InvariantTryParseFloat(heightArray[1], out heightOffset);
				}
			}
			else
			{
				Util.InvariantTryParseFloat(heightStr, out heightOffset);
			}
		}
	}
}
