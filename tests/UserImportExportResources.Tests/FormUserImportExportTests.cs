/*
 * These tests drive the user import/export form through its real Load and button handlers. Each
 * test gets a fresh temporary folder with a SQLite database, plus an empty template file beside
 * the form's assembly; Dispose removes both. Open builds the app object, shows the form and
 * collects the text of every message box, each answered with OK. Private controls are reached by
 * reflection. Import sets the open dialog's file name before clicking Import, so the dialog
 * returns that file.
 */
using System;
using System.Collections.Generic;
using System.Data.Common;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using TormeVex.Brands;
using WeltaRia;
using Xunit;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.ApplicationObject;
using ZALDETIA.FileCompressor;
using ZALDETIA.LocalDataAccess;

namespace UserImportExportResources.Tests
{
    /// <summary>
    /// The user import/export form as the client opens it: with the app object and its local
    /// database, its blank template and table list beside the assembly, then the user's clicks.
    /// </summary>
    public class FormUserImportExportTests : IDisposable
    {
        private static readonly string AppFolder = Path.GetDirectoryName(typeof(formUserImportExport).Assembly.Location);
        private static readonly string Template = Path.Combine(AppFolder, "ExportUser.mdb");
        private readonly string folder = Path.Combine(Path.GetTempPath(), "UserImportExportTests-" + Guid.NewGuid());
        private readonly Guid ann = Guid.NewGuid(), bob = Guid.NewGuid();
        private formUserImportExport form;

        public FormUserImportExportTests()
        {
            Directory.CreateDirectory(folder);
            // An empty file is enough because these tests only need the template to exist. The
            // missing-template test deletes it to trigger the error path.
            File.WriteAllText(Template, "");
        }

        public void Dispose()
        {
            form?.Dispose();
            // File.Delete does not throw when the file is already gone, so cleanup also works
            // after the test that removed the template.
            File.Delete(Template);
            Directory.Delete(folder, true);
        }

        /// <summary>The app object with a local database holding Ann (last server login 3 March 2024) and Bob (none).</summary>
        private clsApplicationObject App()
        {
            clsDataAccess local = new clsDataAccess(BrandDatabaseType.SqlLite, Path.Combine(folder, "BrabeRen.db3"), folder + Path.DirectorySeparatorChar, Guid.Empty, new LocalDataAccessConfiguration(), new CacheOptions());
            using (DbConnection connection = local.GetDBConnection())
            using (DbCommand command = connection.CreateCommand())
            {
                // Bob is inserted before Ann, so the ann-then-bob order checked in the listing
                // test does not come from insertion order.
                command.CommandText = "CREATE TABLE Users (UserID GUID PRIMARY KEY, UserName TEXT, LastServerLogin DATETIME);" +
                    "INSERT INTO Users VALUES (@Bob, 'bob', NULL); INSERT INTO Users VALUES (@Ann, 'ann', '2024-03-03 10:00:00')";
                DBFactory.AddParameterGuid(command, "@Bob", bob, TormeVex.DataProviderType.SQLite);
                DBFactory.AddParameterGuid(command, "@Ann", ann, TormeVex.DataProviderType.SQLite);
                command.ExecuteNonQuery();
            }
            return new clsApplicationObject { AppConfig = new clsApplicationConfiguration(folder), LocalDataAccess = local };
        }

        /// <summary>Opens the form (its Load runs) and returns the messages it showed.</summary>
        private List<string> Open()
        {
            form = new formUserImportExport(null, App());
            // The returned list holds the message texts shown during Load; an empty list means
            // Load raised no message.
            return MessageBoxCloser.Answer(() => form.Show(), f => DialogResult.OK);
        }

        private T Get<T>(string name)
        {
            // Fields are looked up by name. If one is renamed, GetField returns null and this line
            // throws NullReferenceException.
            return (T)typeof(formUserImportExport).GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form);
        }

        /// <summary>Clicks Import and chooses the file in the open dialog; returns the messages that follow it.</summary>
        private List<string> Import(string file)
        {
            Get<OpenFileDialog>("openFileDialog1").FileName = file;
            // Skip(1) drops the first captured dialog, the open-file dialog answered by Accept, so
            // only the messages shown after choosing the file remain.
            return MessageBoxCloser.Answer(() => Get<Button>("butImport").PerformClick(), Accept).Skip(1).ToList();
        }

        /// <summary>Answers a dialog with its accept button, as the user's OK or Open does.</summary>
        private static DialogResult Accept(Form dialog)
        {
            (dialog.AcceptButton as Button)?.PerformClick();
            // OK is returned even for a dialog with no accept button, so no dialog is left
            // waiting.
            return DialogResult.OK;
        }

        [Fact]
        public void OpeningListsTheLocalUsersWithTheirLastServerLogin()
        {
            Assert.Empty(Open());

            ListView users = Get<ListView>("listView1");
            Assert.Equal(new[] { "ann", "bob" }, users.Items.Cast<ListViewItem>().Select(i => i.Text));
            // Both sides go through ToShortDateString, so the check follows the current culture
            // and ignores the time of day.
            Assert.Equal(new DateTime(2024, 3, 3).ToShortDateString(), users.Items[0].SubItems[1].Text);
            // A NULL last login shows as an empty cell.
            Assert.Equal("", users.Items[1].SubItems[1].Text);
            // Each item's Tag carries the user's ID.
            Assert.Equal(ann, users.Items[0].Tag);
        }

        [Fact]
        public void WithoutTheBlankTemplateNoUserIsListedAndTheMissingFileIsNamed()
        {
            File.Delete(Template);

            // The expected path uses a literal backslash, so it matches Windows-style paths.
            Assert.Equal(new[] { "Can't find " + AppFolder + @"\ExportUser.mdb" }, Open());
            Assert.Empty(Get<ListView>("listView1").Items);
        }

        [Fact]
        public void ImportRefusesAFileThatIsNoExportedUser()
        {
            Open();
            string other = Path.Combine(folder, "other.zip");
            File.WriteAllText(Path.Combine(folder, "Notes.txt"), "not a user");
            // This builds a real archive that holds only a text file, so the import gets past
            // opening the zip and must reject the contents.
            new ZALDETIAFileCompressorLib(folder, null).AddFile(Path.Combine(folder, "Notes.txt"), other, "<zip-password>");

            Assert.Equal(new[] { "Invalid Import File Selected" }, Import(other));
            // A plain file that is not an archive gets the same message.
            Assert.Equal(new[] { "Invalid Import File Selected" }, Import(Path.Combine(folder, "Notes.txt")));
        }
    }
}
