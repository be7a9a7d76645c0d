/*
 * Checks that a CallConfigurator with RemoteMode set looks for its brands on the server path. Over
 * the brand built by ConfiguratorOverABrand, making a line from window set 7 must throw an
 * ArgumentException raised beneath GetBrandsFromRemoteDatabase.
 */
using System;
using System.IO;
using System.Reflection;
using Xunit;

namespace ZALDETIA.CallOldParadigm.Tests
{
    public class RemoteModeTests
    {
        [Fact]
        public void AConfiguratorStartedInRemoteModeReadsTheServersDataNotTheLocalBrandDatabase()
        {
            string folder = Path.Combine(Path.GetTempPath(), "callconfigurator" + Guid.NewGuid().ToString("N")) + Path.DirectorySeparatorChar;
            Directory.CreateDirectory(folder);
            string pkRoot = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PK101");
            try
            {
                CallConfigurator callConfigurator = (CallConfigurator)typeof(CallConfiguratorTests).GetMethod("ConfiguratorOverABrand", BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, new object[] { folder, pkRoot });
                // As the stock unit update starts it: on the server's data.
                callConfigurator.RemoteMode = true;
                CallConfiguratorNewParams parameters = new CallConfiguratorNewParams { LineItemMaster = new TormeVex.Quotation.clsLineItemMaster(), WindowSetID = 7 };
                // The configurator reads its brands from the server's database (no connection string is set here), not the version's brand database.
                ArgumentException error = Assert.Throws<ArgumentException>(() => callConfigurator.NewLineItemMasterFromWindowSetID(parameters));
                // The stack trace, not the message, shows where the failure arose, so the test is
                // bound to that method's name.
                Assert.Contains("GetBrandsFromRemoteDatabase", error.StackTrace);
            }
            finally
            {
                // Releasing the pooled connections lets the folder's database files be deleted.
                System.Data.SQLite.SQLiteConnection.ClearAllPools();
                Directory.Delete(folder, true);
                if (Directory.Exists(pkRoot)) Directory.Delete(pkRoot, true);
            }
        }
    }
}
