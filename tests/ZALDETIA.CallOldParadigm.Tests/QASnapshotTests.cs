/*
 * Checks that a QA snapshot of a line's questions and answers, fed back after an answer changes,
 * reports that change as a difference. A brand is built in a temp folder through
 * CallConfiguratorTests' non-public ConfiguratorOverABrand, its versions are set to the
 * incremental PK type, and a CallConfigurator is made over the newest version. A line from window
 * set 7 is snapshotted by UpdatePKToLatest, its COLOR is set to BLACK through SetPKData, and it
 * goes through UpdatePKToLatest again with the snapshot as input. The finally block removes the
 * temp folder and PK101 whether the test passes or not.
 */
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
    public class QASnapshotTests
    {
        [Fact]
        public void AnAnswerChangedSinceASnapshotIsReportedFromTheConfiguratorsOwnAppDomain()
        {
            // A fresh folder per run, with the GUID in N form (32 hex digits); the trailing
            // separator lets later paths be built by plain concatenation, as in folder +
            // "BrabeRen.db3".
            string folder = Path.Combine(Path.GetTempPath(), "callconfigurator" + Guid.NewGuid().ToString("N")) + Path.DirectorySeparatorChar;
            Directory.CreateDirectory(folder);
            string pkRoot = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PK101");
            try
            {
                // The brand of the in-domain tests, its version incremental, which takes a domain of its own.
                typeof(CallConfiguratorTests).GetMethod("ConfiguratorOverABrand", BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, new object[] { folder, pkRoot });
                clsDataAccess localData = new clsDataAccess(BrandDatabaseType.SqlLite, folder + "BrabeRen.db3", folder, Guid.Empty, new LocalDataAccessConfiguration(), new CacheOptions());
                using (DbConnection connection = localData.GetDBConnection())
                using (DbCommand command = connection.CreateCommand())
                {
                    // There is no WHERE clause, so every row in Versions takes the incremental
                    // type before the newest version is read.
                    command.CommandText = "UPDATE Versions SET IncrementalPKType = @IncrementalPKType";
                    ((System.Data.SQLite.SQLiteCommand)command).Parameters.AddWithValue("@IncrementalPKType", (int)IncrementalPKTypes.Incremental);
                    command.ExecuteNonQuery();
                    // The same command is reused; ExecuteScalar returns the first configurator's
                    // ID, which is stored as text, hence the string cast before new Guid.
                    command.CommandText = "SELECT ConfiguratorID FROM Configurators";
                    ConfiguratorStruct version = localData.GetNewestVersion(new Guid((string)command.ExecuteScalar()));
                    // File.Copy without overwrite throws if the DLL is already in PK101, so each
                    // run depends on the previous one having deleted that folder.
                    File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "WeltaRia.Client.dll"), Path.Combine(pkRoot, "WeltaRia.Client.dll"));
                    CallConfigurator callConfigurator = new CallConfigurator(version, null, localData, null, Guid.Empty, null, null);
                    CallConfiguratorNewParams parameters = new CallConfiguratorNewParams { LineItemMaster = new TormeVex.Quotation.clsLineItemMaster(), WindowSetID = 7 };
                    Assert.True(callConfigurator.NewLineItemMasterFromWindowSetID(parameters), parameters.ErrorMessage);
                    TormeVex.Quotation.clsLineItemMaster line = parameters.LineItemMaster;

                    // The line's questions and answers as they stand, then its colour changed.
                    CallConfiguratorUpdatePKToLatestParams snapshot = new CallConfiguratorUpdatePKToLatestParams { LineItemMaster = line, IgnoreChangedPKData = true, CalculateQASnapshot = true };
                    callConfigurator.UpdatePKToLatest(snapshot, false);
                    Assert.False(string.IsNullOrEmpty(snapshot.OutputQASnapshotSerialized));
                    // The line is read back from the parameters so that SetPKData works on the
                    // line UpdatePKToLatest left there.
                    line = snapshot.LineItemMaster;
                    Assert.True(callConfigurator.SetPKData(ref line, new NameGuidValueList { new NameGuidValue(Guid.Empty, "COLOR", "BLACK") }));

                    // Compared with the snapshot, the changed answer comes back across the domain.
                    CallConfiguratorUpdatePKToLatestParams compare = new CallConfiguratorUpdatePKToLatestParams { LineItemMaster = line, IgnoreChangedPKData = true, CalculateQASnapshot = true, InputQASnapshotSerialized = snapshot.OutputQASnapshotSerialized };
                    callConfigurator.UpdatePKToLatest(compare, false);
                    Assert.NotNull(compare.OutputQADifferences);
                    Assert.Contains(compare.OutputQADifferences, difference => difference.QuestionDisplayName == "Color" && difference.AnswerDisplayName == "Black" && difference.PreviousAnswerDisplayName == "White");
                }
            }
            finally
            {
                // Pooled SQLite connections are released first, so none still holds a database
                // file when the folder is deleted.
                System.Data.SQLite.SQLiteConnection.ClearAllPools();
                Directory.Delete(folder, true);
                if (Directory.Exists(pkRoot)) Directory.Delete(pkRoot, true);
            }
        }
    }
}
