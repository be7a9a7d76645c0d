/*
 * Checks how EditItem handles special-order lines for a manufacturer's user. InClientFolder builds
 * an application object over a temporary client folder whose local store has empty Configurators
 * and Versions tables. It uses a server data access that reports every quote unlocked and drops
 * special-order-opened updates, runs the test, and then removes the folder. The first fact expects
 * OK in the review to count as an edit that selects the line. The second approves the two
 * special-order lines of a quote working with engineering one at a time and expects the status to
 * return to Work only after the last.
 */
using System;
using System.IO;
using System.Windows.Forms;
using TormeVex;
using TormeVex.Brands;
using TormeVex.Quotation;
using WeltaRia.ProgrammingPoints;
using Xunit;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.ApplicationObject;
using ZALDETIA.IDataAccess;
using ZALDETIA.LocalDataAccess;
using ZALDETIA.User;

namespace ZALDETIA.UpdatePK.Tests
{
    public class SpecialOrderReviewTests
    {
        // The server's data access with its quote unlocked and nothing to record.
        private class UnlockedServer : ZALDETIA.RemoteDataAccessSQL.RemoteDataAccessSQL
        {
            /// <summary>
            /// Every quote ID reads as not locked, and the special-order-opened update is ignored,
            /// so EditItem goes on without a server.
            /// </summary>
            public override LockReason QuoteLocked(Guid quoteID) { return LockReason.NotLocked; }
            public override void UpdateSpecialOrderOpened(Guid lineItemID, bool status) { }
        }

        /// <summary>Runs the test in a client folder whose local store has no PK versions, as a manufacturer's user.</summary>
        private static void InClientFolder(Action<clsApplicationObject> test)
        {
            string folder = Path.Combine(Path.GetTempPath(), "updatepk" + Guid.NewGuid().ToString("N")) + Path.DirectorySeparatorChar;
            Directory.CreateDirectory(folder);
            try
            {
                // An empty settings element leaves every setting at its default.
                File.WriteAllText(Path.Combine(folder, clsApplicationConfiguration.IPConfigFileName), "<config><settings /></config>");
                clsApplicationObject appObject = new clsApplicationObject
                {
                    User = new clsUser { Manufacturer = true },
                    AppConfig = new clsApplicationConfiguration(folder),
                    LocalDataAccess = new clsDataAccess(BrandDatabaseType.SqlLite, folder + "BrabeRen.db3", folder, Guid.Empty, new LocalDataAccessConfiguration(), new CacheOptions()),
                    RemoteDataAccessSQL = new UnlockedServer()
                };
                // LocalDataAccess is cast back to clsDataAccess to reach GetDBConnection.
                using (System.Data.Common.DbConnection connection = ((clsDataAccess)appObject.LocalDataAccess).GetDBConnection())
                using (System.Data.Common.DbCommand command = connection.CreateCommand())
                {
                    command.CommandText = "CREATE TABLE IF NOT EXISTS Configurators (ConfiguratorID TEXT, ConfiguratorType INT, ConfiguratorName TEXT, AssemblyName TEXT, ClassName TEXT);" +
                        "CREATE TABLE IF NOT EXISTS Versions (VersionID TEXT, ConfiguratorID TEXT, PKVersion INT, IncrementalPKType INT, WorkingPath TEXT);";
                    command.ExecuteNonQuery();
                }
                test(appObject);
            }
            finally
            {
                System.Data.SQLite.SQLiteConnection.ClearAllPools();
                Directory.Delete(folder, true);
            }
        }

        private static clsLineItemMaster SpecialOrderLine(int number, bool approved)
        {
            // The last engineering time is set earlier than the quote's engineering date in the
            // second fact.
            clsLineItemMaster line = new clsLineItemMaster(number) { Quantity = 1, LastEngineeringTime = new DateTime(2024, 1, 5) };
            // SpecialOrderUnit marks the single item as a special order, and approved sets its
            // SpecialOrderApproval.
            line.LineItems.Add(new clsLineItem { Quantity = 1, SpecialOrderUnit = true, SpecialOrderApproval = approved, ConfiguratorType = ConfiguratorTypes.WindowAndDoor });
            return line;
        }

        [Fact]
        public void AManufacturersReviewOfASpecialOrderLine_AppliedWithOK_IsReportedAsAnEdit()
        {
            InClientFolder(appObject =>
            {
                clsLineItemMaster line = SpecialOrderLine(1, false);
                clsQuotation quote = new clsQuotation { QuotationID = Guid.NewGuid(), Status = QuoteStatus.Work };
                quote.LineItemMasters.Add(line);
                bool edited = false;
                EditItemSharedResults results = null;

                // Every dialog is answered OK without ticking anything, and the edit must still
                // report success.
                MessageBoxCloser.Answer(() => edited = new EditItemShared(appObject, new ProgrammingPoints(), null)
                    .EditItem(quote, line, null, DateTime.Now, false, 0, false, false, false, false, out results), dialog => DialogResult.OK);

                Assert.True(edited);
                // The reviewed line is the one to select afterwards.
                Assert.Equal(line.LineItemMasterID, results.LineToSelect);
            });
        }

        [Fact]
        public void AQuoteWithEngineering_IsWorkedOnAgainOnceTheReviewApprovesItsLastSpecialOrderLine()
        {
            InClientFolder(appObject =>
            {
                clsQuotation quote = new clsQuotation { QuotationID = Guid.NewGuid(), Status = QuoteStatus.WorkingWithEngineering, EngineeringDate = new DateTime(2024, 1, 10) };
                quote.LineItemMasters.AddRange(new[] { SpecialOrderLine(1, false), SpecialOrderLine(2, false) });
                // The lines are reviewed second first. The status check at the start of each pass
                // shows that approving the first of them does not yet end the engineering status.
                foreach (clsLineItemMaster line in new[] { quote.LineItemMasters[1], quote.LineItemMasters[0] })
                {
                    Assert.Equal(QuoteStatus.WorkingWithEngineering, quote.Status);
                    // The review's Approved ticked, then OK.
                    MessageBoxCloser.Answer(() => new EditItemShared(appObject, new ProgrammingPoints(), null)
                        .EditItem(quote, line, null, DateTime.Now, false, 0, false, false, false, false, out EditItemSharedResults results), dialog =>
                        {
                            // Every check box on the review form is ticked before its accept
                            // button is clicked. OK is then returned as the dialog's result.
                            foreach (Control control in dialog.Controls)
                                if (control is CheckBox)
                                    ((CheckBox)control).Checked = true;
                            ((Button)dialog.AcceptButton).PerformClick();
                            return DialogResult.OK;
                        });
                }
                // Only after both lines are approved is the quote back in Work.
                Assert.Equal(QuoteStatus.Work, quote.Status);
            });
        }
    }
}
