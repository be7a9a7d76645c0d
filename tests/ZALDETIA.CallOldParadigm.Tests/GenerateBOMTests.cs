using System;
using System.IO;
using System.Reflection;
using WeltaRia;
using Xunit;

namespace ZALDETIA.CallOldParadigm.Tests
{
    /// <summary>A line's bill of materials through CallConfigurator, over the brand of <see cref="CallConfiguratorTests"/> with a bill of materials library.</summary>
    public class GenerateBOMTests
    {
        [Fact]
        public void TheBOMOfASavedLineListsThePartsOfTheBrandsBOMLibrary()
        {
            // The brand's PK classes load in a domain of their own, so that no other test's brand finds this library; the
            // model stays loaded here, as the other tests compile their brand's classes against the assemblies loaded.
            Assert.NotNull(typeof(AMullWindowGroup).Assembly);
            AppDomain domain = AppDomain.CreateDomain("bom", null, AppDomain.CurrentDomain.SetupInformation);
            try
            {
                domain.DoCallBack(ListsThePartsOfTheBrandsBOMLibrary);
            }
            finally
            {
                AppDomain.Unload(domain);
            }
        }

        private static void ListsThePartsOfTheBrandsBOMLibrary()
        {
            string folder = Path.Combine(Path.GetTempPath(), "callconfigurator" + Guid.NewGuid().ToString("N")) + Path.DirectorySeparatorChar;
            Directory.CreateDirectory(folder);
            string pkRoot = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PK101");
            try
            {
                CallConfigurator callConfigurator = (CallConfigurator)Helper("ConfiguratorOverABrand").Invoke(null, new object[] { folder, pkRoot });
                // The brand's PK library 240: each window's sash in its colour, the common's frame.
                Helper("CompilePK").Invoke(null, new object[] { Path.Combine(pkRoot, "pk101", "library", "PK240.dll"),
                    "namespace WeltaRia.PKLibrary { public class BillOfMaterials : WeltaRia.AVSAPKLibrary { " +
                    "public void CSAfterWindowBOMCalculated(WeltaRia.AWindow window) { TormeVex.MultilevelBom sash = new TormeVex.MultilevelBom(\"Sash\", 2); " +
                    "sash.Parts.Add(new TormeVex.MultilevelBomPart(\"SASH-\" + window.QuestionGroups.FindQuestion(\"COLOR\").CurrentAnswer.BackendName, 2)); window.MultiLevelBOM.Add(sash); } " +
                    "public void CSAfterCommonBOMCalculated(WeltaRia.AVSACommon common) { " +
                    "TormeVex.MultilevelBom frame = new TormeVex.MultilevelBom(\"Frame\", 1); frame.Parts.Add(new TormeVex.MultilevelBomPart(\"FR-100\", 4)); common.MultiLevelBOM.Add(frame); } " +
                    "public void CSAfterBOMCalculated() { } } }" });
                CallConfiguratorNewParams parameters = new CallConfiguratorNewParams { LineItemMaster = new TormeVex.Quotation.clsLineItemMaster(), WindowSetID = 7 };
                Assert.True(callConfigurator.NewLineItemMasterFromWindowSetID(parameters), parameters.ErrorMessage);
                Guid unit = parameters.LineItemMaster.LineItems[0].LineItemID;

                // Asked twice, the bill is made anew each time; each line item's bill is its LineItemBOM, read as GarvaFen's cost export reads it.
                callConfigurator.GenerateBOM(parameters.LineItemMaster);
                TormeVex.MultilevelBomWrapper line = Assert.Single(TormeVex.MultilevelBom.GetMultilevelBillOfMaterialsForLine(callConfigurator.GenerateBOM(parameters.LineItemMaster)));
                Assert.Equal(unit.ToString(), line.LineItemID);
                TormeVex.MultilevelBom frame = (TormeVex.MultilevelBom)Assert.Single(line.CommonAssemblies);
                Assert.Equal(("Frame", "FR-100", 4d), (frame.Name, ((TormeVex.MultilevelBomPart)frame.Parts[0]).ID, ((TormeVex.MultilevelBomPart)frame.Parts[0]).Value));
                TormeVex.MultilevelBom sash = (TormeVex.MultilevelBom)Assert.Single(Assert.Single(line.WindowAssemblies));
                Assert.Equal(("Sash", 2d, "SASH-WHITE"), (sash.Name, sash.Value, ((TormeVex.MultilevelBomPart)sash.Parts[0]).ID));
            }
            finally
            {
                System.Data.SQLite.SQLiteConnection.ClearAllPools();
                Directory.Delete(folder, true);
                if (Directory.Exists(pkRoot)) Directory.Delete(pkRoot, true);
            }
        }

        private static MethodInfo Helper(string name)
        {
            return typeof(CallConfiguratorTests).GetMethod(name, BindingFlags.NonPublic | BindingFlags.Static);
        }
    }
}
