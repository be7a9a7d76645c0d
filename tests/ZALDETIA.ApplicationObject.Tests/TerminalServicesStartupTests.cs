/*
 * Drives TerminalServicesStartup through what a terminal-server login does. That means copying the
 * autoloader's listed database files from a client folder into a user's profile folder, recording
 * the sync, and rebuilding a missing main database. Each test gets its own temp root with app and
 * profile subfolders. MakeAppObject writes an IP configuration that points
 * TerminalServerDatabaseDirectory at the profile, and ForceTerminalSessionForTesting makes the
 * code act as if in a session. Login and LoginWith lay out the files a first login meets and run
 * the startup once, and tests then change files and run again. Dispose resets the static flag and
 * deletes the root.
 */
using System;
using System.Data.SQLite;
using System.Globalization;
using System.IO;
using System.Linq;
using Xunit;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.ApplicationObject;

namespace ZALDETIA.ApplicationObject.Tests
{
    /// <summary>
    /// The terminal-services startup of the app object, on a client folder and a user's profile
    /// folder made in a temp folder (its paths are Windows paths: the tests run with MONO_IOMAP=all).
    /// </summary>
    public class TerminalServicesStartupTests : IDisposable
    {
        private readonly string m_sRoot;
        private readonly string m_sApp;
        private readonly string m_sProfile;

        public TerminalServicesStartupTests()
        {
            // A new GUID per test instance keeps leftover or concurrent runs from sharing a
            // folder.
            m_sRoot = Path.Combine(Path.GetTempPath(), "TSStartup" + Guid.NewGuid().ToString("N"));
            m_sApp = Path.Combine(m_sRoot, "app");
            m_sProfile = Path.Combine(m_sRoot, "profile");
            // The user's profile folder is made by the first login.
            Directory.CreateDirectory(m_sApp);
        }

        public void Dispose()
        {
            // The flag is static, so it is reset before a later test that may expect no session.
            TormeVex.TerminalServer.TerminalServer.ForceTerminalSessionForTesting = false;
            Directory.Delete(m_sRoot, true);
        }

        private clsApplicationObject MakeAppObject(string settings)
        {
            // Extra settings are spliced into the same Configuration element, so callers pass
            // attribute text.
            File.WriteAllText(Path.Combine(m_sApp, clsApplicationConfiguration.IPConfigFileName),
                "<Configuration UseSharedAppFolderForTerminalServices=\"True\" TerminalServerDatabaseDirectory=\"" + m_sProfile + "\" " + settings + " />");
            return new clsApplicationObject { AppConfig = new clsApplicationConfiguration(m_sApp), AppPath = m_sApp };
        }

        /// <summary>
        /// Each statement runs as its own command over one open connection. Opening a database file
        /// that does not exist creates an empty SQLite database.
        /// </summary>
        private static void Execute(string databasePath, params string[] statements)
        {
            using (SQLiteConnection connection = new SQLiteConnection("Data Source=" + databasePath))
            {
                connection.Open();
                foreach (string statement in statements)
                    new SQLiteCommand(statement, connection).ExecuteNonQuery();
            }
        }

        private static object Scalar(string databasePath, string query)
        {
            using (SQLiteConnection connection = new SQLiteConnection("Data Source=" + databasePath))
            {
                connection.Open();
                return new SQLiteCommand(query, connection).ExecuteScalar();
            }
        }

        private void WriteAppFile(string relativePath)
        {
            // Listed paths use a leading backslash and Windows separators. The leading backslash
            // is stripped so Path.Combine does not treat the path as rooted, and the separators
            // are converted. Each file's text is its own listed path.
            string path = Path.Combine(m_sApp, relativePath.TrimStart('\\').Replace('\\', Path.DirectorySeparatorChar));
            Directory.CreateDirectory(Path.GetDirectoryName(path));
            File.WriteAllText(path, relativePath);
        }

        private bool ProfileHas(string relativePath)
        {
            // Applies the same path conversion as WriteAppFile, but under the profile folder.
            return File.Exists(Path.Combine(m_sProfile, relativePath.TrimStart('\\').Replace('\\', Path.DirectorySeparatorChar)));
        }

        private bool Run(clsApplicationObject appObject)
        {
            // The null argument and the two captions are passed straight through, and the return
            // value is the startup's success.
            return TerminalServicesStartup.DoTerminalServicesStartupProcessing(
                new TerminalServicesStartup.TerminalServicesStartupParameters(appObject, null), "Preparing your profile", "Terminal services");
        }

        [Fact]
        public void OutsideATerminalSessionNothingIsDoneAndTheStartupSucceeds()
        {
            // No session is forced here, so the startup succeeds without writing TLogin.log into
            // the profile.
            Assert.True(Run(MakeAppObject(string.Empty)));
            Assert.False(File.Exists(Path.Combine(m_sProfile, "TLogin.log")));
        }

        /// <summary>A first login with the autoloader's list of these files (the root database's own entry is not rewritten), the profile's database current; shared: Reporting and Catalog from PK version 20.</summary>
        private clsApplicationObject Login(DateTime autoloaderRan, params string[] listed)
        {
            // Reporting and Catalog databases are shared, with catalogs counted as shared only
            // from PK version 20.
            return LoginWith("SharedDatabasesForTerminalServices=\"Reporting, Catalog\" TerminalServicesSharedPKDatabaseMinimumPKVersion=\"20\"", autoloaderRan, listed);
        }

        private clsApplicationObject LoginWith(string settings, DateTime autoloaderRan, params string[] listed)
        {
            TormeVex.TerminalServer.TerminalServer.ForceTerminalSessionForTesting = true;
            clsApplicationObject appObject = MakeAppObject(settings);

            string rootDatabase = Path.Combine(m_sApp, "Braberen.sdf");
            // Creates the root database with empty PKVendors and SQLToAccessDatabaseInfo tables
            // before any file is listed.
            Execute(rootDatabase,
                "CREATE TABLE PKVendors (ID int, BackendName nvarchar(50), VendorStatus tinyint, DatabaseName nvarchar(50))",
                "CREATE TABLE SQLToAccessDatabaseInfo (DBPath nvarchar(255))");
            // The root database already exists, so its entry is not overwritten with plain text.
            foreach (string file in listed.Where(file => file != @"\Braberen.sdf"))
                WriteAppFile(file);
            // The first line of MDBFileList.txt is the autoloader's run time in the invariant
            // culture, and the listed paths follow it.
            File.WriteAllLines(Path.Combine(m_sApp, "MDBFileList.txt"), new[] { autoloaderRan.ToString(CultureInfo.InvariantCulture) }.Concat(listed));

            // The profile's database is current: its record holds the root database's times.
            Directory.CreateDirectory(m_sProfile);
            File.WriteAllText(Path.Combine(m_sProfile, "Braberen.mdb"), string.Empty);
            FileInfo root = new FileInfo(rootDatabase);
            // The recorded time is one day before the autoloader run, so the profile counts as
            // behind. The second line records the root database as path#creation#write, matching
            // its current times.
            File.WriteAllLines(Path.Combine(m_sProfile, "LastUpdated.txt"), new[] {
                autoloaderRan.AddDays(-1).ToString(CultureInfo.InvariantCulture),
                @"\Braberen.sdf#" + root.CreationTime + "#" + root.LastWriteTime });

            Assert.True(Run(appObject));
            return appObject;
        }

        [Fact]
        public void ATerminalSessionCopiesTheListedFilesThatAreNotSharedAndRecordsTheSync()
        {
            DateTime autoloaderRan = new DateTime(2026, 12, 1, 10, 0, 0);
            clsApplicationObject appObject = Login(autoloaderRan, @"\Data\Parts.mdb", @"\reporting.mdb", @"\Configurators\PP\PP1\PK10\ParadigmPlus.mdb", @"\Configurators\PP\PP1\PK42\ParadigmPlus.mdb",
                @"\PKTools\Configurators\PP\PP1\PK10\ParadigmPlus.mdb");

            Assert.True(ProfileHas(@"\Data\Parts.mdb"));
            // reporting.mdb is not copied because Reporting is shared, and it is matched despite
            // the different case.
            Assert.False(ProfileHas(@"\reporting.mdb"));
            Assert.True(ProfileHas(@"\Configurators\PP\PP1\PK10\ParadigmPlus.mdb"));
            // PK42 is at or above the minimum of 20, so its catalog is shared and stays out of the
            // profile; PK10 is below the minimum and is copied.
            Assert.False(ProfileHas(@"\Configurators\PP\PP1\PK42\ParadigmPlus.mdb"));
            // An old catalog is copied even when a folder before PP1 starts with PK.
            Assert.True(ProfileHas(@"\PKTools\Configurators\PP\PP1\PK10\ParadigmPlus.mdb"));
            string[] record = File.ReadAllLines(Path.Combine(m_sProfile, "LastUpdated.txt"));
            Assert.Equal(autoloaderRan.ToString(CultureInfo.InvariantCulture), record[0]);
            // The first line of the record is the autoloader's run time, and the record is
            // expected to have 6 lines in total.
            Assert.Equal(6, record.Length);
            Assert.StartsWith(@"\Data\Parts.mdb#", record[1]);
            // The preferences directory becomes the profile folder with a trailing backslash.
            Assert.Equal(m_sProfile + "\\", ZALDETIA.ApplicationPrefs.ApplicationPrefs.PreferencesDirectory);

            // The autoloader has not run since: the next login finds nothing to do.
            File.Delete(Path.Combine(m_sProfile, "Data", "Parts.mdb"));
            Assert.True(Run(appObject));
            Assert.False(ProfileHas(@"\Data\Parts.mdb"));
            Assert.Contains("no updates are needed", File.ReadAllText(TerminalServicesStartup.GetLogFilePath(appObject.AppConfig)));
        }

        [Fact]
        public void AProfilesReportingAccessDatabaseGoesOnceItsSQLiteOneIsThere()
        {
            clsApplicationObject appObject = Login(new DateTime(2026, 12, 1, 10, 0, 0), @"\Data\Parts.mdb");
            // The autoloader's names for the reporting databases (AutoloaderLib's REPORTING_DB and REPORTING_SQLITE_DB).
            File.WriteAllText(Path.Combine(m_sProfile, "Reporting.db3"), string.Empty);
            // Once Reporting.db3 exists in the profile, the run removes Reporting.mdb and keeps
            // the db3 file.
            File.WriteAllText(Path.Combine(m_sProfile, "Reporting.mdb"), string.Empty);

            Assert.True(Run(appObject));
            Assert.False(ProfileHas(@"\Reporting.mdb"));
            Assert.True(ProfileHas(@"\Reporting.db3"));
        }

        /// <summary>With shared catalogs and no minimum PK version set, every catalog is shared, the unversioned PK's (pk-1) too, as WeltaRia.Grille and ZALDETIA.PartsConfigurator default the minimum.</summary>
        [Fact]
        public void WithoutAMinimumVersionTheUnversionedPKsCatalogIsShared()
        {
            // Only Catalog is shared and no minimum version is set, so even the PK-1 catalog is
            // not copied.
            LoginWith("SharedDatabasesForTerminalServices=\"Catalog\"", new DateTime(2026, 12, 1, 10, 0, 0), @"\Configurators\PP\PP1\PK-1\ParadigmPlus.mdb");

            Assert.False(ProfileHas(@"\Configurators\PP\PP1\PK-1\ParadigmPlus.mdb"));
        }

        [Fact]
        public void AfterTheAutoloaderRunsAgainOnlyTheRootFilesThatChangedAreCopiedAgain()
        {
            DateTime autoloaderRan = new DateTime(2026, 12, 1, 10, 0, 0);
            // The root database is listed here but is not rewritten by WriteAppFile.
            clsApplicationObject appObject = Login(autoloaderRan, @"\Braberen.sdf", @"\Data\Same.mdb", @"\Data\Changed.mdb");
            File.WriteAllText(Path.Combine(m_sProfile, "Data", "Same.mdb"), "kept");
            string changed = Path.Combine(m_sApp, "Data", "Changed.mdb");
            File.WriteAllText(changed, "new");
            // Moving the write time an hour ahead makes Changed.mdb differ from the time recorded
            // at the first login.
            File.SetLastWriteTime(changed, DateTime.Now.AddHours(1));
            // The list's run time moves one day later, so the profile is behind again and the
            // listed files are compared one by one.
            File.WriteAllLines(Path.Combine(m_sApp, "MDBFileList.txt"), new[] { autoloaderRan.AddDays(1).ToString(CultureInfo.InvariantCulture), @"\Braberen.sdf", @"\Data\Same.mdb", @"\Data\Changed.mdb" });

            Assert.True(Run(appObject));

            // Same.mdb keeps the text written into the profile, which shows it was not recopied,
            // while Changed.mdb gets the new content.
            Assert.Equal("kept", File.ReadAllText(Path.Combine(m_sProfile, "Data", "Same.mdb")));
            Assert.Equal("new", File.ReadAllText(Path.Combine(m_sProfile, "Data", "Changed.mdb")));
        }

        [Fact]
        public void ATerminalSessionFailsWithoutTheAutoloadersFileList()
        {
            TormeVex.TerminalServer.TerminalServer.ForceTerminalSessionForTesting = true;
            clsApplicationObject appObject = MakeAppObject(string.Empty);

            // No MDBFileList.txt was written, so the startup fails and logs the reason.
            Assert.False(Run(appObject));
            Assert.Contains("MDBFileList.txt was not found", File.ReadAllText(TerminalServicesStartup.GetLogFilePath(appObject.AppConfig)));
        }

        [Fact]
        public void AMissingMainDatabaseIsBuiltFromTheBlankOneWithItsSchemaVersions()
        {
            string mainDatabase = Path.Combine(m_sApp, "Braberen.sdf");
            // LocalUserDatabase names a main database that does not exist yet.
            clsApplicationObject appObject = MakeAppObject("LocalUserDatabase=\"" + mainDatabase + "\"");
            // The blank database holds only an empty DatabaseVersion table.
            Execute(Path.Combine(m_sApp, "BlankBraberen.sdf"), "CREATE TABLE DatabaseVersion (CurrentVersion int, SetNumber int)");
            // Sets up to 7 are recorded as current; set 8 is brought up by its updates.
            File.WriteAllText(Path.Combine(m_sApp, "DBSchemaUpdater.xml"),
                "<DBSchemaUpdater><Database>" +
                "<Versions set=\"0\"><Version Number=\"1\" /><Version Number=\"2\" /></Versions>" +
                "<Versions set=\"8\"><Version Number=\"1\"><Update>CREATE TABLE Extra (ID int)</Update></Version></Versions>" +
                "</Database></DBSchemaUpdater>");

            // The recorded version is one past the last applied version. Set 0 lists versions up
            // to 2 and records 3, while set 8 applies version 1, which creates Extra, and records
            // 2.
            TerminalServicesStartup.HandleMissingMainBrabeRenSDF(appObject.AppConfig, false, m_sApp);

            Assert.True(File.Exists(Path.Combine(m_sApp, "Braberen.dat")));
            Assert.False(File.Exists(Path.Combine(m_sApp, "Braberen-temp.sdf")));
            Assert.Equal(3L, Convert.ToInt64(Scalar(mainDatabase, "SELECT CurrentVersion FROM DatabaseVersion WHERE SetNumber = 0")));
            Assert.Equal(2L, Convert.ToInt64(Scalar(mainDatabase, "SELECT CurrentVersion FROM DatabaseVersion WHERE SetNumber = 8")));
            // Extra exists and is empty, which shows set 8's update ran.
            Assert.Equal(0L, Convert.ToInt64(Scalar(mainDatabase, "SELECT COUNT(*) FROM Extra")));
        }

        [Fact]
        public void NoAutoloaderRunsFromTheClientFolder()
        {
            string name = null;
            // Expects no autoloader to be found running, so the call returns false and leaves name
            // null.
            Assert.False(TerminalServicesStartup.IsAutoloaderRunning(ref name));
            Assert.Null(name);
        }
    }
}
