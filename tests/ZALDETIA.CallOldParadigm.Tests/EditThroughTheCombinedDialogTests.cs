/*
 * Checks that a user whose security turns on the combined product-selection and DEC dialog can
 * edit a line, and that the edit session finishes it. A private helper of CallConfiguratorTests
 * builds a configurator over a temporary local database and a brand under PK101, and that
 * configurator creates the line from window set 7. A Tree table is added to the brand database,
 * and a second configurator built for the user then edits the line, with OK returned for whatever
 * form is shown. Both temporary folders are removed whatever the outcome.
 */
using System;
using System.Data.Common;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using TormeVex;
using TormeVex.Brands;
using TormeVex.Quotation;
using Xunit;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.LocalDataAccess;

namespace ZALDETIA.CallOldParadigm.Tests
{
    public class EditThroughTheCombinedDialogTests
    {
        [Fact]
        public void ALineEditedInTheCombinedProductSelectionAndDECDialogIsFinishedByItsSession()
        {
            // The trailing separator matters because the local database path is later built as
            // folder + "BrabeRen.db3" by plain concatenation; the GUID in the name keeps runs
            // apart.
            string folder = Path.Combine(Path.GetTempPath(), "callconfigurator" + Guid.NewGuid().ToString("N")) + Path.DirectorySeparatorChar;
            Directory.CreateDirectory(folder);
            string pkRoot = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PK101");
            try
            {
                // The helper is non-public and static, so it is reached by reflection; if it is
                // renamed, GetMethod returns null and Invoke throws.
                CallConfigurator callConfigurator = (CallConfigurator)typeof(CallConfiguratorTests).GetMethod("ConfiguratorOverABrand", BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, new object[] { folder, pkRoot });
                CallConfiguratorNewParams parameters = new CallConfiguratorNewParams { LineItemMaster = new clsLineItemMaster(), WindowSetID = 7 };
                Assert.True(callConfigurator.NewLineItemMasterFromWindowSetID(parameters), parameters.ErrorMessage);

                // The brand's product tree, which the session offers: the window set's node.
                using (var brand = new System.Data.SQLite.SQLiteConnection("Data Source=" + Path.Combine(pkRoot, "pk101", "ParadigmPlus.db3")))
                using (var command = brand.CreateCommand())
                {
                    brand.Open();
                    // Node 3, under parent 0, is named Double Hung, which is the first part of the
                    // description asserted at the end.
                    command.CommandText = "CREATE TABLE Tree (ID int, Parent int, Name text, TreeOrder int, Icon blob); INSERT INTO Tree VALUES (3, 0, 'Double Hung', 1, NULL)";
                    command.ExecuteNonQuery();
                }

                // A user whose security has the configurator edit in its combined dialog.
                clsDataAccess localData = new clsDataAccess(BrandDatabaseType.SqlLite, folder + "BrabeRen.db3", folder, Guid.Empty, new LocalDataAccessConfiguration(), new CacheOptions());
                ConfiguratorStruct version;
                using (DbConnection connection = localData.GetDBConnection())
                using (DbCommand command = connection.CreateCommand())
                {
                    command.CommandText = "SELECT ConfiguratorID FROM Configurators";
                    // ExecuteScalar gives the first column of the first row, so this takes the
                    // first configurator row's id and expects it stored as text.
                    version = localData.GetNewestVersion(new Guid((string)command.ExecuteScalar()));
                }
                ZALDETIA.User.clsUser user = new ZALDETIA.User.clsUser { SecurityXML = "<Security><UseCombinedProductSelectionAndDEC Value=\"1\" /></Security>" };
                CallConfigurator uxConfigurator = new CallConfigurator(version, user, localData, null, Guid.Empty, null, null);
                CallConfiguratorEditParams edit = new CallConfiguratorEditParams { LineItemMaster = parameters.LineItemMaster };
                bool result = false;
                // The configurator's edit flow opens its combined dialog over an edit session; Finish ends it.
                MessageBoxCloser.Answer(() => result = uxConfigurator.CallConfiguratorEditLineItemMaster(edit), f => DialogResult.OK);
                Assert.True(result);
                // No answer is changed in the dialog, so the colour stays White.
                Assert.Equal("Double Hung, White", edit.LineItemMaster.LineItems[0].Description);
            }
            finally
            {
                // Pooled SQLite connections can keep the database files open; clearing the pools
                // first lets the folders be deleted.
                System.Data.SQLite.SQLiteConnection.ClearAllPools();
                Directory.Delete(folder, true);
                if (Directory.Exists(pkRoot)) Directory.Delete(pkRoot, true);
            }
        }
    }
}
