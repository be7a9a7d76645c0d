/*
 * Tests BomHelpers on zipped BOM XML. CompareDataBOM counts flat BOMs (Multi="false", items under
 * groups) as equal when they hold the same name and value items in any order. It counts
 * multi-level BOMs (Multi="true") as equal when they hold the same assemblies and parts in any
 * order, and IsMultiLevelBom recognises the latter.
 */
using TormeVex;
using Xunit;

namespace ZALDETIA.PKTesting.Tests
{
    public class BomHelpersTests
    {
        private static byte[] FlatBom(params string[] items)
        {
            // A flat BOM with one "Frame" group holding the given items, zipped with the
            // one-argument ZipData.
            return Zip.ZipData("<BOM><LineItemBOMs><LineItemBOM Multi=\"false\"><CommonBOMGroups><Group><Name Value=\"Frame\"/><BomItems>" +
                string.Concat(items) + "</BomItems></Group></CommonBOMGroups></LineItemBOM></LineItemBOMs></BOM>");
        }

        private static string Item(string name, string value)
        {
            return "<Item><Name Value=\"" + name + "\"/><Value Value=\"" + value + "\"/></Item>";
        }

        [Fact]
        public void FlatBomsCompareByContentWhateverTheItemOrder()
        {
            Assert.True(BomHelpers.CompareDataBOM(FlatBom(Item("Head", "2"), Item("Sill", "1")), FlatBom(Item("Sill", "1"), Item("Head", "2"))));
            // Changing one value, Head from 2 to 3, is enough to make them differ.
            Assert.False(BomHelpers.CompareDataBOM(FlatBom(Item("Head", "2"), Item("Sill", "1")), FlatBom(Item("Sill", "1"), Item("Head", "3"))));
        }

        private static byte[] MultiLevelBom(params string[] assemblies)
        {
            return Zip.ZipData("<BOM><LineItemBOMs><LineItemBOM Multi=\"true\"><CommonBOMS><BOMGroup>" + string.Concat(assemblies) +
                "</BOMGroup></CommonBOMS></LineItemBOM></LineItemBOMs></BOM>");
        }

        private static string Assembly(string name, string partID, string quantity)
        {
            // Each assembly is one MultilevelBom holding one part, written out by its own
            // GetSerialization.
            return new MultilevelBom(name, 1) { Parts = new MultilevelBomPartList { new MultilevelBomPart(partID, double.Parse(quantity)) } }.GetSerialization();
        }

        [Fact]
        public void MultiLevelBomsCompareTheirAssembliesAndParts()
        {
            Assert.True(BomHelpers.IsMultiLevelBom(MultiLevelBom(Assembly("Sash", "S1", "2"))));
            Assert.True(BomHelpers.CompareDataBOM(MultiLevelBom(Assembly("Sash", "S1", "2"), Assembly("Frame", "F1", "1")),
                MultiLevelBom(Assembly("Frame", "F1", "1"), Assembly("Sash", "S1", "2"))));
            // The same assembly and part with quantity 2 against 3 compare as different.
            Assert.False(BomHelpers.CompareDataBOM(MultiLevelBom(Assembly("Sash", "S1", "2")), MultiLevelBom(Assembly("Sash", "S1", "3"))));
        }
    }
}
