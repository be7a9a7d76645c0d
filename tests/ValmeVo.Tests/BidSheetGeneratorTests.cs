/*
 * Tests BidSheetGenerator.GetClient against a SQLite database in a fresh temp folder. MakeClients
 * creates the database file, inserts the clients Mine and Other, and links the user to Mine. It
 * also writes an icon and a configuration file that names that icon. The tests cover a user linked
 * to one client, a user linked to none, and a manufacturer who picks a client in a modal search
 * dialog. MessageBoxCloser answers that dialog by filling its text box and list. Each test clears
 * the connection pools before deleting the folder.
 */
using System;
using System.Data.Common;
using System.Data.SQLite;
using System.IO;
using System.Linq;
using TormeVex.Brands;
using Xunit;
using ZALDETIA.ApplicationObject;
using ZALDETIA.LocalDataAccess;
using ZALDETIA.User;

namespace ValmeVo.Tests
{
    /// <summary>The bid sheet's client: a user with one client gets it without the search, one with none gets no bid sheet, a manufacturer picks it in the search.</summary>
    public class BidSheetGeneratorTests
    {
        /// <summary>A local database in a new folder holding the clients Mine (the user's) and Other.</summary>
        private static clsDataAccess MakeClients(string folder, Guid user, Guid mine, Guid other)
        {
            // folder ends in a directory separator, so plain concatenation builds paths inside it.
            Directory.CreateDirectory(folder);
            string file = folder + "BrabeRen.db3";
            // Opening a connection and closing it at once leaves a database file at that path
            // before clsDataAccess is pointed at it.
            using (SQLiteConnection create = new SQLiteConnection(DBFactory.GetConnectionString(BrandDatabaseType.SqlLite, file, null)))
            {
                create.Open();
            }
            var access = new clsDataAccess(BrandDatabaseType.SqlLite, file, folder, Guid.NewGuid(), null, null);
            using (DbConnection conn = access.GetDBConnection())
            {
                // The three statements share one command shape, and each binds all three
                // parameters whether or not its SQL names them. Only the last statement links the
                // user, and only to Mine.
                foreach (string sql in new[] {
                    "INSERT INTO Clients (ClientID, ClientName) VALUES (@Mine, 'Mine')",
                    "INSERT INTO Clients (ClientID, ClientName) VALUES (@Other, 'Other')",
                    "INSERT INTO UsersToClients VALUES (@User, @Mine)" })
                {
                    // The cast relies on clsDataAccess handing out a SQLiteConnection for the
                    // SqlLite database type.
                    using (var insert = new SQLiteCommand(sql, (SQLiteConnection)conn))
                    {
                        insert.Parameters.AddWithValue("@Mine", mine);
                        insert.Parameters.AddWithValue("@Other", other);
                        insert.Parameters.AddWithValue("@User", user);
                        insert.ExecuteNonQuery();
                    }
                }
            }
            // ApplicationIcon in the configuration points at a real icon file in the folder; the
            // second test rewrites the configuration without that setting.
            using (var icon = File.Create(folder + "app.ico"))
                System.Drawing.SystemIcons.Application.Save(icon);
            File.WriteAllText(folder + ZALDETIA.ApplicationConfiguration.clsApplicationConfiguration.IPConfigFileName, "<config><settings ApplicationIcon=\"" + folder + "app.ico\" /></config>");
            return access;
        }

        [Fact]
        public void GetClient_TakesTheOnlyClientOfAUserWhoIsNoManufacturerAndTheClientAManufacturerPicks()
        {
            // A GUID-named folder keeps each run's database and configuration apart from other
            // runs.
            string folder = Path.Combine(Path.GetTempPath(), "valmevo" + Guid.NewGuid().ToString("N")) + Path.DirectorySeparatorChar;
            Guid user = Guid.NewGuid(), mine = Guid.NewGuid(), other = Guid.NewGuid();
            try
            {
                var access = MakeClients(folder, user, mine, other);
                // AppConfig is not set yet; it is loaded only before the manufacturer case below.
                var appObject = new clsApplicationObject { LocalDataAccess = access, User = new clsUser { UserID = user } };

                // A user who is not a manufacturer and is linked to exactly one client gets that
                // client's ID.
                Assert.Equal(mine, BidSheetGenerator.GetClient(appObject, null));

                appObject.User = new clsUser { UserID = Guid.NewGuid() };
                // A new user with no linked client gets Guid.Empty.
                Assert.Equal(Guid.Empty, BidSheetGenerator.GetClient(appObject, null));

                // A manufacturer picks the client in the search, where * stands for any text, as in the other client searches.
                appObject.AppConfig = new ZALDETIA.ApplicationConfiguration.clsApplicationConfiguration(folder);
                appObject.User = new clsUser { UserID = user, Manufacturer = true };
                Guid picked = Guid.Empty;
                int listed = 0;
                // Answer is given the GetClient call to run and a callback that receives the
                // dialog the call opens; the callback's return value is the result the dialog
                // closes with.
                MessageBoxCloser.Answer(() => picked = BidSheetGenerator.GetClient(appObject, null), dialog =>
                {
                    // o*er matches Other but not Mine, so the list should hold exactly one entry.
                    dialog.Controls.OfType<System.Windows.Forms.TextBox>().Single().Text = "o*er";
                    System.Windows.Forms.ListBox list = dialog.Controls.OfType<System.Windows.Forms.ListBox>().Single();
                    listed = list.Items.Count;
                    // Selecting only when something is listed keeps an empty list from throwing
                    // inside the callback, so the count assertion reports the failure instead.
                    if (listed > 0)
                        list.SelectedIndex = 0;
                    return System.Windows.Forms.DialogResult.OK;
                });
                Assert.Equal(1, listed);
                Assert.Equal(other, picked);
            }
            finally
            {
                // Pooled connections can keep the database file open, so the pools are cleared
                // before the folder is deleted.
                SQLiteConnection.ClearAllPools();
                Directory.Delete(folder, true);
            }
        }

        [Fact]
        public void GetClient_AManufacturerPicksTheClientWhenNoIconIsSet()
        {
            string folder = Path.Combine(Path.GetTempPath(), "valmevo" + Guid.NewGuid().ToString("N")) + Path.DirectorySeparatorChar;
            Guid user = Guid.NewGuid(), mine = Guid.NewGuid();
            try
            {
                var appObject = new clsApplicationObject { LocalDataAccess = MakeClients(folder, user, mine, Guid.NewGuid()), User = new clsUser { UserID = user, Manufacturer = true } };
                // The configuration file is rewritten with no settings before AppConfig is loaded,
                // so no icon is named.
                File.WriteAllText(folder + ZALDETIA.ApplicationConfiguration.clsApplicationConfiguration.IPConfigFileName, "<config />");
                appObject.AppConfig = new ZALDETIA.ApplicationConfiguration.clsApplicationConfiguration(folder);
                Guid picked = Guid.Empty;
                MessageBoxCloser.Answer(() => picked = BidSheetGenerator.GetClient(appObject, null), dialog =>
                {
                    // 'Mine' matches only the user's client, which is then the entry selected at
                    // index 0.
                    dialog.Controls.OfType<System.Windows.Forms.TextBox>().Single().Text = "Mine";
                    dialog.Controls.OfType<System.Windows.Forms.ListBox>().Single().SelectedIndex = 0;
                    return System.Windows.Forms.DialogResult.OK;
                });
                Assert.Equal(mine, picked);
            }
            finally
            {
                SQLiteConnection.ClearAllPools();
                Directory.Delete(folder, true);
            }
        }

        [Fact]
        public void GetClient_TheSearchsOKIsOffOnceTheTextTypedClearsTheClientPicked()
        {
            string folder = Path.Combine(Path.GetTempPath(), "valmevo" + Guid.NewGuid().ToString("N")) + Path.DirectorySeparatorChar;
            Guid user = Guid.NewGuid();
            try
            {
                // The user is a manufacturer, so GetClient opens the search dialog.
                var appObject = new clsApplicationObject { LocalDataAccess = MakeClients(folder, user, Guid.NewGuid(), Guid.NewGuid()), User = new clsUser { UserID = user, Manufacturer = true } };
                appObject.AppConfig = new ZALDETIA.ApplicationConfiguration.clsApplicationConfiguration(folder);
                // picked starts as a new GUID, so the assertion can tell that GetClient returned
                // Guid.Empty rather than leaving picked untouched.
                Guid picked = Guid.NewGuid();
                MessageBoxCloser.Answer(() => picked = BidSheetGenerator.GetClient(appObject, null), dialog =>
                {
                    // A client is selected first, from the list as it is first shown.
                    dialog.Controls.OfType<System.Windows.Forms.ListBox>().Single().SelectedIndex = 0;
                    // The list is filled again for the text typed, with no client selected; OK takes none.
                    dialog.Controls.OfType<System.Windows.Forms.TextBox>().Single().Text = "Mi";
                    ((System.Windows.Forms.Button)dialog.AcceptButton).PerformClick();
                    // An OK result left by the accept button's click is passed back; otherwise the
                    // callback closes with Cancel. Either way GetClient must return no client.
                    return dialog.DialogResult == System.Windows.Forms.DialogResult.OK ? dialog.DialogResult : System.Windows.Forms.DialogResult.Cancel;
                });
                Assert.Equal(Guid.Empty, picked);
            }
            finally
            {
                SQLiteConnection.ClearAllPools();
                Directory.Delete(folder, true);
            }
        }
    }
}
