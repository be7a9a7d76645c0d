/*
 * Checks that GetPKData fills each requested name with the matching question's answer and leaves
 * unmatched names alone. The answers come from a line created from window set 7, over the brand
 * that a private helper of CallConfiguratorTests builds.
 */
using System;
using System.IO;
using System.Reflection;
using TormeVex;
using TormeVex.NameValue;
using Xunit;

namespace ZALDETIA.CallOldParadigm.Tests
{
    public class GetPKDataTests
    {
        [Fact]
        public void TheAnswersOfASavedLineAreReadByQuestionName()
        {
            string folder = Path.Combine(Path.GetTempPath(), "callconfigurator" + Guid.NewGuid().ToString("N")) + Path.DirectorySeparatorChar;
            Directory.CreateDirectory(folder);
            string pkRoot = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PK101");
            try
            {
                // The helper is private and static, so it is reached by reflection on
                // CallConfiguratorTests.
                CallConfigurator callConfigurator = (CallConfigurator)typeof(CallConfiguratorTests).GetMethod("ConfiguratorOverABrand", BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, new object[] { folder, pkRoot });
                CallConfiguratorNewParams parameters = new CallConfiguratorNewParams { LineItemMaster = new TormeVex.Quotation.clsLineItemMaster(), WindowSetID = 7 };
                Assert.True(callConfigurator.NewLineItemMasterFromWindowSetID(parameters), parameters.ErrorMessage);

                // The line's window answers its colour question (backend name COLOR) with the default; a name no question has keeps its value.
                NameGuidValueList data = callConfigurator.GetPKData(parameters.LineItemMaster, new NameGuidValueList { new NameGuidValue(Guid.Empty, "COLOR", ""), new NameGuidValue(Guid.Empty, "SIZE", "none") });
                // Results keep the request order: index 0 is COLOR, whose empty value becomes
                // WHITE, and index 1 is SIZE.
                Assert.Equal("WHITE", data[0].Value);
                Assert.Equal("none", data[1].Value);
            }
            finally
            {
                // Pools are cleared so that no pooled SQLite connection keeps a database file open
                // during deletion.
                System.Data.SQLite.SQLiteConnection.ClearAllPools();
                Directory.Delete(folder, true);
                if (Directory.Exists(pkRoot)) Directory.Delete(pkRoot, true);
            }
        }
    }
}
