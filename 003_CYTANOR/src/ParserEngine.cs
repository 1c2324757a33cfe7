/*
 * Parses an L5K export line by line and loads its data types, add-on instruction parameter types,
 * I/O modules, controller and program tags and alias tags into a shared DriverStorage. ImportFile
 * picks the parser by extension and names an empty workspace after the file. ImportL5K then walks
 * the file as a section state machine and passes the same StreamReader to helper readers, which
 * consume the further lines of multi-line statements. Data types whose member types are not yet
 * known are deferred and retried before the first tag section, and aliases are collected and
 * resolved in repeated passes once the whole file has been read. Most helpers report problems by
 * appending fixed-size groups to caller-owned ArrayLists, while any exception ends the whole
 * import with false.
 */
using System;
using System.IO;
using System.Collections;
using System.Globalization; 

namespace CYTANOR
{
	/// <summary>
	/// Summary description for ParserEngine.
	/// </summary>
	public class ParserEngine
	{
		/// <summary>
		/// Every method reads and changes this storage: version, workspace name, scopes, racks,
		/// data types and tags all live there, so the parser keeps no import state of its own
		/// between calls.
		/// </summary>
		private DriverStorage m_DriverStorage;
		/// <summary>
		/// Every later import writes into the storage passed here.
		/// </summary>
		public ParserEngine(DriverStorage driverStorage)
		{
			m_DriverStorage = driverStorage;
		}
		/// <summary>
		/// Sets the stored PLC version only while it is still 0, clamping the parsed major version:
		/// above 19 becomes 19, below 13 becomes 13, 14 becomes 15, and anything else is kept, e.g.
		/// 20 gives 19 and 17 stays 17. A version already set is never overwritten, and the method
		/// returns true in every path.
		/// </summary>
		private bool VersionValidation(ushort versionNew)
		{
			if (m_DriverStorage.PLCVersion != versionNew && m_DriverStorage.PLCVersion == 0)
			{
				if (versionNew > 19)
					m_DriverStorage.PLCVersion = 19;
				else if (versionNew < 13)
					m_DriverStorage.PLCVersion = 13;
				else if(versionNew == 14) //can't be 14, something wrong
					m_DriverStorage.PLCVersion = 15;
				else
					m_DriverStorage.PLCVersion = versionNew;
			}
			return true;
		}
		/// <summary>
		/// This function is the switch for supporting multiple import file format. 
		/// </summary>
		/// <param name="strFileName">Path to the file to be imported</param> 
		/// <returns>true if succeed, otherwise false</returns>
		public bool ImportFile(string strFileName)
		{
			// The format is the text after the last '.', so "C:\proj\line1.L5K" gives "L5K"; with
			// no '.' at all LastIndexOf returns -1 and the whole path becomes the format, which
			// then fails the L5K test.
			string strFormat = strFileName.Substring(strFileName.LastIndexOf(".") + 1);
			int preIndex, index;
			string strName;
			// The workspace is renamed only when it holds no tags, so importing into a populated
			// workspace keeps its name.
			if (m_DriverStorage.TagCount == 0)
			{//if the workspace is empty, extract the file name as workspace name
				// For "C:\proj\line1.L5K" the last separator is at 7, so preIndex is 8; the last
				// '.' is at 13, so index is 5 and the name is "line1". When the only '.' is in a
				// directory name, index goes negative and the whole file name after the separator
				// is used.
				preIndex = strFileName.LastIndexOfAny(new char[] { '\\', Path.DirectorySeparatorChar }) + 1;
				index = strFileName.LastIndexOf(".") - preIndex;
				strName = index < 0 ? strFileName.Substring(preIndex) : strFileName.Substring(preIndex, index);
				m_DriverStorage.Name = strName;
			}
			bool bRes = true;
			// Only L5K is recognised, compared case-insensitively; any other extension returns
			// false, and the only change left behind is the possible workspace rename.
			if (string.Compare(strFormat, "L5K", true) == 0)
			{
				bRes = ImportL5K(strFileName);
			}
			else
				bRes = false;
			return bRes;
		}
		/// <summary>
		/// Undoes the dollar escapes of L5K strings: $$ gives $, $Q a double quote, $T a tab and $N
		/// a newline. For example, "a$Qb$$c" becomes a"b$c.
		/// </summary>
		private string ProcessDollarEscape(string strOrg)
		{
            // Strings without '$' are returned as the same instance, with no StringBuilder
            // allocated.
            if (strOrg.IndexOf('$') == -1)
            {
                return strOrg;
            }
			System.Text.StringBuilder strBuild = new System.Text.StringBuilder(strOrg.Length);
			for (int i = 0; i < strOrg.Length; i++)
			{
				if (strOrg[i] != '$')
				{
					strBuild.Append(strOrg[i]);
				}
				else
				{
					// A trailing '$' has no following character to read, so it is copied as is
					// instead of indexing past the end.
					if (i + 1 == strOrg.Length)
					{
						strBuild.Append(strOrg[i]);
						continue;
					}
					switch(strOrg[i + 1])
					{
						case '$':
							strBuild.Append('$');
							// Skips the escape letter so that the loop's own increment moves past
							// the whole two-character sequence.
							i++;
							break;
						case 'Q':
							strBuild.Append('"');
							i++;
							break;
						case 'T':
							strBuild.Append('\t');
							i++;
							break;
						case 'N':
							strBuild.Append('\n');
							i++;
							break;
						default:
							// For an unknown escape only the '$' is emitted and i is not advanced,
							// so the following character is copied normally on the next pass.
							strBuild.Append(strOrg[i]);
							break;
					}
				}
			}
			return strBuild.ToString();
		}
		/// <summary>
		/// For commenting tag alias, import Tag Alias And its description from RSlogix 5000, and constructs into string array. The string array is composed as follow:
		/// "!Top", ((string) description),((string)dimension),((string) description),........
		/// There is no need to return the name of the tag, for the index of the string array is one less than the index that name would be stored.
		/// If no comment is found, return a null array.
		/// </summary>
		private ArrayList GetCommentListForTagAlias(string curLine)
		{
			// Entries are appended in order: "!Top" and the description when a Description
			// attribute exists, then one pair per COMMENT. entry, holding the text after COMMENT.
			// and the comment. Traced on X : DINT (Description := "Speed", COMMENT.1 := "low bit")
			// := 0; the list is "!Top", "Speed", "1", "low bit". Without a Description the list
			// starts directly with the member pairs.
			ArrayList cmtLst = new ArrayList();
			int preIndex, index;
			preIndex = curLine.IndexOf('(');
			if (preIndex != -1)
			{
				string strDescription = curLine.Substring(preIndex + 1);
				// Cuts at the last ')' so that text after the attribute list, such as ":= 0;", is
				// dropped before the attributes are searched.
				index = strDescription.LastIndexOf(')');
				if (index != -1)
				{
					strDescription = strDescription.Substring(0, index);
				}
				index = strDescription.IndexOf("Description := \"");
				if (index != -1)
				{
					strDescription = strDescription.Substring(index + "Description := \"".Length);
					index = strDescription.IndexOf('"');
					if (index != -1)
					{
						cmtLst.Add("!Top");
						cmtLst.Add(ProcessDollarEscape(strDescription.Substring(0, index)));
						// Searching resumes after the closing quote, so the COMMENT. search below
						// starts past the description text.
						strDescription = strDescription.Substring(index + 1);
					}
				}
				// Each pass consumes one COMMENT. entry, and the loop ends once no COMMENT.
				// remains in the rest of the string.
				while (true)
				{
					index = strDescription.IndexOf("COMMENT.");
					if (index == -1)
					{
						break;
					}
					strDescription = strDescription.Substring(index + "COMMENT.".Length);
					index = strDescription.IndexOf(" ");
					// The member suffix runs from just after COMMENT. to the next space, e.g. "1"
					// in COMMENT.1 := "...".
					string strDimension = strDescription.Substring(0, index);
					index = strDescription.IndexOf(":= \"");
					if (index != -1)
					{
						strDescription = strDescription.Substring(index + ":= \"".Length);
						index = strDescription.IndexOf('"');
						if (index != -1)
						{
							cmtLst.Add(strDimension);
							cmtLst.Add(ProcessDollarEscape(strDescription.Substring(0, index)));
							strDescription = strDescription.Substring(index + 1);
						}
					}
				}
			}
			// Returns null rather than an empty list, so callers can store the result as is and
			// ImportTag then attaches no comment.
			if (cmtLst.Count == 0)
			{
				return null;
			}
			return cmtLst;
		}
		/// <summary>
		/// Parse L5K file and store the description into DriverStorage. If there is any existing DataType is the same as the new datatype to be imported, then existing datatype will be replaced.
		/// </summary>
		/// <param name="strFile"> path to the file to be imported</param>
		/// <returns>Return true if success, otherwise false</returns>
		private bool ImportL5K(string strFile)
		{
			// Declared outside the try so that the catch block can close the reader on any
			// failure.
			StreamReader sr = null;
			try
			{
				sr = new StreamReader(strFile);
				int preIndex = 0;
				string curLine;
				//use this alias list to store those lines which define tag alias.
				ArrayList aliasList = new ArrayList();
				
				// Each list collects fixed-size groups: tagFailedList gets (name, type, scope)
				// triples from ImportTag, tagReplacedList gets (name, scope) pairs,
				// moduleFailedList gets (module, reason or catalog number) pairs, and aliasList
				// gets (name, base tag, scope, comment list) quadruples.
				ArrayList tagFailedList = new System.Collections.ArrayList();
				// This list receives the data types that could not yet be added: it is passed as
				// the deferred list to ImportDataType and is replaced by the result of
				// RetryFailedDataType.
				ArrayList dataTypeList = new System.Collections.ArrayList(); 
				ArrayList tagReplacedList = new System.Collections.ArrayList();
				ArrayList dataTypeReplacedList = new System.Collections.ArrayList();
				ArrayList moduleFailedList = new System.Collections.ArrayList();
				ArrayList failedStructList = new System.Collections.ArrayList();

				// Sections advance in file order: general info, data types, modules, optional
				// add-on instruction definitions and controller tags, then programs alternating
				// with program tags until a TASK line.
				FILE_SECTION section = FILE_SECTION.GENERALINFO;
				int dataTypeImportCount = 0;
				int moduleImportCount = 0;
				int tagImportCount = 0;
				int moduleDefineCount = 0;
				Scope curScope = null;
				// Stays 0 through the controller tag section and is recomputed at each PROGRAM
				// header after that.
				ushort curScopeIndex = 0;

				ArrayList oldDTNames;
				// Names present before this import; ImportDataType and CollectRelatedTag use them
				// to find existing entries that a replaced type affects.
				this.m_DriverStorage.GetDataTypeNames(out oldDTNames);
				ArrayList oldTagNames;
				this.m_DriverStorage.GetTagNames(out oldTagNames);
				// A fixed en-US number format makes a version such as 20.01 parse with '.' as the
				// decimal separator whatever the machine's culture.
				CultureInfo provider = new CultureInfo("en-US", false); 
				// Helpers read ahead on this same reader, so after a call such as ReadDataType the
				// next line read here is the one after the statement that the helper consumed.
				while ((curLine = sr.ReadLine()) != null)
				{
					// Lines are trimmed once here, so every section test compares text without
					// indentation.
					curLine = curLine.Trim();
					#region readGeneralInfo
					if (section == FILE_SECTION.GENERALINFO)
					{
						string versionTag = "Version   := RSLogix 5000 v";
						preIndex = curLine.IndexOf(versionTag);
						if (preIndex != -1)
						{
							// Takes the version from the tag's length onward, so the header must
							// start the trimmed line. A value such as 20.01 is truncated to 20 by
							// the ushort cast before validation.
							curLine = curLine.Substring(versionTag.Length);
							float versionFloat = float.Parse(curLine,provider.NumberFormat  );
							ushort versionNew = (ushort)versionFloat;
							if (!VersionValidation(versionNew))
							{
								sr.Close();
								return false;
							}
							// The version line ends the general section, and the lines before it
							// are ignored.
							section = FILE_SECTION.DATATYPES;
							continue;
						}	
					}  
					#endregion
					#region readDataType
					if (section == FILE_SECTION.DATATYPES)
					{
						ArrayList curDataTypeEntry;
						// ReadDataType returns null without reading for any line that is not a
						// DATATYPE header; for a header it consumes the lines up to END_DATATYPE.
						if ((curDataTypeEntry = ReadDataType(sr, curLine)) != null)
						{
							ImportDataType(curDataTypeEntry, dataTypeReplacedList, dataTypeList, oldDTNames, IMPORT_DATA_RANGE.ALL,true, ref dataTypeImportCount);
						}
						// There is no continue here: the MODULE line falls through into the
						// modules block below in the same pass, so ImportModuleDefine sees the
						// header line.
						if (curLine.IndexOf("MODULE") == 0)
						{
							section = FILE_SECTION.MODULES;
						}

					}
					#endregion
					#region readControllerConfig		

					if (section == FILE_SECTION.MODULES)
					{
						ArrayList curTagArrayFromModule;
						// Called on every line of the section; it returns false with a null tag
						// array unless the line starts with "MODULE ", and otherwise it reads
						// through END_MODULE.
						if (ImportModuleDefine(sr, curLine, out curTagArrayFromModule, moduleFailedList))
						{
							moduleDefineCount ++;
						}
						if(curTagArrayFromModule != null)
						{
							// The module yields (name, data type) pairs, hence the step of 2. A
							// '!' in the name marks an alias, and the first character is dropped
							// as that marker; module tags go into controller scope 0.
							for (int i = 0; i < curTagArrayFromModule.Count; i += 2)
							{
								string tagName = curTagArrayFromModule[i].ToString();
								bool bInternalTag;
								if (tagName.IndexOf("!") != -1)
								{
									tagName = tagName.Substring(1);
									bInternalTag = true;
								}
								else
								{
									bInternalTag = false;
								}
								if(ImportTag(tagName, curTagArrayFromModule[i+1].ToString(),0, tagFailedList, tagReplacedList, IMPORT_DATA_RANGE.ALL,true, bInternalTag, null))
								{
									tagImportCount ++;
								}
							}
						}
						// Again there is no continue, so the first add-on instruction header is
						// handled by the block below in the same pass.
						if(curLine.IndexOf("ADD_ON_INSTRUCTION_DEFINITION") == 0)
						{
							section = FILE_SECTION.AOI_DATATYPE;
						}
						if(curLine == "TAG")
						{//insure Import of all custom data types here 
							// Data types must be known before tags refer to them, so deferred
							// types are retried here until a pass adds nothing; the list keeps
							// only those that still fail.
							dataTypeList = RetryFailedDataType(dataTypeList, true, ref dataTypeImportCount);
							section = FILE_SECTION.TAGS;
							continue;
						}
					}

					#endregion 
					#region readAOIDataType	
					if(section == FILE_SECTION.AOI_DATATYPE)
					{
						ArrayList curDataTypeEntry;
						if ((curDataTypeEntry = ReadAOIDataType(sr, curLine)) != null)
						{
							ImportDataType(curDataTypeEntry, dataTypeReplacedList, dataTypeList, oldDTNames, IMPORT_DATA_RANGE.ALL,true, ref dataTypeImportCount);
						}
						if(curLine == "TAG")
						{//insure Import of all custom data types here 
							dataTypeList = RetryFailedDataType(dataTypeList, true, ref dataTypeImportCount);
							section = FILE_SECTION.TAGS;
							continue;
						}
					}
					#endregion 
					#region readTag
					if (section == FILE_SECTION.TAGS)
					{
						// END_TAG ends the controller tags, and program blocks follow.
						if (curLine == "END_TAG")
						{
							section = FILE_SECTION.PROGRAM;
							continue;
						}
						// A tag line reads "name : TYPE ..." or "name OF base ...", and the name
						// runs to the first space.
						preIndex = curLine.IndexOf(" ");
						string tagName = curLine.Substring(0, preIndex);
						// Only names that pass IsValidEditName are imported; for other names the
						// rest of the statement is read and thrown away, so the next loop line
						// starts a new statement.
						bool bLeafName = DriverStorage.IsValidEditName(tagName);
						if (curLine.IndexOf(" OF ") != -1)
						{//alias and ALIAS for
							preIndex += " OF ".Length;
							// The base tag runs from after " OF " to the next space, e.g. "Speed
							// OF Drive.Out (...)" gives "Drive.Out".
							string baseTagString = curLine.Substring(preIndex, curLine.IndexOf(" ", preIndex) - preIndex);
							// Only leaf names are imported; for other names the rest of the
							// statement is skipped.
							if (bLeafName)
							{
								// Aliases are only recorded here because their base may be
								// declared later; the statement is first joined until it ends with
								// ';', so that its comment attributes are complete.
								curLine = InsureLineEndsWith(sr, curLine, ';');
								aliasList.Add(tagName);
								aliasList.Add(baseTagString);
								aliasList.Add(curScopeIndex.ToString());
								ArrayList cmtLst = GetCommentListForTagAlias(curLine);
								aliasList.Add(cmtLst);
							}
							else
								ReadUntillLineEndsWith(sr, curLine, ';');
						}
						else
						{
							// Skips the " : " separator, so "Count : DINT (...)" gives preIndex 8
							// and the type "DINT"; an array form such as DINT[10] stays attached
							// for ParseDataTypeArray.
							preIndex += " : ".Length;
							string strDataType = curLine.Substring(preIndex, curLine.IndexOf(" ", preIndex) - preIndex);
							if(bLeafName)
							{
								curLine = InsureLineEndsWith(sr, curLine, ';');
								ArrayList cmtLst = GetCommentListForTagAlias(curLine);
								if (ImportTag(tagName, strDataType, 0, tagFailedList, tagReplacedList, IMPORT_DATA_RANGE.ALL,true,false, cmtLst))
								{
									tagImportCount ++;
								}
							}
							else
								ReadUntillLineEndsWith(sr, curLine, ';');
						}
					}
					#endregion
					#region readProgram
					if(section == FILE_SECTION.PROGRAM)
					{//read program tag
						// A TASK line ends parsing altogether, and nothing after it in the file is
						// read.
						if (curLine.IndexOf("TASK") == 0)
						{
							break;
						}
						preIndex = curLine.IndexOf("PROGRAM ");
						if(preIndex == 0)
						{
							preIndex += "PROGRAM ".Length;
							// The program name is the text after "PROGRAM " up to " (", e.g.
							// "PROGRAM Main (Description ..." gives "Main".
							string strProgramName = curLine.Substring(preIndex, curLine.Length - preIndex);
							preIndex = strProgramName.IndexOf(" (");
							if (preIndex != -1)
							{
								strProgramName = strProgramName.Substring(0, preIndex);
							}
							// Program scope indices start at 1, and 0 is controller scope. The
							// index adds the name counts of all scopes ahead of the first Program
							// scope, then the program's position within that scope; with one
							// Program scope holding ["Main"], a new program "Aux" gets 1 + 1 = 2.
							curScopeIndex = 1;
							if (m_DriverStorage.ScopeCount == 0)
							{
								curScope = new Scope(); 
								m_DriverStorage.ScopeList.Add(curScope);
							}
							else
							{
								bool bBelongProgramScope = false;
								foreach(Scope scope in m_DriverStorage.ScopeList)
								{
									if (scope.Type == Scope.ScopeType.Program)
									{
										bBelongProgramScope = true;
										curScope = scope;
										break;
									}
									curScopeIndex += (ushort)scope.Names.Count;
								}
								// With no Program scope yet, a new one is appended; the loop above
								// has visited every scope, so the index already sits past all
								// their names.
								if (!bBelongProgramScope)
								{
									curScope = new Scope(); 
									m_DriverStorage.ScopeList.Add(curScope);
								}
							}
							bool bExists = false;
							foreach (string strScopeName in curScope.Names)
							{
								if (strScopeName == strProgramName)
								{
									bExists = true;
									break;
								}
								curScopeIndex ++;
							}
							// A program already in the scope keeps its existing index and is not
							// added twice, so its tags map to the same scope again.
							if (bExists)
							{
								continue;
							}
							curScope.Names.Add(strProgramName);

						}
						// The program's TAG block switches to program-tag parsing, with
						// curScopeIndex still set from the last PROGRAM header.
						if (curLine == "TAG")
						{
                            section = FILE_SECTION.PROGRAMTAGS;
							continue;
						}
					}
					#endregion
					#region readProgramTag
					if (section == FILE_SECTION.PROGRAMTAGS)
					{
						// END_TAG returns to program parsing, so that the next PROGRAM header or
						// TASK line is recognised.
						if (curLine == "END_TAG")
						{
                            section = FILE_SECTION.PROGRAM;
							continue;
						}
						preIndex = curLine.IndexOf(" ");
						string tagName = curLine.Substring(0, preIndex);
						bool bLeafName = DriverStorage.IsValidEditName(tagName);
						if(curLine.IndexOf(" OF ") != -1)
						{//alias and ALIAS for
							preIndex += " OF ".Length;
							string baseTagString = curLine.Substring(preIndex, curLine.IndexOf(" ", preIndex) - preIndex);
							if (bLeafName)
							{
								curLine = InsureLineEndsWith(sr, curLine, ';');
								aliasList.Add(tagName);
								aliasList.Add(baseTagString);
								aliasList.Add(curScopeIndex.ToString());
								ArrayList cmtLst = GetCommentListForTagAlias(curLine);
								aliasList.Add(cmtLst);
							}
							else
								ReadUntillLineEndsWith(sr, curLine, ';');
						}
						else
						{
							preIndex += " : ".Length;
							string strDataType = curLine.Substring(preIndex, curLine.IndexOf(" ", preIndex) - preIndex);
							if(bLeafName)
							{
								curLine = InsureLineEndsWith(sr, curLine, ';');
								ArrayList cmtLst = GetCommentListForTagAlias(curLine);
								// Unlike controller tags, program tags are stored under the
								// current program's scope index.
								if (ImportTag(tagName, strDataType, curScopeIndex, tagFailedList, tagReplacedList, IMPORT_DATA_RANGE.ALL,true, false, cmtLst))
								{
									tagImportCount ++;
								}
							}
							else
								ReadUntillLineEndsWith(sr, curLine, ';');
						}
					}
					#endregion
				}
				sr.Close();
				#region failTagAndDT
				//now import all the aliases at one time, because alias defs can be loaded in any order
				if (aliasList.Count > 0)
				{
					// Aliases are resolved only after the whole file has been read, since an alias
					// may name a base declared anywhere; aliases that never resolve end up in
					// failedStructList as triples.
					moduleImportCount += ImportAliasList(aliasList, failedStructList, tagFailedList, tagReplacedList, true, IMPORT_DATA_RANGE.ALL);
				}
				// Tags affected by replaced data types are collected only when at least one type
				// was replaced and tag names were captured before the import.
				if (dataTypeReplacedList.Count != 0)
				{
					if (oldTagNames != null)
					{
						m_DriverStorage.CollectRelatedTag(tagReplacedList, dataTypeReplacedList, oldTagNames);//if the structure type definition define base or extended struct,which is already existing, in the workspace, need find the corresponding variables to reset watch value.
					}
				}
				#endregion
			}
			catch
			{
				// Any exception, including a Substring call thrown by a malformed line, ends the
				// import with false; storage changes made before it are not undone here.
				if (sr != null)
				{
					sr.Close();
				}
				return false;
			}
			return true;
		}
		/// <summary>
		/// Insure that curLine string ends with the provided special char. In RSLogix, string should end with some special character as indentity.
		/// If not ends with the char, the parser keep reading the next the untill a line ends with that char.
		/// </summary>
		/// <param name="sr"> StreamReader holding the stream of file content</param>
		/// <param name="curLine"> The string to be validate</param>
		/// <param name="endMark"> The special char that the string should end with </param>
		/// <returns>the complete string</returns>
		private string InsureLineEndsWith(StreamReader sr, string curLine, char endMark)
		{
			// The test is whether endMark is the last character. Following lines are trimmed and
			// appended with no separator, so "A : DINT (Description := "x"," and "RADIX :=
			// Decimal) := 0;" become one string ending in ';'.
			if (curLine.LastIndexOf(endMark) != curLine.Length - 1)
			{
				while((curLine = curLine + sr.ReadLine().Trim()) != null)
				{//if not end with specail char, read next string and append
					if (curLine.LastIndexOf(endMark) == curLine.Length - 1)
					{
						break;
					}
				}
			}
			return curLine;
		}
		/// <summary>
		/// Keep Reading from sr string until reach at a line end mark the specified char (identifying end of current logical line).
		/// </summary>
		/// <param name="sr"> StreamReader holding the stream of file content</param>
		/// <param name="curLine"> The string to start with</param>
		/// <param name="endMark"> The special char that the string should end with </param>
		private void ReadUntillLineEndsWith(StreamReader sr, string curLine, char endMark)
		{
			// Uses the same end test as InsureLineEndsWith, but the skipped lines are thrown away,
			// and the reader is left just after the line that ends with endMark.
			if (curLine.LastIndexOf(endMark) != curLine.Length - 1)
			{
				while((curLine =  sr.ReadLine().Trim()) != null)
				{//if not end with specail char, read next string and append
					if (curLine.LastIndexOf(endMark) == curLine.Length - 1)
					{
						return;
					}
				}
			}
		}
		/// <summary>
		/// read specified attribute value from(include) current line, untill reach line end.
		/// </summary>
		/// <param name="attrName"> given a attribute name, and in curLine or following lines, looking for line with such attribute,
		/// return the "value" followed by the name " := "</param>
		/// <returns>the attribute for the attribute</returns>
		private string ReadAttribute(StreamReader sr, string curLine, string attrName)
		{
			// Each line is read as "name := value", where the whole text before " := " must equal
			// attrName and the value loses its last character, the trailing ',', ')' or ';'; e.g.
			// "Usage := Input," gives "Input". Only the first match is kept.
			int preIndex;
			string attr = null;
			while (true)
			{
				//'(' belong to current logic line
				if (attr == null)
				{
					preIndex = curLine.IndexOf(" := ");
					if (preIndex != -1)
					{
						attr = curLine.Substring(0, preIndex);
						if (attr == attrName)
						{
							attr = curLine.Substring(preIndex + 4, curLine.Length - preIndex - 5);
						}
						else
						{
							attr = null;
						}
					}
				}

				// The statement counts as ended only when the first ')' or ';' on a line is its
				// last character. An empty line also ends it, since -1 equals its Length - 1.
				if(curLine.IndexOf(')') == curLine.Length - 1 || curLine.IndexOf(';') == curLine.Length - 1)
				{//if current line is ended
					break;
				}
				curLine = sr.ReadLine();
				// At end of file, whatever was found so far is returned.
				if (curLine == null)
				{
					break;
				}
				curLine = curLine.Trim();
			}
			return attr;
		}
		/// <summary>
		/// Read one parameter of an add-on instruction definition, the parameter is accepted only if its usage is Input or Output.
		/// </summary>
		/// <param name="sr"> StreamReader holding the content of .l5k</param>
		/// <param name="curLine"> current line to start parse</param>
		/// <param name="name"> output, the name of the parameter</param>
		/// <param name="dataType"> output, the data type of the parameter</param>
		/// <returns> True if succeed, otherwise false</returns>
		private bool ReadAOIDTParam(StreamReader sr, string curLine, out string name, out string dataType)
		{
			// Expects "Name : TYPE (" at the start, e.g. "Speed : REAL (" yields the name "Speed"
			// and the type "REAL", and the remaining attribute text goes to ReadAttribute. Once
			// both parts are found, the attribute lines are consumed even when the parameter is
			// then rejected for its usage.
			name = null;
			dataType = null;
			int index;
			index = curLine.IndexOf(" : ");
			if ( index == -1)
			{
				return false;
			}
			name = curLine.Substring(0, index);
			curLine = curLine.Substring(index + " : ".Length);
			index = curLine.IndexOf(" (");
			if (index == -1)
			{
				return false;
			}
			dataType = curLine.Substring(0, index);
			curLine = curLine.Substring(index + 2);
			string usage =  ReadAttribute(sr, curLine, "Usage");
			if (usage != null)
			{
				if (usage == "Input" || usage == "Output")
				{
					return true;
				}
			}
			return false;
		}
		/// <summary>
		/// Builds the same list shape as ReadDataType, [name, member, type, ...], but without
		/// descriptions and only from Input or Output parameters between PARAMETERS and
		/// END_PARAMETERS. It consumes lines through END_ADD_ON_INSTRUCTION_DEFINITION and returns
		/// null for any other line without reading.
		/// </summary>
		private ArrayList ReadAOIDataType(StreamReader sr, string curLine)
		{
			if (curLine.IndexOf("ADD_ON_INSTRUCTION_DEFINITION ") != 0)
			{
				return null;
			}
			ArrayList curDataType = new ArrayList();
			// The name is the text between the keyword and the next space, so the header must have
			// more text after the name.
			string strDataType = curLine.Substring("ADD_ON_INSTRUCTION_DEFINITION ".Length, curLine.IndexOf(" ", "ADD_ON_INSTRUCTION_DEFINITION ".Length) - "ADD_ON_INSTRUCTION_DEFINITION ".Length);
			curDataType.Add(strDataType);
			bool bInParamSection = false;
			while ((curLine = sr.ReadLine()) != null)
			{
				curLine = curLine.Trim();
				if(curLine.IndexOf("END_ADD_ON_INSTRUCTION_DEFINITION") == 0)
				{
					break;
				}
				else if (curLine == "PARAMETERS")
				{
					bInParamSection = true;
				}
				else if (curLine == "END_PARAMETERS")
				{
					bInParamSection = false;
				}
				else
				{
					string memberName;
					string memberDimension;
					// Lines outside the PARAMETERS block are read and ignored here.
					if (bInParamSection && this.ReadAOIDTParam(sr, curLine, out memberName , out memberDimension))
					{
						curDataType.Add(memberName);
						curDataType.Add(memberDimension);
					}
				}
			}
			return curDataType;
		}
		/// <summary>
		/// Build a datatype ArrayList, Element 1 is the name of the datatype, followed by name/value pair of attribute name/description of that member
		/// The reader will reach at the end of current line after invoking the method
		/// </summary>
		/// <param name="sr">StreamReader holding the content of .l5k</param>
		/// <param name="curLine">current line to start parse</param>
		/// <returns>A datatype Arraylist, or null if fails</returns>
		private ArrayList ReadDataType(StreamReader sr, string curLine)
		{
			// Lines that are not DATATYPE headers return null without reading, which lets the
			// caller try every line.
			if (curLine.IndexOf("DATATYPE ") != 0)
			{
				return null;
			}
			int preIndex = 0;
			string strDataType = curLine.Substring("DATATYPE ".Length, curLine.IndexOf(" ", "DATATYPE ".Length) - "DATATYPE ".Length);
			// For a name that fails IsValidEditName, only the header line has been consumed, and
			// its member lines are left for the main loop to read.
			if (!DriverStorage.IsValidEditName(strDataType))
			{
				return null;
			}
			// The header's attribute list can span several lines, so it is joined until it ends
			// with ')' before the type Description is searched for.
			curLine = InsureLineEndsWith(sr ,curLine,')');
			preIndex = curLine.IndexOf("Description := \"");
			if (preIndex != -1)
			{
				curLine = curLine.Substring(preIndex + "Description := \"".Length);
				preIndex = curLine.IndexOf('"');
				if (preIndex != -1)
				{
					// A description travels in the name slot as "Name!text", and ImportDataType
					// strips everything from the '!' on when it looks the type up.
					strDataType = strDataType + "!" + ProcessDollarEscape(curLine.Substring(0, preIndex));
				}
			}
			ArrayList curDataType = new ArrayList();
			curDataType.Add(strDataType);
			while((curLine = sr.ReadLine()) != null)
			{
				curLine = curLine.Trim();
				if(curLine.IndexOf("END_DATATYPE") == 0)
				{
					break;
				}
				string strDTMember;
				string memberDimension;
				curLine = InsureLineEndsWith(sr, curLine,';');
				// Hidden members are left out of the list entirely.
				if(curLine.IndexOf("Hidden := 1") == -1)
				{
					// Member statements read "TYPE name[dim] ...;". Traced on "DINT Values[4];":
					// the type is "DINT" and "Values[4];" remains; with no space left the name
					// ends at ';', the [4] moves to the type, and the pair added is "Values",
					// "DINT[4]".
					preIndex = curLine.IndexOf(" ");
					strDTMember = curLine.Substring(0, preIndex);
					// BIT members are stored as BOOL.
					if(strDTMember == "BIT")
					{
						strDTMember = "BOOL";
					}
					curLine = curLine.Remove(0, preIndex + 1);
					preIndex = curLine.IndexOf(" ");
					if (preIndex == -1)
					{
						//if BOOL member foll
						preIndex = curLine.IndexOf(";");
					}
					memberDimension = curLine.Substring(0,preIndex);
					preIndex = memberDimension.IndexOf("[");
					if (preIndex != -1)
					{
						strDTMember += memberDimension.Substring(preIndex);
						memberDimension = memberDimension.Remove(preIndex, memberDimension.Length - preIndex);
					}
					preIndex = curLine.IndexOf("Description := \"");
					if(preIndex != -1)
					{
						curLine = curLine.Substring(preIndex + "Description := \"".Length);
						preIndex = curLine.IndexOf('"');
						if (preIndex != -1)
						{
							// Member descriptions use the same "name!text" form as the type name.
							memberDimension = memberDimension + "!" + ProcessDollarEscape(curLine.Substring(0, preIndex));
						}
					}
					// Pairs go name first, then type, which ImportDataType relies on when it reads
					// types at indices 2, 4 and so on.
					curDataType.Add(memberDimension);
					curDataType.Add(strDTMember);
				}
			}
			return curDataType;
		}
		/// <summary>
		/// Adds one tag after four checks in order: the type string parses, the type is not one of
		/// CheckInternalDTName's names, the name is valid, and the base type exists in storage.
		/// Each failed check appends (name, type, scope string) to tagFailedList and returns false,
		/// and ImportAliasList relies on exactly three entries being added.
		/// </summary>
		private bool ImportTag(string strTagName, string strDataType, ushort scopeIndex, ArrayList tagFailedList, ArrayList tagReplacedList, IMPORT_DATA_RANGE range, bool bFromRSLogix, bool bIsAlias, ArrayList cmtLst)
		{
			string subType = null;
			TagEntry curTag = new TagEntry();
			curTag.Name = strTagName;
			curTag.ScopeIndex = scopeIndex;
			if (bIsAlias)
			{
				curTag.IsAlias = true;
			}
			if (!curTag.ParseDataTypeArray(strDataType, out subType))
			{
				tagFailedList.Add(curTag.Name);
				tagFailedList.Add(subType);
				tagFailedList.Add(scopeIndex.ToString());
				return false;
			}
			if (bFromRSLogix && CheckInternalDTName(subType))
			{
				tagFailedList.Add(curTag.Name);
				tagFailedList.Add(subType);
				tagFailedList.Add(scopeIndex.ToString());
				return false;
			}
            if (!DriverStorage.IsValidName(strTagName, true))
			{
				tagFailedList.Add(curTag.Name);
				tagFailedList.Add(subType);
				tagFailedList.Add(scopeIndex.ToString());
				return false;
			}
			uint subDataTypeIndex;
			if (!m_DriverStorage.ConfirmDataType(subType, out subDataTypeIndex))
			{
				tagFailedList.Add(strTagName);
				tagFailedList.Add(subType);
				tagFailedList.Add(scopeIndex.ToString());//not found
				return false;
			}
			curTag.DataType = (ushort)subDataTypeIndex;
			// Storage keys are the scope as four uppercase hex digits, a '!' and the name, so
			// scope 10 and Count give "000A!Count".
			string strNewTagFullName = scopeIndex.ToString("X4") + "!" + curTag.Name;
			int tagIndexInStorage = m_DriverStorage.GetTagIndex(strNewTagFullName);
			if (tagIndexInStorage != -1)
			{//same tagName with the same hierechal folder exist, if the two datatype/tags is different, replace
				// With range NEW an existing tag is kept, and false is returned without any
				// failure entry.
				if (range == IMPORT_DATA_RANGE.NEW)
				{
					return false;
				}
				TagEntry tmpTag = m_DriverStorage.GetTag(strNewTagFullName);
				DataTypeEntry subDataType = m_DriverStorage.GetDataType((int)tmpTag.DataType);
				// A replacement is recorded as a (name, scope) pair only when the array form or
				// the base type differs and the name is not yet listed; the old tag is deleted
				// either way and the new one is added below.
				if (curTag.NameWithArray != tmpTag.NameWithArray || subType != subDataType.Name)
				{//same tag name but different datatype, so replace
					if (!tagReplacedList.Contains(tmpTag.Name))
					{
						tagReplacedList.Add(tmpTag.Name);//#2 different datatype for existing variables
						tagReplacedList.Add(scopeIndex.ToString());
					}
				}
				m_DriverStorage.DeleteTag((ushort)tagIndexInStorage);
			}
			else if (range == IMPORT_DATA_RANGE.EXISTING)
			{
				// With range EXISTING only tags already in storage are re-imported, and new ones
				// are skipped without a failure entry.
				return false;
			}
			if (cmtLst != null && cmtLst.Count > 0)
			{
				curTag.Comment = cmtLst;
			}
			m_DriverStorage.AddTag(curTag);
			return true;
		}
		/// <summary>
		/// Reads aliasList as quadruples (name, base tag, scope string, comment list) and imports
		/// them in passes. Each pass retries only the unfinished aliases, and the loop stops after
		/// the first pass that imports none, so an alias listed before the entry it depends on can
		/// still succeed on a later pass. Returns how many aliases were imported.
		/// </summary>
		private int ImportAliasList(ArrayList aliasList, ArrayList aliasFailedList,  ArrayList tagFailedList, ArrayList tagReplacedList, bool bFromRSLogix, IMPORT_DATA_RANGE range)
		{
			string aliasName, baseTagName, dataType;
			ushort scopeIndex;
			int aliasCount = 0;
			int count = aliasList.Count / 4;
			bool[] bFinish = new bool[count];
			for(int i = 0; i < count; i ++)
			{
				bFinish[i] = false;
			}
			do
			{
				aliasCount = 0;
				for(int i = 0; i < count; i ++)
				{
					if (bFinish[i])
					{
						continue;
					}
					aliasName = aliasList[i * 4].ToString();
					baseTagName = aliasList[i * 4 + 1].ToString();
					scopeIndex = ushort.Parse(aliasList[i * 4 + 2].ToString());
					if (this.m_DriverStorage.GetDataTypeForAlias(baseTagName, scopeIndex, out dataType))
					{
						// A failed ImportTag appends three failure entries. They are removed again
						// so that retries on later passes do not pile up duplicates, and
						// unresolved aliases are reported once at the end instead.
						int tagFailedCount = tagFailedList.Count;
						if(ImportTag(aliasName, dataType,scopeIndex, tagFailedList,tagReplacedList,range, bFromRSLogix, true,(ArrayList)aliasList[i * 4 + 3]))
						{
							bFinish[i] = true;
							aliasCount ++;
						}
						else if(tagFailedCount != tagFailedList.Count)
						{//import alias failed
							tagFailedList.RemoveAt(tagFailedList.Count - 1);
							tagFailedList.RemoveAt(tagFailedList.Count - 1);
							tagFailedList.RemoveAt(tagFailedList.Count - 1);
						}
					}
				}
			} while (aliasCount != 0);
			aliasCount = 0;
			// In the final tally, unresolved aliases are reported as (name, base, scope) triples
			// unless the range is NEW.
			for (int i = 0; i < count; i ++)
			{
				if (bFinish[i])
				{
					aliasCount ++;
				}
				else if (range != IMPORT_DATA_RANGE.NEW)
				{
					aliasFailedList.Add(aliasList[i * 4]);
					aliasFailedList.Add(aliasList[i * 4 + 1]);
					aliasFailedList.Add(aliasList[i * 4 + 2]);
				}
			}
			return aliasCount;
		}
		/// <summary>
		/// Retries each deferred data type once per pass. An entry stays deferred when its name is
		/// internal or AddDataType reports ERR_SUB_DT, and any other result counts as added. The
		/// method recurses while a pass shrinks the list: with 3 entries, a pass that adds 2 leads
		/// to a pass over 1, and if that adds none, the one entry is returned.
		/// </summary>
		private ArrayList RetryFailedDataType(ArrayList failedStructList, bool bFromRSLogix, ref int addCount)
		{
			int failedCount = failedStructList.Count;
			ArrayList failedStructListNew = new ArrayList();
            for (int i = 0; i < failedCount; ++i)
            {
                // Internal names are never added during an L5K import, so they remain in the
                // returned list.
                if (bFromRSLogix && CheckInternalDTName((string)((ArrayList)failedStructList[i])[0]))
                {
                    failedStructListNew.Add(failedStructList[i]);
                }
                else
                {
                    if (m_DriverStorage.AddDataType((ArrayList)failedStructList[i]) == DATATYPE_ERR.ERR_SUB_DT)
                    {
                        failedStructListNew.Add(failedStructList[i]);
                    }
                    else
                    {
                        addCount++;
                    }
                }
            }
			// Recursion depth is bounded by the list size, because each recursive call follows a
			// pass that removed at least one entry.
			if(failedCount != failedStructListNew.Count)
			{
				failedStructListNew = RetryFailedDataType(failedStructListNew, bFromRSLogix, ref addCount);
			}
			return failedStructListNew;
		}
		/// <summary>
		/// Adds one parsed list ([name!desc, member, type, ...]) according to range: NEW skips
		/// types that already exist, and EXISTING skips types that do not. Internal names, and
		/// types whose member types are still unknown (ERR_SUB_DT), go to failedStructList for
		/// RetryFailedDataType.
		/// </summary>
		private void ImportDataType(ArrayList dataTypeList, ArrayList dataTypeReplacedList, ArrayList failedStructList,  ArrayList oldDTNames, IMPORT_DATA_RANGE range, bool bFromRSLogix, ref int dataTypeImportCount)
		{
			string curDataTypeName = (string)(dataTypeList[0]);
			int preIndex = curDataTypeName.IndexOf('!');
			if (preIndex != -1)
			{//curDataTypeName contains descriptions, truncate the descriptions, only store in dataTypeList[0]
				curDataTypeName = curDataTypeName.Substring(0, preIndex);
			}
			if (bFromRSLogix && CheckInternalDTName(curDataTypeName))
			{				
				failedStructList.Add(dataTypeList);
				return;
			}
			DataTypeEntry existEntry = m_DriverStorage.GetDataType(curDataTypeName);
			bool verifyImport = true;
			if (existEntry != null)
			{
				if (range == IMPORT_DATA_RANGE.NEW)
				{
					verifyImport = false;
				}
				else
				{
					// itemNum counts the (member, type) pairs, so [T, a, DINT, b, REAL[4]] gives
					// 2. bSame is set when the counts differ or when any existing member's type,
					// rebuilt as Name or Name[dim], differs from the new type at index 2, 4, and
					// so on; when it is set, dependents are gathered with CollectRelatedDT.
					int itemNum = (dataTypeList.Count - 1) / 2;
					bool bSame = false;
					if(itemNum != existEntry.SubItems.Count)
					{
						bSame = true;
					}
					if(!bSame)
					{
						for(int i = 0; i < itemNum; i ++)
						{
							SubEntry s = (SubEntry)existEntry.SubItems[i];
							DataTypeEntry subTypeEntry = m_DriverStorage.GetDataType((int)s.DataType);

							string str;
							if (s.ArrayDim != 0)
							{
								str =string.Format("{0}[{1}]", subTypeEntry.Name, s.ArrayDim);
							}
							else
							{
								str = subTypeEntry.Name;
							}
							if(str != (string)dataTypeList[(i + 1) * 2])
							{
								bSame = true;
								break;
							}
						}
					}

					if(bSame)
					{
						m_DriverStorage.CollectRelatedDT(dataTypeReplacedList, existEntry.Name, oldDTNames);//if the structure type definition has base or extended struct, which is already existing, in the workspace, need update the relevant extended type.
					}
				}
			}
			else if (range == IMPORT_DATA_RANGE.EXISTING)
			{
				verifyImport = false;
			}
			if (verifyImport)
			{
				// AddDataType is called for existing types as well as new ones whenever the range
				// allows the import.
				if (DATATYPE_ERR.ERR_SUB_DT == m_DriverStorage.AddDataType(dataTypeList))
				{
					failedStructList.Add(dataTypeList);
					return;
				}
				dataTypeImportCount ++;
			}
		}
		/// <summary>
		/// Look for strItem in curLine, and starting from the end of "strItem" the string is the value of the item
		/// </summary>
		private bool ReadItem(string curLine, string strItem, out string strValue)
		{
			strValue = null;
			int preIndex = curLine.IndexOf(strItem);
			if (preIndex != -1)
			{
				preIndex += strItem.Length;
				int subIndex;
				// A value that starts with '"' runs to the last quote on the line and is then
				// unquoted, so Parent := "Local", gives Local. Otherwise it ends at the next
				// space, or at the last ',' when no space follows, so Slot := 3, gives 3.
				if(curLine[preIndex] == '"')
				//parenet name is in quote
				{
					subIndex = curLine.LastIndexOf('"');
					//point to trailing quote instead of the head quote;
					if (subIndex != -1)
					{
						subIndex ++;
					}
				}
				else
				{
					subIndex = curLine.IndexOf(' ', preIndex);//find the first ' ' after the item
					if (subIndex == -1)
					{
						subIndex = curLine.LastIndexOf(',');
					}
				}
				if (subIndex == -1)
				{
					return false;
				}
				strValue = curLine.Substring(preIndex, subIndex - preIndex);
				if (strValue[0] == '"' && strValue[strValue.Length - 1] == '"')
				{
					strValue = strValue.Substring(1, strValue.Length - 2);
				}
				return true;
			}
			return false;
		}

		/// <summary>
		/// Parses one MODULE ... END_MODULE block, asks storage which profile family the catalog
		/// number belongs to, defines the module, and returns its tags in tagArray as flat (name,
		/// type) pairs. Storage returns templates of the form "nameFormat typeFormat [ALIAS]": the
		/// name is filled with the module name, or with the parent plus slot or node address, and
		/// ALIAS becomes a '!' prefix. Failures add (module, reason or catalog number) pairs to
		/// failedModules, and MODULE_ERR.IGNORE returns true with no tags.
		/// </summary>
		private bool ImportModuleDefine(StreamReader sr, string curLine, out ArrayList tagArray, ArrayList failedModules)
		{
			string strParent = null;
			string catalogNumber = null;
			string connection = null;
			string revision = null;
			string commMethod = null;
			string primCxnInputSize = null;
			string primCxnOutputSize = null;
			string secCxnInputSize = null;
			string chassisSize = null;
			string slot = null;
			string nodeAddress = null;
			string productCode = null;
			tagArray =  null;
			if(curLine.IndexOf("MODULE ") != 0)
			{
				return false;
			}
			// The module name is the second space-separated token of the header, and $NoName is
			// accepted without the name check.
			string[] ModuleDef = curLine.Split(' ');
			string moduleName = ModuleDef[1];
			if (moduleName != "$NoName" && !DriverStorage.IsValidEditName(moduleName))
			{
				return false;
			}
			//when more than one rack share same moduleName in .L5K file, this is the parent of the rack 
			ReadItem(curLine, "Parent := ", out strParent);
			while ((curLine = sr.ReadLine()) != null)
			{
				curLine = curLine.Trim();
				// Each attribute keeps its first occurrence, and each line fills at most one
				// attribute before the loop moves on.
				if (strParent == null && ReadItem(curLine, "Parent := ", out strParent))
				{
					continue;
				}
				if (catalogNumber == null && ReadItem(curLine, "CatalogNumber := ", out catalogNumber))
				{
					continue;
				}
				if (revision == null && ReadItem(curLine, "Major := ", out revision))
				{
					continue;
				}
				if (productCode == null && ReadItem(curLine, "ProductCode := ", out productCode))
				{
					continue;
				}
				if (commMethod == null && ReadItem(curLine, "CommMethod := ", out commMethod))
				{
					continue;
				}
				// CONNECTION has no ":="; its value is the connection name that follows the
				// keyword.
				if (connection == null && ReadItem(curLine, "CONNECTION " , out connection))
				{
					continue;
				}
				if (chassisSize == null && ReadItem(curLine, "ChassisSize := ",out chassisSize))
				{
					continue;
				}
				if (slot == null && ReadItem(curLine, "Slot := ", out slot))
				{
					continue;
				}
				if (primCxnInputSize == null && ReadItem(curLine, "PrimCxnInputSize := ", out primCxnInputSize))
				{
					continue;
				}
				if (primCxnOutputSize == null && ReadItem(curLine, "PrimCxnOutputSize := ", out primCxnOutputSize))
				{
					continue;
				}
				if(secCxnInputSize == null && ReadItem(curLine, "SecCxnInputSize := ", out secCxnInputSize))
				{
					continue;
				}
				if(nodeAddress == null && ReadItem(curLine, "NodeAddress := ", out nodeAddress))
				{
					continue;
				}
				// When no CommMethod attribute has been seen, it can come from an ExtendedProp
				// value: the text after the ConfigID tag up to the next '<'.
				if(commMethod == null)
				{
					int preIndex = curLine.IndexOf("ExtendedProp := [[[___<public><ConfigID>");
					if (preIndex != -1)
					{
						string subCurMethod = curLine.Substring(preIndex + "ExtendedProp := [[[___<public><ConfigID>".Length);
						preIndex = subCurMethod.IndexOf('<');
						if (preIndex != -1)
						{
							commMethod = subCurMethod.Substring(0, preIndex);
							continue;
						}
					}
				}
				// END_MODULE ends the block and leaves the reader just after it.
				if(curLine.IndexOf("END_MODULE") == 0)
				{
					break;
				}
			}
			// A catalog number and a parent are both required; a module missing either is reported
			// with a reason in place of a catalog number.
			if (catalogNumber == null)
			{
				failedModules.Add(moduleName);
				failedModules.Add("Unknown Module");
				return false;
			}
			if (strParent == null)
			{
				failedModules.Add(moduleName);
				failedModules.Add("Parent undefined");
				return false;
			}
			// A parent that is a key in RackList was registered by an earlier local-rack module,
			// and this sends the module down the rack-slot branch below.
			bool bIsRack = m_DriverStorage.RackList.ContainsKey(strParent);
			bool bHaveRev;
			bool bIgnoreConnAttr;
			bool bHaveConm;
			bool bHaveRack;
			bool bHaveDNet;
			bool bHaveGeneric;
			bool bHaveRIO;
			// The revision-specific profile queries are used only when the catalog has revisions
			// and a Major value was read; otherwise the catalog-only overloads answer. A generic
			// profile always ignores the connection attribute.
			if ((bHaveRev = m_DriverStorage.ModuleHaveRevision(catalogNumber)) && revision != null)
			{
				bIgnoreConnAttr = m_DriverStorage.ModuleIgnoreConn(catalogNumber, revision);
				bHaveConm = m_DriverStorage.ModuleHaveConm(catalogNumber, revision);
				m_DriverStorage.ModuleHaveVDT(catalogNumber, revision);
				bHaveRack = m_DriverStorage.ModuleHaveRack(catalogNumber, revision);
				bHaveDNet = m_DriverStorage.ModuleHaveDNet(catalogNumber, revision);
				bHaveGeneric = m_DriverStorage.ModuleHaveGeneric(catalogNumber, revision);
                bHaveRIO = m_DriverStorage.ModuleHaveRIO(catalogNumber, revision);
				if (bHaveGeneric)
				{
					bIgnoreConnAttr = true;
				}
			}
			else
			{
				bIgnoreConnAttr = m_DriverStorage.ModuleIgnoreConn(catalogNumber);
				bHaveConm = m_DriverStorage.ModuleHaveConm(catalogNumber);
				m_DriverStorage.ModuleHaveVDT(catalogNumber);
				bHaveRack = m_DriverStorage.ModuleHaveRack(catalogNumber);
				bHaveDNet = m_DriverStorage.ModuleHaveDNet(catalogNumber);
				bHaveGeneric = m_DriverStorage.ModuleHaveGeneric(catalogNumber);
				bHaveRIO = m_DriverStorage.ModuleHaveRIO(catalogNumber);
				if (bHaveGeneric)
				{
					bIgnoreConnAttr = true;
				}
			}
            if (bHaveDNet)
            {
                connection = commMethod; //All IO modules in DNet map to a generic profile
            }

            // When the connection attribute is ignored, CommMethod takes its place and so becomes
            // required.
            if (bIgnoreConnAttr)
            {
                if (commMethod == null)
                {
                    failedModules.Add(moduleName);
                    failedModules.Add("CommMethod not found");
                    return false;
                }
                connection = commMethod;
            }

			// The branches are tried in order, and the first that applies defines the module:
			// remote I/O, module in a known rack, local rack, combined connection and comm method,
			// and finally plain connection.
			if (bHaveRIO)
			{
				if (chassisSize == null)
				{//adaptor
					// An adapter without ChassisSize defines nothing and yields no tags, but still
					// counts as success.
					return true;
				}
				else
				{//create conn
					MODULE_ERR errCode = m_DriverStorage.AddModuleDefine(catalogNumber, revision, productCode, commMethod, true, out tagArray);
					if(errCode != MODULE_ERR.OK)
					{
						if(errCode == MODULE_ERR.FAIL)
						{
							failedModules.Add(moduleName);
							failedModules.Add(catalogNumber);
						}
						tagArray = null;
						if (errCode == MODULE_ERR.IGNORE)
						{
							return true;
						}
						return false;
					}
					ArrayList curTagArray = new ArrayList();
					foreach (string tagItem in tagArray)
					{
						string[] strVDTString = tagItem.Split(' ');
						// Name templates here use only {0}, the module name, and the type comes
						// from AddModuleVDTRIO for the chassis size rather than from the template
						// text.
						string tagName = string.Format(strVDTString[0], moduleName);
						if (strVDTString.Length > 2 && strVDTString[2] == "ALIAS")
						{
							tagName = "!" + tagName;
						}
						curTagArray.Add(tagName);
						string strDataType;
						if(!m_DriverStorage.AddModuleVDTRIO(catalogNumber, revision, strVDTString[1], chassisSize, out strDataType))
						{
							tagArray = null;
							return (errCode == MODULE_ERR.IGNORE) ;
						}
						curTagArray.Add(strDataType);
					}
					tagArray = curTagArray;
					return true;
				}
			}
			if (bIsRack && commMethod != null && connection == null)
			{//create rack 
				MODULE_ERR errCode = m_DriverStorage.AddModuleDefine(catalogNumber, revision, productCode, commMethod, true, out tagArray);
				if(errCode != MODULE_ERR.OK)
				{
					if(errCode == MODULE_ERR.FAIL)
					{
						failedModules.Add(moduleName);
						failedModules.Add(catalogNumber);
					}
					tagArray = null;
					if (errCode == MODULE_ERR.IGNORE)
					{
						return true;
					}
					return false;
				}

				if (slot == null || tagArray == null)
				{//data error
					failedModules.Add(moduleName);
					failedModules.Add(catalogNumber);
					tagArray = null;
					return false;
				}
				// RackList maps a rack name to the catalog number it was registered with, and that
				// catalog's RackInfo supplies the type prefixes.
				string parentModule = (string)m_DriverStorage.RackList[strParent];
				RackInfo rackInfo;
				if (!m_DriverStorage.GetModuleRackInfo(parentModule, out rackInfo))
				{
					failedModules.Add(moduleName);
					failedModules.Add(catalogNumber);
					tagArray = null;
					return false;
				}
				ArrayList curTagArray = new ArrayList();
				foreach (string tagItem in tagArray)
				{
					string[] strVDTString = tagItem.Split(' ');
					if (strVDTString.Length < 2)
					{
						failedModules.Add(moduleName);
						failedModules.Add(catalogNumber);
						tagArray = null;
						return false;
					}
					string tagName = string.Format(strVDTString[0], strParent, slot);
					if(strVDTString.Length > 2 && strVDTString[2] == "ALIAS")
					{
						tagName = "!" + tagName;
					}
					curTagArray.Add(tagName);
					// A name template ending in 'C' takes the configuration prefix, and any other
					// takes the I/O prefix.
					if (strVDTString[0][strVDTString[0].Length - 1] == 'C')
					{
						curTagArray.Add(string.Format(strVDTString[1], rackInfo.ConfigPrefix));
					}
					else
					{
						curTagArray.Add(string.Format(strVDTString[1], rackInfo.IOPrefix));
					}
				}
				tagArray = curTagArray;
				return true;
			}
			if(bHaveRack && chassisSize != null && commMethod != null)
			{//create local rack
			    MODULE_ERR errCode = m_DriverStorage.AddModuleDefine(catalogNumber, revision, productCode, commMethod, true, out tagArray);
				if(errCode != MODULE_ERR.OK)
				{
					if(errCode == MODULE_ERR.FAIL)
					{
						failedModules.Add(moduleName);
						failedModules.Add(catalogNumber);
					}
					tagArray = null;
					if (errCode == MODULE_ERR.IGNORE)
					{
						return true;
					}
					return false;
				}
				ArrayList curTagArray = new ArrayList();
				foreach (string tagItem in tagArray)
				{
					string[] strVDTString = tagItem.Split(' ');
					string tagName = string.Format(strVDTString[0], moduleName);
					if (strVDTString.Length > 2 && strVDTString[2] == "ALIAS")
					{
						tagName = "!" + tagName;
					}
					curTagArray.Add(tagName);
					string strDataType;
					if(!m_DriverStorage.AddModuleVDTRack(catalogNumber, revision, strVDTString[1], chassisSize, out strDataType))
					{
						tagArray = null;
						return false;
					}
					curTagArray.Add(strDataType);						
				}
				tagArray = curTagArray;
				// Registering the rack sends later modules whose Parent is this name down the
				// rack-slot branch.
				m_DriverStorage.RackList[moduleName] = catalogNumber;
				return true; //If was a rack, it is now defined as a module!
			}
			if(bHaveConm)
			{
				if (connection == null || commMethod == null)
				{
					return false;
				}
			    string strExtraRackless = connection;
                connection = connection + " " + commMethod; //<Connection> + <CommMethod>
				// The combined "connection commMethod" define is tried first; on any error the
				// connection alone is tried, and the module is reported only when both attempts
				// fail.
				MODULE_ERR errCode = m_DriverStorage.AddModuleDefine(catalogNumber, revision, productCode, connection, false,out tagArray);
				if(errCode != MODULE_ERR.OK)
				{//combined define failed, re-try only the connection, return only fail if both attempt fail.
					errCode = m_DriverStorage.AddModuleDefine(catalogNumber, revision, productCode, strExtraRackless, true,  out tagArray);
					if(errCode != MODULE_ERR.OK)
					{
						if(errCode == MODULE_ERR.FAIL)
						{
							failedModules.Add(moduleName);
							failedModules.Add(catalogNumber);
						}
						tagArray = null;
						if (errCode == MODULE_ERR.IGNORE)
						{
							return true;
						}
						return false;
					}
				}
			}
			else
			{//rackless or part from rack
				// On FAIL with the connection the comm method is tried next, while IGNORE or any
				// other error skips that retry.
				MODULE_ERR errCode = m_DriverStorage.AddModuleDefine(catalogNumber, revision, productCode, connection, true, out tagArray);
				if (errCode != MODULE_ERR.OK)
				{
					if (errCode == MODULE_ERR.FAIL)
					{
					    if (commMethod != null)
					    {//connection attribute didn't work, try comm method
					         errCode = m_DriverStorage.AddModuleDefine(catalogNumber, revision, productCode, commMethod, true, out tagArray);
					         if (errCode == MODULE_ERR.FAIL)
					         {
					             failedModules.Add(moduleName);
					             failedModules.Add(catalogNumber);
					         }
					    }
					    else
					    {
					         failedModules.Add(moduleName);
					         failedModules.Add(catalogNumber);
					    } 
					}
					if (errCode != MODULE_ERR.OK)
					{
						tagArray = null;
						if (errCode == MODULE_ERR.IGNORE)
						{
							return true;
						}
						return false;
					}
				}
			}
			// Maps the templates to (name, type) pairs. Name templates without {1} use the module
			// name; those with {1} take the parent plus slot, or the parent plus node address when
			// no slot was read, and fail when neither was read.
			if (tagArray != null)
			{//if can update tag with module info
				if (strParent ==null)
				{
					failedModules.Add(moduleName);
					failedModules.Add(catalogNumber);
					tagArray = null;
					return false;
				}
				ArrayList curTagArray = new ArrayList();
				foreach (string tagItem in tagArray)
				{
					string[] strVDTString = tagItem.Split(' ');
					if(strVDTString[0].IndexOf("{1}") == -1)//parent module define
					{
						string tagName = string.Format(strVDTString[0], moduleName);
						if(strVDTString.Length > 2 && strVDTString[2] == "ALIAS")
						{
							tagName = "!" + tagName;
						}
						curTagArray.Add(tagName);
					}
					else
					{
						if (slot != null)
						{
							string tagName = string.Format(strVDTString[0], strParent, slot);
							if(strVDTString.Length > 2 && strVDTString[2] == "ALIAS")
							{
								tagName = "!" + tagName;
							}
							curTagArray.Add(tagName);
						}
						else if(nodeAddress !=null)
						{
							string tagName = string.Format(strVDTString[0], strParent, nodeAddress);
							if(strVDTString.Length > 2 && strVDTString[2] == "ALIAS")
							{
								tagName = "!" + tagName;
							}
							curTagArray.Add(tagName);
						}
						else
						{
							failedModules.Add(moduleName);
							failedModules.Add(catalogNumber);
							tagArray = null;
							return false;
						}
					}
					if ((bHaveDNet || bHaveGeneric) && strVDTString[1].IndexOf("{0}") != -1)
					{// DeviceNet and/or generic modules
                        switch (strVDTString[0][strVDTString[0].Length - 1])
                        {
                            case 'I':
                                if (primCxnInputSize == null || !m_DriverStorage.AddModuleVDTByte(catalogNumber, revision, strVDTString[1], int.Parse(primCxnInputSize)))
                                {
                                    failedModules.Add(moduleName);
                                    failedModules.Add(catalogNumber);
                                    tagArray = null;
                                    return false;
                                }
                                curTagArray.Add(string.Format(strVDTString[1], int.Parse(primCxnInputSize)));
                                break;
                            case 'O':
                                if (primCxnOutputSize == null || !m_DriverStorage.AddModuleVDTByte(catalogNumber, revision, strVDTString[1], int.Parse(primCxnOutputSize)))
                                {
                                    failedModules.Add(moduleName);
                                    failedModules.Add(catalogNumber);
                                    tagArray = null;
                                    return false;
                                }
                                curTagArray.Add(string.Format(strVDTString[1], int.Parse(primCxnOutputSize)));
                                break;
                            case 'S':
                                if (secCxnInputSize == null || !m_DriverStorage.AddModuleVDTByte(catalogNumber, revision, strVDTString[1], int.Parse(secCxnInputSize)))
                                {
                                    failedModules.Add(moduleName);
                                    failedModules.Add(catalogNumber);
                                    tagArray = null;
                                    return false;
                                }
                                curTagArray.Add(string.Format(strVDTString[1], int.Parse(secCxnInputSize)));
                                break;
                            default:
                                break;
                        }
					}
					else
					{
						curTagArray.Add(strVDTString[1]);
					}
				}
				tagArray = curTagArray;
			}
			return true;
		}

        /// <summary>
        /// Four type names are treated as internal during L5K imports: data types with these names
        /// stay deferred and are never added, and tags of these types fail.
        /// </summary>
        private bool CheckInternalDTName(string strDTName)
        {
            if (strDTName == "LINT_D" || strDTName == "LINT_TC" || strDTName == "STRING_LEGACY" || strDTName == "MESSAGE_LEGACY")
            {
                return true;
            }
            return false;
        }
	}
}
