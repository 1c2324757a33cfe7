/*
 * Maps a CoreStruct's Type string to a concrete layout or layout-parameter object; only
 * StandardLayout and StandardLayoutParams are recognised, and any other type yields null.
 */
using System;
using HMI.Core;
using HMI.Utils;

namespace HMI.Layouts
{
	public class LayoutFactory
	{
		public static ViewLayout CreateLayout(CoreStruct layoutObj)
		{
			switch (layoutObj.Type)
			{
				case "StandardLayout":
					return new StandardLayout(layoutObj, null);
			}
			return null;
		}

		public static LayoutParams CreateLayoutParameters(CoreStruct layoutParamsObj)
		{
			switch (layoutParamsObj.Type)
			{
				case "StandardLayoutParams":
					Trace.Debug("  *********");
					return new StandardLayoutParams(layoutParamsObj);
			}
			return null;
		}
	}
}
