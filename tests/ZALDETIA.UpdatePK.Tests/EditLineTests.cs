/*
 * Runs EditItemShared.EditItem against a temporary client folder whose local SQLite store
 * registers one WindowAndDoor configurator at PK version 5. Programming points intercept the edit.
 * The first fact, with ForceUpdatePKUponLIModification on, counts the dialogs an edit raises to
 * see when the user is asked to update a line's PK, across product-group dates, an older line
 * version and brand-level versions. The second fact checks which items of an edited line stay
 * taxable. Each fact creates and seeds its tables through parameters, and in a finally block
 * clears the SQLite pools before deleting the folder.
 */
using System;
using System.Data.Common;
using System.IO;
using System.Windows.Forms;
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
    public class EditLineTests
    {
        // The customer's programming point that edits lines itself: no configurator is started.
        private class EditsLinesItself : ProgrammingPoints
        {
            public override void InsteadOfLineItemEdit(InsteadOfLineItemEditParameter parameter)
            {
                parameter.InterceptedLineItemEdit = true;
            }
        }

        // The same, and the line it edited changed.
        private class ChangesLinesItself : ProgrammingPoints
        {
            public override void InsteadOfLineItemEdit(InsteadOfLineItemEditParameter parameter)
            {
                parameter.InterceptedLineItemEdit = true;
                // Unlike EditsLinesItself, this also reports that the intercepted edit changed the
                // line. The taxable fact uses it so the edit's handling of a changed line takes
                // place.
                parameter.LineItemChanged = true;
            }
        }

        [Fact]
        public void WithProductGroupDates_AnEditDoesNotAskToUpdateThePKOfAUseableLineOnTheLatestPK()
        {
            // The trailing separator is needed because the database path is built by concatenating
            // the file name onto folder.
            string folder = Path.Combine(Path.GetTempPath(), "updatepk" + Guid.NewGuid().ToString("N")) + Path.DirectorySeparatorChar;
            Directory.CreateDirectory(folder);
            try
            {
                // Both settings are on for the first two checks. The file is rewritten later
                // without UseProductGroupDates.
                File.WriteAllText(Path.Combine(folder, clsApplicationConfiguration.IPConfigFileName),
                    "<config><settings ForceUpdatePKUponLIModification=\"true\" UseProductGroupDates=\"true\" /></config>");
                clsDataAccess localData = new clsDataAccess(BrandDatabaseType.SqlLite, folder + "BrabeRen.db3", folder, Guid.Empty, new LocalDataAccessConfiguration(), new CacheOptions());
                Guid configuratorID = Guid.NewGuid();
                using (DbConnection connection = localData.GetDBConnection())
                using (DbCommand command = connection.CreateCommand())
                {
                    // The Versions row makes 5 the newest PK installed for this configurator.
                    // BrandVersions starts empty and is filled only for the last check.
                    command.CommandText = "CREATE TABLE IF NOT EXISTS Configurators (ConfiguratorID TEXT, ConfiguratorType INT, ConfiguratorName TEXT, AssemblyName TEXT, ClassName TEXT);" +
                        "CREATE TABLE IF NOT EXISTS Versions (VersionID TEXT, ConfiguratorID TEXT, PKVersion INT, IncrementalPKType INT, WorkingPath TEXT);" +
                        "CREATE TABLE IF NOT EXISTS BrandVersions (ConfiguratorType INT, PKVersion INT, BrandID INT, BrandPKVersion INT);" +
                        "INSERT INTO Configurators VALUES (@Configurator, @Type, 'PK', '', '');" +
                        "INSERT INTO Versions VALUES (@Version, @Configurator, 5, 0, '');";
                    DBFactory.AddParameterGuid(command, "@Configurator", configuratorID, DataProviderType.SQLite);
                    DBFactory.AddParameterInt32(command, "@Type", (int)ConfiguratorTypes.WindowAndDoor);
                    DBFactory.AddParameterGuid(command, "@Version", Guid.NewGuid(), DataProviderType.SQLite);
                    command.ExecuteNonQuery();
                }
                clsApplicationObject appObject = new clsApplicationObject { User = new clsUser(), AppConfig = new clsApplicationConfiguration(folder), LocalDataAccess = localData };
                EditItemShared editor = new EditItemShared(appObject, new EditsLinesItself(), null);
                clsQuotation quote = new clsQuotation { QuotationID = Guid.NewGuid(), Status = QuoteStatus.Work };

                // The questions the edit of a line on the latest PK asks.
                Func<Action<clsLineItemMaster>, int> questions = change =>
                {
                    clsLineItemMaster line = new clsLineItemMaster(1) { Quantity = 1, ConfiguratorID = configuratorID, ProductKnowledgeVer = 5 };
                    line.LineItems.Add(new clsLineItem { Quantity = 1, ConfiguratorType = ConfiguratorTypes.WindowAndDoor });
                    change(line);
                    // Clearing first keeps one line in the quote across calls, since the same
                    // quote is reused.
                    quote.LineItemMasters.Clear();
                    quote.LineItemMasters.Add(line);
                    return MessageBoxCloser.Answer(() => editor.EditItem(quote, line, null, DateTime.Now, false, -1, false, false, false, false, out EditItemSharedResults results),
                        box => DialogResult.Cancel).Count;
                };

                // A line already on PK 5 raises no dialog.
                Assert.Equal(0, questions(line => { }));
                // A line on an older PK than the newest installed (5) is asked through its version, not its dates.
                Assert.Equal(1, questions(line => { line.ProductKnowledgeVer = 4; line.UseablePermission = UseablePermissions.e_ProductGroupFilter; }));

                // A line of a brand that PK 5 left at its PK 4 (BrandVersions) is on its brand's latest: nothing is asked.
                File.WriteAllText(Path.Combine(folder, clsApplicationConfiguration.IPConfigFileName), "<config><settings ForceUpdatePKUponLIModification=\"true\" /></config>");
                appObject.AppConfig = new clsApplicationConfiguration(folder);
                using (DbConnection connection = localData.GetDBConnection())
                using (DbCommand command = connection.CreateCommand())
                {
                    // The row maps WindowAndDoor at PK 5 to brand 7 at that brand's PK 4.
                    command.CommandText = "INSERT INTO BrandVersions VALUES (@Type, 5, 7, 4);";
                    DBFactory.AddParameterInt32(command, "@Type", (int)ConfiguratorTypes.WindowAndDoor);
                    command.ExecuteNonQuery();
                }
                // A brand 7 line on PK 4 matches its brand's latest through that row, so no dialog
                // is raised even though 4 is below 5.
                Assert.Equal(0, questions(line => { line.ProductKnowledgeVer = 4; line.BrandID = 7; }));
            }
            finally
            {
                System.Data.SQLite.SQLiteConnection.ClearAllPools();
                Directory.Delete(folder, true);
            }
        }

        [Fact]
        public void AnEditedLineKeepsTheTaxableFlagItsUserLocked()
        {
            string folder = Path.Combine(Path.GetTempPath(), "updatepk" + Guid.NewGuid().ToString("N")) + Path.DirectorySeparatorChar;
            Directory.CreateDirectory(folder);
            try
            {
                File.WriteAllText(Path.Combine(folder, clsApplicationConfiguration.IPConfigFileName), "<config><settings /></config>");
                clsDataAccess localData = new clsDataAccess(BrandDatabaseType.SqlLite, folder + "BrabeRen.db3", folder, Guid.Empty, new LocalDataAccessConfiguration(), new CacheOptions());
                Guid configuratorID = Guid.NewGuid();
                using (DbConnection connection = localData.GetDBConnection())
                using (DbCommand command = connection.CreateCommand())
                {
                    // The same store as the first fact, without BrandVersions, and with the line
                    // on PK 5 so no PK update comes into play.
                    command.CommandText = "CREATE TABLE IF NOT EXISTS Configurators (ConfiguratorID TEXT, ConfiguratorType INT, ConfiguratorName TEXT, AssemblyName TEXT, ClassName TEXT);" +
                        "CREATE TABLE IF NOT EXISTS Versions (VersionID TEXT, ConfiguratorID TEXT, PKVersion INT, IncrementalPKType INT, WorkingPath TEXT);" +
                        "INSERT INTO Configurators VALUES (@Configurator, @Type, 'PK', '', '');" +
                        "INSERT INTO Versions VALUES (@Version, @Configurator, 5, 0, '');";
                    DBFactory.AddParameterGuid(command, "@Configurator", configuratorID, DataProviderType.SQLite);
                    DBFactory.AddParameterInt32(command, "@Type", (int)ConfiguratorTypes.WindowAndDoor);
                    DBFactory.AddParameterGuid(command, "@Version", Guid.NewGuid(), DataProviderType.SQLite);
                    command.ExecuteNonQuery();
                }
                clsApplicationObject appObject = new clsApplicationObject { User = new clsUser(), AppConfig = new clsApplicationConfiguration(folder), LocalDataAccess = localData };
                // The quote has no tax rate: a line item is not taxed by default, but the one whose user locked it taxed stays taxed.
                clsQuotation quote = new clsQuotation { QuotationID = Guid.NewGuid(), Status = QuoteStatus.Work };
                clsLineItemMaster line = new clsLineItemMaster(1) { Quantity = 1, ConfiguratorID = configuratorID, ProductKnowledgeVer = 5 };
                // The first item is taxable and locked by the user. The second is taxable but not
                // locked.
                line.LineItems.Add(new clsLineItem { Quantity = 1, ConfiguratorType = ConfiguratorTypes.WindowAndDoor, CustomerIsTaxable = true, CustomerTaxableLocked = true });
                line.LineItems.Add(new clsLineItem { Quantity = 1, ConfiguratorType = ConfiguratorTypes.WindowAndDoor, CustomerIsTaxable = true });
                quote.LineItemMasters.Add(line);

                // Any dialog is cancelled. ChangesLinesItself makes the edit count as a change to
                // the line.
                MessageBoxCloser.Answer(() => new EditItemShared(appObject, new ChangesLinesItself(), null)
                    .EditItem(quote, line, null, DateTime.Now, false, -1, false, false, false, false, out EditItemSharedResults results), box => DialogResult.Cancel);

                Assert.True(line.LineItems[0].CustomerIsTaxable);
                // The unlocked item loses its taxable flag because the quote has no tax rate.
                Assert.False(line.LineItems[1].CustomerIsTaxable);
            }
            finally
            {
                System.Data.SQLite.SQLiteConnection.ClearAllPools();
                Directory.Delete(folder, true);
            }
        }
    }
}
