using System;
using System.Data.Common;
using System.IO;
using System.Reflection;
using TormeVex;
using TormeVex.Brands;
using TormeVex.NameValue;
using Xunit;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.LocalDataAccess;

namespace ZALDETIA.CallOldParadigm.Tests
{
    public class VersionLocalDataAccessTypeTests
    {
        [Fact]
        public void ALineIsEditedOnItsOwnVersionsLocalDatabaseTypeNotTheCallersVersions()
        {
            string folder = Path.Combine(Path.GetTempPath(), "callconfigurator" + Guid.NewGuid().ToString("N")) + Path.DirectorySeparatorChar;
            Directory.CreateDirectory(folder);
            string pkRoot = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PK101");
            try
            {
                // A line made on the brand's PK 101, whose version reads its local database (OLEDB).
                CallConfigurator newest = (CallConfigurator)typeof(CallConfiguratorTests).GetMethod("ConfiguratorOverABrand", BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, new object[] { folder, pkRoot });
                CallConfiguratorNewParams parameters = new CallConfiguratorNewParams { LineItemMaster = new TormeVex.Quotation.clsLineItemMaster(), WindowSetID = 7 };
                Assert.True(newest.NewLineItemMasterFromWindowSetID(parameters), parameters.ErrorMessage);
                TormeVex.Quotation.clsLineItemMaster line = parameters.LineItemMaster;

                // The caller runs an older installed version, of the data access type no longer supported (ADONET).
                clsDataAccess localData = new clsDataAccess(BrandDatabaseType.SqlLite, folder + "BrabeRen.db3", folder, Guid.Empty, new LocalDataAccessConfiguration(), new CacheOptions());
                Guid oldVersion = Guid.NewGuid();
                using (DbConnection connection = localData.GetDBConnection())
                using (DbCommand command = connection.CreateCommand())
                {
                    command.CommandText = "INSERT INTO Versions SELECT '" + oldVersion + "', ConfiguratorID, 100, IncrementalPKType, 'PK100', " + (int)WeltaRia.LocalDataAccessTypes.ADONET + ", CompiledPKDLLType FROM Versions";
                    command.ExecuteNonQuery();
                }
                CallConfigurator older = new CallConfigurator(localData.GetVersionInfo(oldVersion), null, localData, null, Guid.Empty, null, null);

                // The line's own version (101) is set up with its own database type and its answer changes.
                NameGuidValueList answers = new NameGuidValueList { new NameGuidValue(Guid.Empty, "COLOR", "BLACK") };
                Assert.True(older.SetPKData(ref line, answers));
                Assert.Equal("Double Hung, Black", line.LineItems[0].Description);
            }
            finally
            {
                System.Data.SQLite.SQLiteConnection.ClearAllPools();
                Directory.Delete(folder, true);
                if (Directory.Exists(pkRoot)) Directory.Delete(pkRoot, true);
            }
        }
    }
}
