/*
 * Checks EditItemShared.CopyItem on a line whose ConfiguratorID has no row in a newly created,
 * empty local SQLite store. Both facts share CopyWithoutTheConfigurator. It builds a temporary
 * client folder with an empty settings config and the Configurators and Versions tables, lets the
 * caller adjust the line before it joins a one-line quote, runs the copy, and passes the quote,
 * line, result flag, error text and results to a check. The first fact expects a refusal with a
 * message and an untouched quote. The second expects the line's assessment configuration to come
 * through the attempt unchanged.
 */
using System;
using System.Data.Common;
using System.IO;
using TormeVex;
using TormeVex.Brands;
using TormeVex.Quotation;
using WeltaRia.ProgrammingPoints;
using Xunit;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.ApplicationObject;
using ZALDETIA.LocalDataAccess;
using ZALDETIA.User;

namespace ZALDETIA.UpdatePK.Tests
{
    public class CopyLineTests
    {
        [Fact]
        public void ACopyWhoseConfiguratorIsNotOnThisMachine_AddsNothingAndSaysWhy()
        {
            // With no preparation, the copy should fail: the quote should still hold exactly the
            // original instance, and the results should list no added line.
            CopyWithoutTheConfigurator(null, (quote, line, copied, error, results) =>
            {
                Assert.False(copied);
                Assert.Equal("Can't find the configurator entry for this line item.", error);
                Assert.Same(line, Assert.Single(quote.LineItemMasters));
                Assert.Empty(results.AddedLines);
            });
        }

        [Fact]
        public void ACopyOutsideTheAssessmentView_LeavesTheCopiedLinesAssessmentConfiguration()
        {
            // The line gets a unit configuration and a separate assessment configuration before
            // the copy. The check then reads only the assessment value, which must be the one set
            // here.
            CopyWithoutTheConfigurator(line =>
            {
                line.UnitConfiguration = "<unit />";
                line.TouchQuote.AssessmentUnitConfiguration = "<assessment />";
            }, (quote, line, copied, error, results) => Assert.Equal("<assessment />", line.TouchQuote.AssessmentUnitConfiguration));
        }

        private static void CopyWithoutTheConfigurator(Action<clsLineItemMaster> prepare, Action<clsQuotation, clsLineItemMaster, bool, string, EditItemSharedResults> check)
        {
            // A GUID-named folder under the temp path keeps runs from sharing a database. The
            // trailing separator is needed because the database path below is built by plain
            // concatenation with folder.
            string folder = Path.Combine(Path.GetTempPath(), "updatepk" + Guid.NewGuid().ToString("N")) + Path.DirectorySeparatorChar;
            Directory.CreateDirectory(folder);
            try
            {
                File.WriteAllText(Path.Combine(folder, clsApplicationConfiguration.IPConfigFileName), "<config><settings /></config>");
                clsDataAccess localData = new clsDataAccess(BrandDatabaseType.SqlLite, folder + "BrabeRen.db3", folder, Guid.Empty, new LocalDataAccessConfiguration(), new CacheOptions());
                using (DbConnection connection = localData.GetDBConnection())
                using (DbCommand command = connection.CreateCommand())
                {
                    // Both tables are created empty, so the lookup for the line's new random
                    // ConfiguratorID finds no row, and that is what makes the copy fail.
                    command.CommandText = "CREATE TABLE IF NOT EXISTS Configurators (ConfiguratorID TEXT, ConfiguratorType INT, ConfiguratorName TEXT, AssemblyName TEXT, ClassName TEXT);" +
                        "CREATE TABLE IF NOT EXISTS Versions (VersionID TEXT, ConfiguratorID TEXT, PKVersion INT, IncrementalPKType INT, WorkingPath TEXT);";
                    command.ExecuteNonQuery();
                }
                clsApplicationObject appObject = new clsApplicationObject { User = new clsUser(), AppConfig = new clsApplicationConfiguration(folder), LocalDataAccess = localData };
                // The ConfiguratorID is a fresh GUID that appears in no table.
                clsLineItemMaster line = new clsLineItemMaster(1) { Quantity = 1, ConfiguratorID = Guid.NewGuid() };
                line.LineItems.Add(new clsLineItem { Quantity = 1, ConfiguratorType = ConfiguratorTypes.WindowAndDoor });
                // prepare runs before the line is added to the quote, so its changes are already
                // in place when CopyItem sees the line.
                prepare?.Invoke(line);
                clsQuotation quote = new clsQuotation { QuotationID = Guid.NewGuid(), Status = QuoteStatus.Work };
                quote.LineItemMasters.Add(line);
                Guid newID = Guid.Empty;
                string error = string.Empty;

                // newID and error are passed by ref, and the check reads error after the call;
                // results comes back through the out parameter.
                bool copied = new EditItemShared(appObject, new ProgrammingPoints(), null)
                    .CopyItem(quote, line, false, false, ref newID, false, -1, ref error, false, 0, false, out EditItemSharedResults results);

                check(quote, line, copied, error, results);
            }
            finally
            {
                // Clearing the SQLite pools releases pooled connections to the database file
                // before the folder holding it is deleted.
                System.Data.SQLite.SQLiteConnection.ClearAllPools();
                Directory.Delete(folder, true);
            }
        }
    }
}
