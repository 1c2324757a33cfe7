/*
 * Checks the DriverStorage rules the importer relies on, calling the storage directly without a
 * parser. Most tests start from WithTags, which defines one structured type and three tags, then
 * resolve aliases, replace types or delete tags; names, array types and the embedded module
 * catalog are checked on their own.
 */
using System.Collections;
using System.Linq;
using Xunit;

namespace CYTANOR.Tests
{
    /// <summary>The storage's rules the imports rest on.</summary>
    public class StorageTests
    {
        /// <summary>
        /// Tag order is P1 in scope 0 (index 0), Words (1) and P1 in scope 2 (2); the same name in
        /// two scopes gives two distinct keys.
        /// </summary>
        static DriverStorage WithTags()
        {
            DriverStorage storage = new DriverStorage();
            Assert.Equal(DATATYPE_ERR.OK, storage.AddDataType(new ArrayList { "Pump", "Speed", "REAL", "Hours", "DINT[3]" }));
            Add(storage, 0, "P1", "Pump");
            Add(storage, 0, "Words", "INT[4,2]");
            Add(storage, 2, "P1", "DINT");
            return storage;
        }

        static void Add(DriverStorage storage, ushort scope, string name, string type)
        {
            // ParseDataTypeArray strips the dimensions and fills NameWithArray, then
            // ConfirmDataType finds the bare type's index, narrowed to the ushort TagEntry keeps.
            TagEntry tag = new TagEntry { Name = name, ScopeIndex = scope };
            Assert.True(tag.ParseDataTypeArray(type, out string subType));
            Assert.True(storage.ConfirmDataType(subType, out uint index));
            tag.DataType = (ushort)index;
            storage.AddTag(tag);
        }

        /// <summary>
        /// Traced: "P1.Hours[2].31" goes Pump, then DINT with dimension 3, the one index clears it,
        /// and bit 31 is below 32, giving BOOL; "Words[1]" gives one index for two dimensions;
        /// "P1.Hours.1" follows a member while a dimension is open; REAL has no bits; scope 1 has
        /// no P1 so the controller's is used, while scope 2's DINT P1 hides the controller's Pump.
        /// </summary>
        [Theory]
        [InlineData("P1", 0, "Pump")]
        [InlineData("P1.Speed", 0, "REAL")]
        [InlineData("P1.Hours", 0, "DINT[3]")]
        [InlineData("P1.Hours[2]", 0, "DINT")]
        [InlineData("P1.Hours[2].31", 0, "BOOL")]
        [InlineData("Words", 0, "INT[4,2]")]
        [InlineData("Words[1,1].15", 0, "BOOL")]
        [InlineData("P1", 2, "DINT")]
        [InlineData("P1.7", 2, "BOOL")]
        [InlineData("P1.Speed", 1, "REAL")]
        [InlineData("P1.Speed.3", 0, null)]
        [InlineData("P1.Hours.1", 0, null)]
        [InlineData("Words[1]", 0, null)]
        [InlineData("P1.Flow", 0, null)]
        [InlineData("P2", 0, null)]
        public void AliasesResolveInTheirScopeThenInTheController(string baseTag, int scope, string expected)
        {
            // The out value stays null on failure, so a null expected value pairs with false.
            Assert.Equal(expected != null, WithTags().GetDataTypeForAlias(baseTag, (ushort)scope, out string type));
            Assert.Equal(expected, type);
        }

        [Fact]
        public void ATypeIsReplacedWhereItStandsAndWaitsForUnknownMemberTypes()
        {
            DriverStorage storage = WithTags();
            Assert.True(storage.ConfirmDataType("Pump", out uint before));
            // Drive is unknown, so the call fails and Pump keeps its two members; the next
            // replacement keeps Pump's index and takes the text after '!' as comment.
            Assert.Equal(DATATYPE_ERR.ERR_SUB_DT, storage.AddDataType(new ArrayList { "Pump", "Motor", "Drive" }));
            Assert.Equal(2, storage.GetDataType("Pump").SubItems.Count);
            Assert.Equal(DATATYPE_ERR.OK, storage.AddDataType(new ArrayList { "Pump!Replaced", "Speed", "LINT" }));
            Assert.True(storage.ConfirmDataType("Pump", out uint after));
            Assert.Equal(before, after);
            Assert.Equal("Replaced", storage.GetDataType((int)after).Comment);
            Assert.Null(storage.GetDataType("Drive"));
            Assert.Null(storage.GetDataType(-1));

            ArrayList replaced = new ArrayList();
            Assert.Equal(DATATYPE_ERR.OK, storage.AddDataType(new ArrayList { "Station", "Main", "Pump" }));
            storage.GetDataTypeNames(out ArrayList old);
            // Station holds Pump, so it joins the list after Pump; only P1 in scope 0 has type
            // Pump, and tags come back as name and scope text pairs.
            storage.CollectRelatedDT(replaced, "Pump", old);
            Assert.Equal(new ArrayList { "Pump", "Station" }, replaced);
            ArrayList tags = new ArrayList();
            storage.GetTagNames(out ArrayList oldTags);
            storage.CollectRelatedTag(tags, replaced, oldTags);
            Assert.Equal(new ArrayList { "P1", "0" }, tags);
        }

        [Fact]
        public void TagsAreKeyedByScopeAndNameAndDeletedByIndex()
        {
            DriverStorage storage = WithTags();
            Assert.Equal(2, storage.GetTagIndex("0002!P1"));
            Assert.Equal(-1, storage.GetTagIndex("0001!P1"));
            // Deleting index 0 rebuilds the key index, moving scope 2's P1 from index 2 to 1.
            storage.DeleteTag(0);
            Assert.Equal(1, storage.GetTagIndex("0002!P1"));
            Assert.Null(storage.GetTag("0000!P1"));
            storage.GetTagNames(out ArrayList names);
            Assert.Equal(new ArrayList { "0000!Words", "0002!P1" }, names);
            new DriverStorage().GetTagNames(out names);
            // A storage without tags gives null, not an empty list.
            Assert.Null(names);
        }

        /// <summary>
        /// With module names allowed each ':' part must still be an edit name or a number, so an
        /// empty part, a leading number or a '.' fails.
        /// </summary>
        [Theory]
        [InlineData("Motor_1", true, true)]
        [InlineData("_Motor", true, true)]
        [InlineData("1Motor", false, false)]
        [InlineData("Motor__1", false, false)]
        [InlineData("Motor_", false, false)]
        [InlineData("Local:1:I", false, true)]
        [InlineData("Rack:2:Data", false, true)]
        [InlineData("Local::I", false, false)]
        [InlineData("1:Local", false, false)]
        [InlineData("Tank.Level", false, false)]
        public void NamesFollowTheIdentifierRules(string name, bool editName, bool moduleName)
        {
            Assert.Equal(editName, DriverStorage.IsValidEditName(name));
            Assert.Equal(editName, DriverStorage.IsValidName(name, false));
            Assert.Equal(moduleName, DriverStorage.IsValidName(name, true));
        }

        /// <summary>
        /// A missing closing bracket or a zero or non-numeric size is rejected after subType
        /// already holds the part before '['; NameWithArray is compared only when parsing succeeds.
        /// </summary>
        [Theory]
        [InlineData("DINT[10]", true, "DINT", "T[10]")]
        [InlineData("REAL[2,3]", true, "REAL", "T[2,3]")]
        [InlineData("Pump", true, "Pump", "T")]
        [InlineData("DINT[0]", false, "DINT", null)]
        [InlineData("DINT[x]", false, "DINT", null)]
        [InlineData("DINT[10", false, "DINT", null)]
        public void ArrayTypesKeepTheirDimensionsForTheName(string type, bool valid, string subType, string nameWithArray)
        {
            TagEntry tag = new TagEntry { Name = "T" };
            Assert.Equal(valid, tag.ParseDataTypeArray(type, out string parsed));
            Assert.Equal(subType, parsed);
            if (valid)
                Assert.Equal(nameWithArray, tag.NameWithArray);
        }

        [Fact]
        public void ModuleLayoutsComeFromTheCatalog()
        {
            DriverStorage storage = new DriverStorage();
            Assert.True(storage.ModuleHaveRack("1756-L61"));
            Assert.True(storage.GetModuleRackInfo("1756-L61", out RackInfo rack));
            Assert.Equal("AB:1756", rack.IOPrefix);
            Assert.False(storage.GetModuleRackInfo("1756-IB16", out rack));
            Assert.True(storage.ModuleHaveGeneric("ETHERNET-MODULE"));
            Assert.False(storage.ModuleHaveRevision("1756-IB16"));

            // 1756-IB16 has no single-revision entry, so revision 3 falls back to the general one;
            // its connection is not listed, so only bAnyConnection's "*" templates let it pass,
            // and FAIL leaves templates null.
            Assert.Equal(MODULE_ERR.OK, storage.AddModuleDefine("1756-IB16", "3", "7", "536870913", true, out ArrayList templates));
            Assert.Equal(new ArrayList { "{0}:{1}:C {0}_DI:C:0", "{0}:{1}:I {0}_DI:I:0" }, templates);
            Assert.NotNull(storage.GetDataType("AB:1756_DI:I:0"));
            Assert.Equal(MODULE_ERR.FAIL, storage.AddModuleDefine("1756-IB16", "3", "7", "536870913", false, out templates));
            Assert.Null(templates);
            Assert.Equal(MODULE_ERR.FAIL, storage.AddModuleDefine("9999-XX", null, null, null, true, out templates));

            // Twelve fills the template's {0} and sizes Data to 12 elements; a template the
            // module's entry lacks gives false.
            Assert.True(storage.AddModuleVDTByte("ETHERNET-MODULE", null, "AB:ETHERNET_MODULE_SINT_{0}Bytes:I:0", 12));
            Assert.Equal(12u, ((SubEntry)storage.GetDataType("AB:ETHERNET_MODULE_SINT_12Bytes:I:0").SubItems[0]).ArrayDim);
            Assert.False(storage.AddModuleVDTByte("ETHERNET-MODULE", null, "AB:UNKNOWN_{0}:I:0", 12));
            Assert.False(storage.AddModuleVDTRack("1756-IB16", null, "AB:ETHERNET_MODULE_SINT_{0}Bytes:I:0", "10", out string type));
        }
    }
}
