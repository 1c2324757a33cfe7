using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Text.RegularExpressions;

namespace CYTANOR
{
	/// <summary>
	/// Holds what ParserEngine imports: data types (one index space for types and tags), tags
	/// keyed by scope and name, program scopes and racks. Module layouts come from the catalog
	/// ModuleCatalog.txt, embedded beside this file.
	/// </summary>
	public class DriverStorage
	{
		public ushort PLCVersion;
		public string Name;
		public ArrayList ScopeList = new ArrayList();
		/// <summary>Rack module name to its catalog number.</summary>
		public Hashtable RackList = new Hashtable();

		private readonly List<DataTypeEntry> dataTypes = new List<DataTypeEntry>();
		private readonly Dictionary<string, int> dataTypeIndex = new Dictionary<string, int>();
		private readonly List<TagEntry> tags = new List<TagEntry>();
		private readonly Dictionary<string, int> tagIndex = new Dictionary<string, int>();
		private readonly List<CatalogModule> catalog = new List<CatalogModule>();

		public int TagCount { get { return tags.Count; } }
		public int ScopeCount { get { return ScopeList.Count; } }

		public DriverStorage()
		{
			using (Stream stream = typeof(DriverStorage).Assembly.GetManifestResourceStream("CYTANOR.ModuleCatalog.txt"))
			using (StreamReader reader = new StreamReader(stream))
				ReadCatalog(reader);
		}

		#region names
		private static readonly Regex editName = new Regex("^[A-Za-z_][A-Za-z0-9_]{0,39}$");

		/// <summary>A name as a user may type it: letters, digits and single underscores, not starting with a digit nor ending with an underscore, at most 40 characters.</summary>
		public static bool IsValidEditName(string name)
		{
			return name != null && editName.IsMatch(name) && name.IndexOf("__") == -1 && !name.EndsWith("_");
		}

		/// <summary>
		/// With bModuleName, the I/O tag names of modules are valid too: an edit name followed by
		/// ':' parts that are edit names or numbers, such as "Local:1:I".
		/// </summary>
		public static bool IsValidName(string name, bool bModuleName)
		{
			if (name == null)
				return false;
			if (!bModuleName || name.IndexOf(':') == -1)
				return IsValidEditName(name);
			string[] parts = name.Split(':');
			if (!IsValidEditName(parts[0]))
				return false;
			for (int i = 1; i < parts.Length; i++)
			{
				uint number;
				if (!IsValidEditName(parts[i]) && !uint.TryParse(parts[i], out number))
					return false;
			}
			return true;
		}
		#endregion

		#region data types
		public void GetDataTypeNames(out ArrayList names)
		{
			names = new ArrayList();
			foreach (DataTypeEntry entry in dataTypes)
				names.Add(entry.Name);
		}

		public bool ConfirmDataType(string name, out uint index)
		{
			int found;
			bool known = dataTypeIndex.TryGetValue(name, out found);
			index = known ? (uint)found : 0;
			return known;
		}

		public DataTypeEntry GetDataType(int index)
		{
			return index >= 0 && index < dataTypes.Count ? dataTypes[index] : null;
		}

		public DataTypeEntry GetDataType(string name)
		{
			int index;
			return name != null && dataTypeIndex.TryGetValue(name, out index) ? dataTypes[index] : null;
		}

		/// <summary>
		/// Adds the type of the list name[!description], then member[!description] and type
		/// pairs (a type may carry one dimension, "DINT[10]"). A member type not known yet gives
		/// ERR_SUB_DT and adds nothing; a type of the same name is replaced where it stands.
		/// </summary>
		public DATATYPE_ERR AddDataType(ArrayList list)
		{
			DataTypeEntry entry = new DataTypeEntry();
			SplitComment((string)list[0], out entry.Name, out entry.Comment);
			for (int i = 1; i + 1 < list.Count; i += 2)
			{
				SubEntry member = new SubEntry();
				SplitComment((string)list[i], out member.Name, out member.Comment);
				string type = (string)list[i + 1];
				int open = type.IndexOf('[');
				if (open != -1)
				{
					member.ArrayDim = uint.Parse(type.Substring(open + 1, type.Length - open - 2));
					type = type.Substring(0, open);
				}
				uint typeIndex;
				if (!ConfirmDataType(type, out typeIndex))
					return DATATYPE_ERR.ERR_SUB_DT;
				member.DataType = typeIndex;
				entry.SubItems.Add(member);
			}
			int existing;
			if (dataTypeIndex.TryGetValue(entry.Name, out existing))
			{
				dataTypes[existing] = entry;
			}
			else
			{
				dataTypeIndex[entry.Name] = dataTypes.Count;
				dataTypes.Add(entry);
			}
			return DATATYPE_ERR.OK;
		}

		private static void SplitComment(string text, out string name, out string comment)
		{
			int mark = text.IndexOf('!');
			name = mark == -1 ? text : text.Substring(0, mark);
			comment = mark == -1 ? null : text.Substring(mark + 1);
		}

		/// <summary>
		/// Adds dtName, and every type known before the import (oldDTNames) that holds it, at any
		/// depth, to the list of replaced types.
		/// </summary>
		public void CollectRelatedDT(ArrayList dataTypeReplacedList, string dtName, ArrayList oldDTNames)
		{
			if (dataTypeReplacedList.Contains(dtName))
				return;
			dataTypeReplacedList.Add(dtName);
			int index;
			if (!dataTypeIndex.TryGetValue(dtName, out index))
				return;
			foreach (DataTypeEntry entry in dataTypes)
			{
				if (oldDTNames != null && !oldDTNames.Contains(entry.Name))
					continue;
				foreach (SubEntry member in entry.SubItems)
				{
					if (member.DataType == index)
					{
						CollectRelatedDT(dataTypeReplacedList, entry.Name, oldDTNames);
						break;
					}
				}
			}
		}
		#endregion

		#region tags
		/// <summary>The keys ("000A!Motor") of all tags, or null when there are none.</summary>
		public void GetTagNames(out ArrayList names)
		{
			names = null;
			if (tags.Count == 0)
				return;
			names = new ArrayList();
			foreach (TagEntry tag in tags)
				names.Add(Key(tag.ScopeIndex, tag.Name));
		}

		private static string Key(ushort scopeIndex, string name)
		{
			return scopeIndex.ToString("X4") + "!" + name;
		}

		public int GetTagIndex(string key)
		{
			int index;
			return tagIndex.TryGetValue(key, out index) ? index : -1;
		}

		public TagEntry GetTag(string key)
		{
			int index = GetTagIndex(key);
			return index == -1 ? null : tags[index];
		}

		public void AddTag(TagEntry tag)
		{
			tagIndex[Key(tag.ScopeIndex, tag.Name)] = tags.Count;
			tags.Add(tag);
		}

		public void DeleteTag(ushort index)
		{
			tags.RemoveAt(index);
			tagIndex.Clear();
			for (int i = 0; i < tags.Count; i++)
				tagIndex[Key(tags[i].ScopeIndex, tags[i].Name)] = i;
		}

		/// <summary>
		/// The type an alias of baseTag takes: the tag's (with its dimensions), a member's after
		/// ".Member", the element's after "[i]", BOOL for a bit ".n" of an integer. The tag is
		/// looked up in the scope, then in the controller scope 0.
		/// </summary>
		public bool GetDataTypeForAlias(string baseTag, ushort scopeIndex, out string dataType)
		{
			dataType = null;
			Match path = Regex.Match(baseTag, @"^([^.\[]+)((?:\.[^.\[]+|\[[^\]]+\])*)$");
			if (!path.Success)
				return false;
			TagEntry tag = GetTag(Key(scopeIndex, path.Groups[1].Value)) ?? GetTag(Key(0, path.Groups[1].Value));
			if (tag == null)
				return false;
			DataTypeEntry type = GetDataType(tag.DataType);
			int open = tag.NameWithArray.IndexOf('[');
			string dims = open == -1 ? null : tag.NameWithArray.Substring(open + 1, tag.NameWithArray.Length - open - 2);
			foreach (Match step in Regex.Matches(path.Groups[2].Value, @"\.[^.\[]+|\[[^\]]+\]"))
			{
				string part = step.Value;
				if (part[0] == '[')
				{
					if (dims == null || part.Split(',').Length != dims.Split(',').Length)
						return false;
					dims = null;
					continue;
				}
				if (dims != null)
					return false;
				string member = part.Substring(1);
				uint bit;
				if (uint.TryParse(member, out bit))
				{
					if (!BitsOf.ContainsKey(type.Name) || bit >= BitsOf[type.Name])
						return false;
					type = GetDataType("BOOL");
					continue;
				}
				SubEntry found = null;
				foreach (SubEntry sub in type.SubItems)
					if (string.Compare(sub.Name, member, true) == 0)
						found = sub;
				if (found == null)
					return false;
				type = GetDataType((int)found.DataType);
				dims = found.ArrayDim == 0 ? null : found.ArrayDim.ToString();
			}
			dataType = dims == null ? type.Name : type.Name + "[" + dims + "]";
			return true;
		}

		private static readonly Dictionary<string, uint> BitsOf = new Dictionary<string, uint> { { "SINT", 8 }, { "INT", 16 }, { "DINT", 32 }, { "LINT", 64 } };

		/// <summary>
		/// Adds each tag known before the import (oldTagNames) whose type is among the replaced
		/// types, as name and scope index, to the list of replaced tags.
		/// </summary>
		public void CollectRelatedTag(ArrayList tagReplacedList, ArrayList dataTypeReplacedList, ArrayList oldTagNames)
		{
			foreach (TagEntry tag in tags)
			{
				if (!oldTagNames.Contains(Key(tag.ScopeIndex, tag.Name)) || tagReplacedList.Contains(tag.Name))
					continue;
				DataTypeEntry type = GetDataType(tag.DataType);
				if (type != null && dataTypeReplacedList.Contains(type.Name))
				{
					tagReplacedList.Add(tag.Name);
					tagReplacedList.Add(tag.ScopeIndex.ToString());
				}
			}
		}
		#endregion

		#region modules
		/// <summary>One module of the catalog, for all revisions (Revision null) or one.</summary>
		private class CatalogModule
		{
			public string CatalogNumber;
			public string Revision;
			public HashSet<string> Flags = new HashSet<string>();
			public RackInfo Rack;
			/// <summary>Connection ("*" for any) to its tag templates "NameFormat Type [ALIAS]".</summary>
			public Dictionary<string, ArrayList> Connections = new Dictionary<string, ArrayList>();
			/// <summary>The types the module defines: name, then member!comment and type pairs as AddDataType takes them.</summary>
			public List<ArrayList> Types = new List<ArrayList>();
			/// <summary>Type name templates sized by a count, to element type and the count one element takes.</summary>
			public Dictionary<string, string[]> Sized = new Dictionary<string, string[]>();
		}

		private void ReadCatalog(TextReader reader)
		{
			CatalogModule module = null;
			string line;
			while ((line = reader.ReadLine()) != null)
			{
				line = line.Trim();
				if (line.Length == 0 || line[0] == '#')
					continue;
				string[] words = line.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
				switch (words[0])
				{
					case "TYPE":
					case "DEFINE":
						ArrayList type = new ArrayList { words[1] };
						for (int i = 2; i < words.Length; i++)
						{
							int colon = words[i].IndexOf(':');
							type.Add(words[i].Substring(0, colon));
							type.Add(words[i].Substring(colon + 1));
						}
						if (words[0] == "TYPE")
							AddDataType(type);
						else
							module.Types.Add(type);
						break;
					case "MODULE":
						module = new CatalogModule { CatalogNumber = words[1] };
						for (int i = 2; i < words.Length; i++)
						{
							if (words[i] == "REV")
								module.Revision = words[++i];
							else if (words[i].StartsWith("RACK="))
							{
								string[] prefixes = words[i].Substring(5).Split(',');
								module.Rack = new RackInfo { IOPrefix = prefixes[0], ConfigPrefix = prefixes[1] };
								module.Flags.Add("RACK");
							}
							else
								module.Flags.Add(words[i]);
						}
						catalog.Add(module);
						break;
					case "CONN":
						ArrayList templates = new ArrayList();
						foreach (string template in line.Substring(line.IndexOf(words[1]) + words[1].Length).Split(';'))
							if (template.Trim().Length > 0)
								templates.Add(template.Trim());
						module.Connections[words[1]] = templates;
						break;
					case "SIZED":
						module.Sized[words[1]] = new[] { words[2], words[3] };
						break;
				}
			}
		}

		/// <summary>The catalog entry for the revision, else the one for all revisions.</summary>
		private CatalogModule FindModule(string catalogNumber, string revision = null)
		{
			CatalogModule general = null;
			foreach (CatalogModule module in catalog)
			{
				if (module.CatalogNumber != catalogNumber)
					continue;
				if (module.Revision == null)
					general = module;
				else if (module.Revision == revision)
					return module;
			}
			return general;
		}

		private bool HasFlag(string catalogNumber, string revision, string flag)
		{
			CatalogModule module = FindModule(catalogNumber, revision);
			return module != null && module.Flags.Contains(flag);
		}

		/// <summary>Whether the catalog holds an entry for a single revision of the module.</summary>
		public bool ModuleHaveRevision(string catalogNumber)
		{
			return catalog.Exists(m => m.CatalogNumber == catalogNumber && m.Revision != null);
		}

		public bool ModuleIgnoreConn(string catalogNumber, string revision = null) { return HasFlag(catalogNumber, revision, "IGNORECONN"); }
		public bool ModuleHaveConm(string catalogNumber, string revision = null) { return HasFlag(catalogNumber, revision, "CONM"); }
		public bool ModuleHaveVDT(string catalogNumber, string revision = null) { return HasFlag(catalogNumber, revision, "VDT"); }
		public bool ModuleHaveRack(string catalogNumber, string revision = null) { return HasFlag(catalogNumber, revision, "RACK"); }
		public bool ModuleHaveDNet(string catalogNumber, string revision = null) { return HasFlag(catalogNumber, revision, "DNET"); }
		public bool ModuleHaveGeneric(string catalogNumber, string revision = null) { return HasFlag(catalogNumber, revision, "GENERIC"); }
		public bool ModuleHaveRIO(string catalogNumber, string revision = null) { return HasFlag(catalogNumber, revision, "RIO"); }

		/// <summary>
		/// The tag templates of the module's connection, after defining the module's types. With
		/// bAnyConnection a connection the catalog does not list takes the module's "*" templates.
		/// An unknown module or connection gives FAIL, a module marked IGNORE gives IGNORE.
		/// </summary>
		public MODULE_ERR AddModuleDefine(string catalogNumber, string revision, string productCode, string connection, bool bAnyConnection, out ArrayList tagArray)
		{
			tagArray = null;
			CatalogModule module = FindModule(catalogNumber, revision);
			if (module == null)
				return MODULE_ERR.FAIL;
			if (module.Flags.Contains("IGNORE"))
				return MODULE_ERR.IGNORE;
			ArrayList templates;
			if (!(connection != null && module.Connections.TryGetValue(connection, out templates))
				&& !(bAnyConnection && module.Connections.TryGetValue("*", out templates)))
				return MODULE_ERR.FAIL;
			foreach (ArrayList type in module.Types)
				if (AddDataType(type) != DATATYPE_ERR.OK)
					return MODULE_ERR.FAIL;
			tagArray = new ArrayList(templates);
			return MODULE_ERR.OK;
		}

		/// <summary>Defines the type named by the template and the byte count, "Data" holding those bytes.</summary>
		public bool AddModuleVDTByte(string catalogNumber, string revision, string typeTemplate, int byteCount)
		{
			string dataType;
			return AddSizedType(catalogNumber, revision, typeTemplate, byteCount.ToString(), out dataType);
		}

		/// <summary>Defines the type of a rack's tag, sized by the chassis (its slot count).</summary>
		public bool AddModuleVDTRack(string catalogNumber, string revision, string typeTemplate, string chassisSize, out string dataType)
		{
			return AddSizedType(catalogNumber, revision, typeTemplate, chassisSize, out dataType);
		}

		/// <summary>Defines the type of a remote I/O rack's tag, sized by the chassis.</summary>
		public bool AddModuleVDTRIO(string catalogNumber, string revision, string typeTemplate, string chassisSize, out string dataType)
		{
			return AddSizedType(catalogNumber, revision, typeTemplate, chassisSize, out dataType);
		}

		/// <summary>
		/// The type named by the template filled with the count, whose member "Data" is an array
		/// of the catalog's element type, one element for each so many of the count.
		/// </summary>
		private bool AddSizedType(string catalogNumber, string revision, string typeTemplate, string count, out string dataType)
		{
			dataType = null;
			CatalogModule module = FindModule(catalogNumber, revision);
			string[] sized;
			uint units;
			if (module == null || !module.Sized.TryGetValue(typeTemplate, out sized) || !uint.TryParse(count, out units) || units == 0)
				return false;
			uint perElement = uint.Parse(sized[1]);
			uint elements = (units + perElement - 1) / perElement;
			dataType = string.Format(typeTemplate, count);
			return AddDataType(new ArrayList { dataType, "Data", sized[0] + "[" + elements + "]" }) == DATATYPE_ERR.OK;
		}

		/// <summary>The type prefixes of the rack module with this catalog number.</summary>
		public bool GetModuleRackInfo(string catalogNumber, out RackInfo rackInfo)
		{
			CatalogModule module = FindModule(catalogNumber);
			rackInfo = module == null ? null : module.Rack;
			return rackInfo != null;
		}
		#endregion
	}
}
