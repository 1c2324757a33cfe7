/*
 * Runs the importer end to end: every test builds fresh DriverStorage objects, feeds files through
 * new ParserEngine instances and checks the result only through the storage's lookups. Variants of
 * Plant.L5K are made by editing its text and writing it to a temporary file, so each case differs
 * from the known-good file by one change.
 */
using System;
using System.Collections;
using System.IO;
using System.Linq;
using Xunit;

namespace CYTANOR.Tests
{
    /// <summary>The importer's jobs through ParserEngine with a DriverStorage, on the example's Plant.L5K.</summary>
    public class ImportTests
    {
        /// <summary>
        /// Plant.L5K has to sit beside the test assembly.
        /// </summary>
        static readonly string Plant = Path.Combine(Path.GetDirectoryName(typeof(ImportTests).Assembly.Location), "Plant.L5K");

        /// <summary>
        /// Each file gets its own ParserEngine but all share one storage, so later files import
        /// over earlier ones; a false import fails the test at once.
        /// </summary>
        static DriverStorage Import(params string[] files)
        {
            DriverStorage storage = new DriverStorage();
            foreach (string file in files)
                Assert.True(new ParserEngine(storage).ImportFile(file));
            return storage;
        }

        /// <summary>
        /// Builds the storage key, e.g. scope 1 and "Step" give "0001!Step"; for a missing tag
        /// GetTag returns null and this line throws.
        /// </summary>
        static string TypeOf(DriverStorage storage, ushort scope, string name) => storage.GetDataType(storage.GetTag(scope.ToString("X4") + "!" + name).DataType).Name;

        /// <summary>
        /// The extension defaults to .L5K because ImportFile rejects others, as the failure test
        /// shows.
        /// </summary>
        static string Write(string text, string extension = ".L5K")
        {
            string file = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + extension);
            File.WriteAllText(file, text);
            return file;
        }

        [Fact]
        public void ImportsTypesModulesTagsAliasesCommentsAndScopes()
        {
            DriverStorage storage = Import(Plant);
            Assert.Equal("Plant", storage.Name);
            Assert.Equal(17, storage.PLCVersion);

            DataTypeEntry tank = storage.GetDataType("Tank");
            Assert.Equal("A \"tank\"", tank.Comment);
            Assert.Equal(new[] { "Level", "Inlet", "Counts", "Full" }, tank.SubItems.Cast<SubEntry>().Select(m => m.Name));
            Assert.Equal("Fill level\nin percent", ((SubEntry)tank.SubItems[0]).Comment);
            Assert.Equal("Valve", storage.GetDataType((int)((SubEntry)tank.SubItems[1]).DataType).Name);
            Assert.Equal(4u, ((SubEntry)tank.SubItems[2]).ArrayDim);
            Assert.Equal(new[] { "EnableIn", "Target", "Out" }, storage.GetDataType("Ramp").SubItems.Cast<SubEntry>().Select(m => m.Name));

            Assert.Equal("AB:1756_DI:I:0", TypeOf(storage, 0, "Local:1:I"));
            Assert.Equal("AB:ETHERNET_MODULE_SINT_8Bytes:I:0", TypeOf(storage, 0, "Scale1:I"));
            // The generic module's input type is sized by its byte count: eight bytes give a Data
            // member of eight elements.
            Assert.Equal(8u, ((SubEntry)storage.GetDataType("AB:ETHERNET_MODULE_SINT_8Bytes:I:0").SubItems[0]).ArrayDim);

            TagEntry counts = storage.GetTag("0000!Counts");
            Assert.Equal("Counts[10]", counts.NameWithArray);
            Assert.False(counts.IsAlias);
            // Tag comments come as "!Top" and the description, then the member from COMMENT.LEVEL
            // with its text, newlines kept.
            Assert.Equal(new ArrayList { "!Top", "Main \"tank\"", "LEVEL", "Level\nsensor" }, storage.GetTag("0000!Tank1").Comment);
            Assert.Equal("DINT", TypeOf(storage, 1, "Step"));

            Assert.True(storage.GetTag("0000!InletOpen").IsAlias);
            Assert.Equal("BOOL", TypeOf(storage, 0, "InletOpen"));
            Assert.Equal("Valve", TypeOf(storage, 0, "Inlet"));
            Assert.Equal("BOOL", TypeOf(storage, 0, "Start"));
            Assert.Equal(new ArrayList { "!Top", "Start \"button\"" }, storage.GetTag("0000!Start").Comment);
            Assert.Equal("REAL", TypeOf(storage, 1, "LocalLevel"));
            Assert.Equal("Tank", TypeOf(storage, 1, "TankCopy"));

            // The single program scope is MainProgram, which is why program tags such as Step are
            // looked up with scope 1.
            Assert.Equal(1, storage.ScopeCount);
            Assert.Equal(new ArrayList { "MainProgram" }, ((Scope)storage.ScopeList[0]).Names);
            Assert.Equal("1756-L61", storage.RackList["Local"]);
        }

        [Fact]
        public void ImportingTheSameFileAgainLeavesNoDuplicates()
        {
            DriverStorage once = Import(Plant);
            DriverStorage twice = Import(Plant, Plant);
            once.GetDataTypeNames(out ArrayList onceTypes);
            twice.GetDataTypeNames(out ArrayList twiceTypes);
            // Types, tags and scopes keep their counts on a second import of the same file, so a
            // repeated import adds no entries.
            Assert.Equal(onceTypes, twiceTypes);
            Assert.Equal(once.TagCount, twice.TagCount);
            Assert.Equal(once.ScopeCount, twice.ScopeCount);
            Assert.Equal(((Scope)once.ScopeList[0]).Names, ((Scope)twice.ScopeList[0]).Names);
        }

        [Fact]
        public void OtherExtensionsAndFilesThatBreakOffGiveFalse()
        {
            DriverStorage storage = new DriverStorage();
            ParserEngine parser = new ParserEngine(storage);
            // A .txt extension, a file cut off inside a statement, one cut off before the tag
            // comment, and an extensionless path all give false.
            Assert.False(parser.ImportFile(Write(File.ReadAllText(Plant), ".txt")));
            string text = File.ReadAllText(Plant);
            Assert.False(parser.ImportFile(Write(text.Substring(0, text.IndexOf("Radix := Float);")))));
            Assert.False(parser.ImportFile(Write(text.Substring(0, text.IndexOf("COMMENT.LEVEL")))));
            Assert.False(new ParserEngine(new DriverStorage()).ImportFile(Path.Combine(Path.GetTempPath(), "Plant")));
        }

        [Fact]
        public void AStatementOverSeveralLinesOrWithItsEndMarkInADescriptionIsReadWhole()
        {
            // Inserts a statement over two lines whose name the edit rules reject (double
            // underscore) and a description holding ';'; the bad tag is dropped while T2, T1 and
            // Ramp1 after it still import, so each statement is read to its real end.
            string text = File.ReadAllText(Plant).Replace("\t\tT1 : TIMER", "\t\tBad__Counts : DINT[12] := [0,0,0,0,0,0,\n\t\t0,0,0,0,0,0];\n"
                + "\t\tT2 : DINT (Description := \"a;b\") := 0;\n\t\tT1 : TIMER");
            DriverStorage storage = Import(Write(text));
            Assert.Null(storage.GetTag("0000!Bad__Counts"));
            Assert.Equal(new ArrayList { "!Top", "a;b" }, storage.GetTag("0000!T2").Comment);
            Assert.Equal("TIMER", TypeOf(storage, 0, "T1"));
            Assert.Equal("Ramp", TypeOf(storage, 0, "Ramp1"));
        }

        [Theory]
        [InlineData("12.00", 13)]
        [InlineData("14.01", 15)]
        [InlineData("16.03", 16)]
        [InlineData("20.01", 19)]
        public void TheFirstFileSetsThePlcVersionWithin13To19AndTheName(string version, int expected)
        {
            string text = File.ReadAllText(Plant);
            string first = Write(text.Replace("v17.01", "v" + version));
            // The edited file comes first, so its version and random file name remain after
            // Plant.L5K is imported on top; the rows show 12.00 raised to 13 and 20.01 lowered to
            // 19.
            DriverStorage storage = Import(first, Plant);
            Assert.Equal(expected, storage.PLCVersion);
            Assert.Equal(Path.GetFileNameWithoutExtension(first), storage.Name);
        }
    }
}
