using System;
using System.Collections;

namespace CYTANOR
{
	/// <summary>The parts of an L5K file the parser walks through, in their order.</summary>
	public enum FILE_SECTION { GENERALINFO, DATATYPES, MODULES, AOI_DATATYPE, TAGS, PROGRAM, PROGRAMTAGS }

	/// <summary>Which entries an import may write: all, only new ones, or only existing ones.</summary>
	public enum IMPORT_DATA_RANGE { ALL, NEW, EXISTING }

	/// <summary>Result of DriverStorage.AddDataType: ERR_SUB_DT when a member type is not known yet.</summary>
	public enum DATATYPE_ERR { OK, ERR_SUB_DT }

	/// <summary>Result of DriverStorage.AddModuleDefine: FAIL for an unknown module or connection, IGNORE for a module that gives no tags.</summary>
	public enum MODULE_ERR { OK, FAIL, IGNORE }

	/// <summary>A member of a data type: its name, type index, array size (0 for none) and description.</summary>
	public class SubEntry
	{
		public string Name;
		public uint DataType;
		public uint ArrayDim;
		public string Comment;
	}

	/// <summary>A data type: name, description and members (SubEntry); atomic types have none.</summary>
	public class DataTypeEntry
	{
		public string Name;
		public string Comment;
		public ArrayList SubItems = new ArrayList();
	}

	/// <summary>A tag of a scope (0 is the controller); DataType indexes the storage's data types.</summary>
	public class TagEntry
	{
		public string Name;
		public ushort ScopeIndex;
		public bool IsAlias;
		public ushort DataType;
		/// <summary>The name with the array dimensions of the type, e.g. "Vals[10]" or "Grid[2,3]".</summary>
		public string NameWithArray;
		/// <summary>"!Top" and the tag's description, then member and comment pairs; null without comments.</summary>
		public ArrayList Comment;

		/// <summary>
		/// Splits "DINT[10]" into the type "DINT" and the dimensions, kept for NameWithArray. A
		/// dimension that is not a positive number, or a broken bracket, gives false.
		/// </summary>
		public bool ParseDataTypeArray(string strDataType, out string subType)
		{
			subType = strDataType;
			NameWithArray = Name;
			int open = strDataType.IndexOf('[');
			if (open == -1)
				return strDataType.IndexOf(']') == -1 && strDataType.Length > 0;
			subType = strDataType.Substring(0, open);
			if (!strDataType.EndsWith("]") || subType.Length == 0)
				return false;
			string dims = strDataType.Substring(open + 1, strDataType.Length - open - 2);
			foreach (string dim in dims.Split(','))
			{
				uint size;
				if (!uint.TryParse(dim.Trim(), out size) || size == 0)
					return false;
			}
			NameWithArray = Name + "[" + dims + "]";
			return true;
		}
	}

	/// <summary>A scope of the storage holding program names; the tag scope index counts the names.</summary>
	public class Scope
	{
		public enum ScopeType { Program }

		public ScopeType Type = ScopeType.Program;
		public ArrayList Names = new ArrayList();
	}

	/// <summary>The type prefixes a rack gives the configuration and I/O tags of its modules.</summary>
	public class RackInfo
	{
		public string ConfigPrefix;
		public string IOPrefix;
	}
}
