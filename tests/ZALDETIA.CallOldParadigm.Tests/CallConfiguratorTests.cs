/*
 * Integration tests that run CallConfigurator against real files: a SQLite local store in a
 * temporary folder holds the Configurators, Versions, BrandVersions and TransformationPKInfo rows,
 * and a PK folder beside the test assembly holds a SQLite brand database and PK assemblies
 * compiled at run time. ConfiguratorOverABrand builds that setup, with one window set 7 holding
 * one window 12 that has a color question, and returns a CallConfigurator over the newest version.
 * Most tests first make a line from window set 7 and then check its description, price, numbering,
 * copy, repricing, bill of materials, quick-code or XML import. CompilePK, ExecuteWith and Bind do
 * the compiling and the parameterised SQL. Every test clears the SQLite pools before deleting its
 * folders in finally.
 */
using System;
using System.CodeDom.Compiler;
using System.Data.Common;
using System.IO;
using System.Linq;
using Microsoft.CSharp;
using TormeVex;
using TormeVex.Brands;
using TormeVex.NameValue;
using WeltaRia;
using Xunit;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.LocalDataAccess;

namespace ZALDETIA.CallOldParadigm.Tests
{
    public class CallConfiguratorTests
    {
        [Fact]
        public void ConfiguratorOfTheNewestVersionStartsAndRefusesAVersionWithoutBrandVersions()
        {
            // A fresh temporary folder per test. The trailing separator is needed because the
            // paths below are built by plain concatenation, as in folder + "BrabeRen.db3".
            string folder = Path.Combine(Path.GetTempPath(), "callconfigurator" + Guid.NewGuid().ToString("N")) + Path.DirectorySeparatorChar;
            Directory.CreateDirectory(folder);
            try
            {
                // A SQLite local store whose database file lives in the temporary folder; the
                // other constructor arguments are left at their empty or default values.
                clsDataAccess localData = new clsDataAccess(BrandDatabaseType.SqlLite, folder + "BrabeRen.db3", folder, Guid.Empty, new LocalDataAccessConfiguration(), new CacheOptions());
                Guid configuratorID = Guid.NewGuid();
                using (DbConnection connection = localData.GetDBConnection())
                using (DbCommand command = connection.CreateCommand())
                {
                    // One configurator with two versions, PK 100 and PK 101. BrandVersions and
                    // TransformationPKInfo are created but stay empty, which is the condition this
                    // test relies on.
                    command.CommandText = "CREATE TABLE Configurators (ConfiguratorID TEXT, ConfiguratorType INT, ConfiguratorName TEXT, AssemblyName TEXT, ClassName TEXT);" +
                        "CREATE TABLE Versions (VersionID TEXT, ConfiguratorID TEXT, PKVersion INT, IncrementalPKType INT, WorkingPath TEXT);" +
                        "INSERT INTO Configurators VALUES (@ConfiguratorID, 1, 'Windows', 'WeltaRia.Client.dll', 'WeltaRia.WindowAndDoorConfigurator');" +
                        "INSERT INTO Versions VALUES (@Version100, @ConfiguratorID, 100, 2, 'PK100'), (@Version101, @ConfiguratorID, 101, 2, 'PK101');" +
                        "CREATE TABLE BrandVersions (ConfiguratorType INT, PKVersion INT, BrandID INT, BrandPKVersion INT);" +
                        "CREATE TABLE TransformationPKInfo (PKVersion INT, BrandID INT, IsTransformationRelease INT, DateReleased TEXT);";
                    // Bind takes its arguments in pairs, a parameter name followed by its value.
                    Bind(command, "@ConfiguratorID", configuratorID.ToString(), "@Version100", Guid.NewGuid().ToString(), "@Version101", Guid.NewGuid().ToString());
                    command.ExecuteNonQuery();
                }
                ConfiguratorStruct newest = localData.GetNewestVersion(configuratorID);
                // The configurator has two versions, 100 and 101, and GetNewestVersion must pick
                // the higher one.
                Assert.Equal(101, newest.PKVersion);

                // Only the version, the local store and Guid.Empty are supplied; every other
                // constructor argument is null.
                CallConfigurator callConfigurator = new CallConfigurator(newest, null, localData, null, Guid.Empty, null, null);
                // The bridge loads WeltaRia.Client's configurator from its assembly and starts it; with no brand versions for the
                // PK version the configurator's own start refuses.
                MissingPKException error = Assert.Throws<MissingPKException>(() => callConfigurator.CreateCustomUseConfiguratorNoDomain(Guid.Empty, 5, null, null));
                Assert.Equal("There are no PK versions.", error.Message);
                // TargetSite is the method that threw, so checking its declaring type places the
                // throw inside WindowAndDoorConfigurator rather than in CallConfigurator.
                Assert.Equal(typeof(WindowAndDoorConfigurator), error.TargetSite.DeclaringType);
            }
            finally
            {
                // Pooled SQLite connections keep the database file open, so the pools are cleared
                // first or Directory.Delete could fail on the locked file.
                System.Data.SQLite.SQLiteConnection.ClearAllPools();
                Directory.Delete(folder, true);
            }
        }

        [Fact]
        public void ALineIsNotEditedPastATransformationReleaseOfItsBrand()
        {
            string folder = Path.Combine(Path.GetTempPath(), "callconfigurator" + Guid.NewGuid().ToString("N")) + Path.DirectorySeparatorChar;
            Directory.CreateDirectory(folder);
            try
            {
                clsDataAccess localData = new clsDataAccess(BrandDatabaseType.SqlLite, folder + "BrabeRen.db3", folder, Guid.Empty, new LocalDataAccessConfiguration(), new CacheOptions());
                // The version's ID is kept because the line below must name the same version as
                // its ConfiguratorVersion.
                Guid configuratorID = Guid.NewGuid(), version101 = Guid.NewGuid();
                // ExecuteWith opens the store's connection, runs each statement with all the named
                // values bound, and then disposes the connection. No BrandVersions table is
                // created here.
                ExecuteWith(localData.GetDBConnection(), new object[] { "@ConfiguratorID", configuratorID.ToString(), "@Version101", version101.ToString() },
                    "CREATE TABLE Configurators (ConfiguratorID TEXT, ConfiguratorType INT, ConfiguratorName TEXT, AssemblyName TEXT, ClassName TEXT)",
                    "CREATE TABLE Versions (VersionID TEXT, ConfiguratorID TEXT, PKVersion INT, IncrementalPKType INT, WorkingPath TEXT)",
                    "INSERT INTO Configurators VALUES (@ConfiguratorID, 1, 'Windows', 'WeltaRia.Client.dll', 'WeltaRia.WindowAndDoorConfigurator')",
                    "INSERT INTO Versions VALUES (@Version101, @ConfiguratorID, 101, 2, 'PK101')",
                    "CREATE TABLE TransformationPKInfo (PKVersion INT, BrandID INT, IsTransformationRelease INT, DateReleased TEXT)",
                    "INSERT INTO TransformationPKInfo VALUES (101, 3, 1, '2024-05-01')");
                // This store holds a single version, so the newest version is PK 101.
                CallConfigurator callConfigurator = new CallConfigurator(localData.GetNewestVersion(configuratorID), null, localData, null, Guid.Empty, null, null);
                // A line of brand 3 made with PK 100, edited on PK 101, the brand's transformation release.
                TormeVex.Quotation.clsLineItemMaster line = new TormeVex.Quotation.clsLineItemMaster { ConfiguratorVersion = version101, ProductKnowledgeVer = 100, BrandID = 3 };
                CallConfiguratorEditParams edit = new CallConfiguratorEditParams { LineItemMaster = line };
                // Starts as true, so the assertion can only pass if the edit call actually
                // returned false.
                bool edited = true;

                // The edit runs inside MessageBoxCloser.Run, and the string it returns is compared
                // with the expected text below.
                string message = MessageBoxCloser.Run(() => edited = callConfigurator.CallConfiguratorEditLineItemMaster(edit));

                Assert.False(edited);
                Assert.Equal("This line must be transformed to a newer PK version before it can be edited.", message);
                // A refused edit must leave the request holding the original line object, not a
                // replacement.
                Assert.Same(line, edit.LineItemMaster);
            }
            finally
            {
                System.Data.SQLite.SQLiteConnection.ClearAllPools();
                Directory.Delete(folder, true);
            }
        }

        [Fact]
        public void ConfiguratorWithBrandVersionsReadsItsPKDatabaseAndRefusesABrandItLacks()
        {
            string folder = Path.Combine(Path.GetTempPath(), "callconfigurator" + Guid.NewGuid().ToString("N")) + Path.DirectorySeparatorChar;
            Directory.CreateDirectory(folder);
            try
            {
                clsDataAccess localData = new clsDataAccess(BrandDatabaseType.SqlLite, folder + "BrabeRen.db3", folder, Guid.Empty, new LocalDataAccessConfiguration(), new CacheOptions());
                Guid configuratorID = Guid.NewGuid();
                using (DbConnection connection = localData.GetDBConnection())
                using (DbCommand command = connection.CreateCommand())
                {
                    // This Versions table adds LocalDataAccessType: version 100 uses 1, and
                    // version 101 uses the OLEDB value bound through @OLEDB.
                    command.CommandText = "CREATE TABLE Configurators (ConfiguratorID TEXT, ConfiguratorType INT, ConfiguratorName TEXT, AssemblyName TEXT, ClassName TEXT);" +
                        "CREATE TABLE Versions (VersionID TEXT, ConfiguratorID TEXT, PKVersion INT, IncrementalPKType INT, WorkingPath TEXT, LocalDataAccessType INT);" +
                        "INSERT INTO Configurators VALUES (@ConfiguratorID, 1, 'Windows', 'WeltaRia.Client.dll', 'WeltaRia.WindowAndDoorConfigurator');" +
                        "INSERT INTO Versions VALUES (@Version100, @ConfiguratorID, 100, 2, 'PK100', 1), (@Version101, @ConfiguratorID, 101, 2, 'PK101', @OLEDB);" +
                        "CREATE TABLE BrandVersions (ConfiguratorType INT, PKVersion INT, BrandID INT, BrandPKVersion INT);" +
                        "CREATE TABLE TransformationPKInfo (PKVersion INT, BrandID INT, IsTransformationRelease INT, DateReleased TEXT);" +
                        "INSERT INTO BrandVersions VALUES (1, 101, 0, 101), (1, 101, 1, 101);";
                    // The OLEDB access type is bound as its integer value, because the column is
                    // INT.
                    Bind(command, "@ConfiguratorID", configuratorID.ToString(), "@Version100", Guid.NewGuid().ToString(), "@Version101", Guid.NewGuid().ToString(), "@OLEDB", (int)LocalDataAccessTypes.OLEDB);
                    command.ExecuteNonQuery();
                }
                ConfiguratorStruct newest = localData.GetNewestVersion(configuratorID);
                // Picks the higher of the two versions, as in the first test.
                Assert.Equal(101, newest.PKVersion);

                // The PK version's brand database, in the version's folder beside the configurator.
                string pkFolder = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PK101", "pk101");
                Directory.CreateDirectory(pkFolder);
                // Creates an empty SQLite file: the database exists but holds no tables and no
                // brand 5.
                System.Data.SQLite.SQLiteConnection.CreateFile(Path.Combine(pkFolder, "ParadigmPlus.db3"));
                CallConfigurator callConfigurator = new CallConfigurator(newest, null, localData, null, Guid.Empty, null, null);
                // Past the brand versions, the configurator finds the version's brand database in its folder and,
                // with no brand 5 in it, takes its own error path.
                MissingPKException error = Assert.Throws<MissingPKException>(() => callConfigurator.CreateCustomUseConfiguratorNoDomain(Guid.Empty, 5, null, null));
                Assert.Equal("The branded PK database for this configuration no longer exists. Brand ID is 5.", error.Message);
            }
            finally
            {
                System.Data.SQLite.SQLiteConnection.ClearAllPools();
                Directory.Delete(folder, true);
                // PK101 is created under the base directory, not the temporary folder, so it has
                // to be removed separately.
                Directory.Delete(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PK101"), true);
            }
        }

        [Fact]
        public void ANewLineIsMadeFromAWindowSetOfTheVersionsBrandDatabase()
        {
            string folder = Path.Combine(Path.GetTempPath(), "callconfigurator" + Guid.NewGuid().ToString("N")) + Path.DirectorySeparatorChar;
            Directory.CreateDirectory(folder);
            // The PK folder path is shared by every test that uses ConfiguratorOverABrand.
            string pkRoot = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PK101");
            try
            {
                CallConfigurator callConfigurator = ConfiguratorOverABrand(folder, pkRoot);
                // Window set 7 is the only window set in the brand database that
                // ConfiguratorOverABrand builds.
                CallConfiguratorNewParams parameters = new CallConfiguratorNewParams { LineItemMaster = new TormeVex.Quotation.clsLineItemMaster(), WindowSetID = 7 };
                // The call's ErrorMessage is passed as the assertion message, so a failure shows
                // the configurator's own reason.
                Assert.True(callConfigurator.NewLineItemMasterFromWindowSetID(parameters), parameters.ErrorMessage);
                TormeVex.Quotation.clsLineItemMaster line = parameters.LineItemMaster;
                // 101 is the PKVersion of the version that ConfiguratorOverABrand registers.
                Assert.Equal(101, line.PKVersionNumber);
                // The window the brand's window set lays out, with its question answered by the default answer.
                Assert.Contains("<wsid Value=\"7\"", line.UnitConfiguration);
                // Window 12 is the window that WS7.dll's ApplyLayoutChangesWrap adds when the set
                // has no windows yet.
                Assert.Contains("<wid Value=\"12\" />", line.UnitConfiguration);
                // The default answer for COLOR is WHITE, and the Answers row with that StringValue
                // has the display name White.
                Assert.Contains("<answername Value=\"White\" />", line.UnitConfiguration);
                // The unit is described and priced by the brand's common.
                Assert.Equal("Double Hung, White", line.LineItems[0].Description);
                // Common.Pricing adds a Base modifier of 100 + Color.FloatValue; White's
                // FloatValue is 0, so the price is 100.
                Assert.Equal(100f, line.LineItems[0].DealerPrice);
                // The unit's comment/room starts as ParadigmPlusAppConfig's default when no configuration names one.
                Assert.Equal("Not Assigned", line.LineItems[0].PKNotes);

                // A window set the brand lacks makes no line.
                parameters = new CallConfiguratorNewParams { LineItemMaster = new TormeVex.Quotation.clsLineItemMaster(), WindowSetID = 8 };
                // The brand database has no window set 8 row and no compiled class for it, so the
                // call must return false.
                Assert.False(callConfigurator.NewLineItemMasterFromWindowSetID(parameters));
            }
            finally
            {
                System.Data.SQLite.SQLiteConnection.ClearAllPools();
                Directory.Delete(folder, true);
                // Checks existence first, because ConfiguratorOverABrand may fail before it
                // creates the folder.
                if (Directory.Exists(pkRoot)) Directory.Delete(pkRoot, true);
            }
        }

        /// <summary>A new line's units are numbered on from the units of the quote's lines (CallConfigurator hands the configurator the quote's next line item number).</summary>
        [Fact]
        public void ANewLinesUnitsAreNumberedAfterTheQuotesUnits()
        {
            string folder = Path.Combine(Path.GetTempPath(), "callconfigurator" + Guid.NewGuid().ToString("N")) + Path.DirectorySeparatorChar;
            Directory.CreateDirectory(folder);
            string pkRoot = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PK101");
            try
            {
                TormeVex.Quotation.clsQuotation quote = new TormeVex.Quotation.clsQuotation();
                // An earlier line that already holds units numbered 1 and 2.
                TormeVex.Quotation.clsLineItemMaster first = new TormeVex.Quotation.clsLineItemMaster(1);
                first.LineItems.Add(new TormeVex.Quotation.clsLineItem { Number = 1 });
                first.LineItems.Add(new TormeVex.Quotation.clsLineItem { Number = 2 });
                quote.LineItemMasters.Add(first);
                CallConfigurator callConfigurator = ConfiguratorOverABrand(folder, pkRoot);
                // ConfiguratorOverABrand passes no quote, so the test places its quote into the
                // private field by reflection.
                typeof(CallConfigurator).GetField("m_oQuote", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).SetValue(callConfigurator, quote);
                CallConfiguratorNewParams parameters = new CallConfiguratorNewParams { LineItemMaster = new TormeVex.Quotation.clsLineItemMaster(2), WindowSetID = 7 };
                Assert.True(callConfigurator.NewLineItemMasterFromWindowSetID(parameters), parameters.ErrorMessage);
                // The quote's units end at 2, so the new line's first unit is numbered 3.
                Assert.Equal(3, parameters.LineItemMaster.LineItems[0].Number);
            }
            finally
            {
                System.Data.SQLite.SQLiteConnection.ClearAllPools();
                Directory.Delete(folder, true);
                if (Directory.Exists(pkRoot)) Directory.Delete(pkRoot, true);
            }
        }

        [Fact]
        public void TheConfiguratorsDataAccessReadsTheLeadTimeCodesOfTheClientFoldersLocalDatabase()
        {
            string folder = Path.Combine(Path.GetTempPath(), "callconfigurator" + Guid.NewGuid().ToString("N")) + Path.DirectorySeparatorChar;
            Directory.CreateDirectory(folder);
            string pkRoot = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PK101");
            // The client's local database beside the program, whose folder's path holds capitals, as the README's client folders do.
            string braberen = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Braberen.sdf");
            try
            {
                CallConfigurator callConfigurator = ConfiguratorOverABrand(folder, pkRoot);
                // Creates Braberen.sdf as a SQLite file, even though it has an .sdf name, with one
                // lead-time code RUSH = 5. Execute binds no parameters.
                Execute(new System.Data.SQLite.SQLiteConnection("Data Source=" + braberen), "CREATE TABLE LeadTimeCodes (Code TEXT, LeadTime INT)", "INSERT INTO LeadTimeCodes VALUES ('RUSH', 5)");
                // Brand 0 matches the single BrandVersions row that ConfiguratorOverABrand writes.
                WindowAndDoorConfigurator configurator = (WindowAndDoorConfigurator)callConfigurator.CreateCustomUseConfiguratorNoDomain(Guid.Empty, 0, null, null);
                // The configurator's CurrentDataAccess is cast to WeltaRia.Data.LocalDataAccess,
                // which is the class the lookup is called on.
                Assert.Equal(5, ((WeltaRia.Data.LocalDataAccess)configurator.CurrentDataAccess).GetLeadTimeCodeValue("RUSH"));
            }
            finally
            {
                System.Data.SQLite.SQLiteConnection.ClearAllPools();
                Directory.Delete(folder, true);
                if (Directory.Exists(pkRoot)) Directory.Delete(pkRoot, true);
                // Braberen.sdf is outside both deleted folders, so it is removed on its own.
                File.Delete(braberen);
            }
        }

        [Fact]
        public void EditingAnAnswerOfASavedLineChangesItsDescriptionAndPrice()
        {
            string folder = Path.Combine(Path.GetTempPath(), "callconfigurator" + Guid.NewGuid().ToString("N")) + Path.DirectorySeparatorChar;
            Directory.CreateDirectory(folder);
            string pkRoot = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PK101");
            try
            {
                CallConfigurator callConfigurator = ConfiguratorOverABrand(folder, pkRoot);
                // The window's second question, its glass, in a group of its own.
                ExecuteWith(new System.Data.SQLite.SQLiteConnection("Data Source=" + Path.Combine(pkRoot, "pk101", "ParadigmPlus.db3")), new object[] { "@Glazing", Guid.NewGuid().ToString(),
                    "@Glass", Guid.NewGuid().ToString(), "@Clear", Guid.NewGuid().ToString(), "@LowE", Guid.NewGuid().ToString() },
                    "INSERT INTO QuestionGroups VALUES (@Glazing, 'Glazing', 'GLAZING', 2)",
                    "INSERT INTO Questions VALUES (@Glass, @Glazing, 0, 0, 0, 1, 'GLASS', 0, 0, 1, 'Glass')",
                    "INSERT INTO WindowsToQuestions VALUES (12, @Glass, 0, 'CLEAR')",
                    "INSERT INTO Answers VALUES (@Clear, 1, 'Clear', 'CLEAR', 0, 1, 'CLEAR', '', ''), (@LowE, 1, 'Low E', 'LOWE', 25, 2, 'LOWE', '', '')",
                    "INSERT INTO WindowQuestionsToAnswers VALUES (12, @Glass, @Clear, 0), (12, @Glass, @LowE, 0)");
                CallConfiguratorNewParams parameters = new CallConfiguratorNewParams { LineItemMaster = new TormeVex.Quotation.clsLineItemMaster(), WindowSetID = 7 };
                Assert.True(callConfigurator.NewLineItemMasterFromWindowSetID(parameters), parameters.ErrorMessage);
                TormeVex.Quotation.clsLineItemMaster line = parameters.LineItemMaster;
                // A new line takes each question's default, so its glass is Clear.
                Assert.Contains("<answername Value=\"Clear\" />", line.UnitConfiguration);

                // The saved line is read back on the brand's classes and both its window's questions answered by name.
                NameGuidValueList answers = new NameGuidValueList { new NameGuidValue(Guid.Empty, "COLOR", "BLACK"), new NameGuidValue(Guid.Empty, "GLASS", "LOWE") };
                // SetPKData takes the line by ref and rewrites its configuration, description and
                // price in place.
                Assert.True(callConfigurator.SetPKData(ref line, answers));
                Assert.Contains("<answername Value=\"Black\" />", line.UnitConfiguration);
                Assert.Contains("<answername Value=\"Low E\" />", line.UnitConfiguration);
                Assert.Equal("Double Hung, Black", line.LineItems[0].Description);
                // Pricing adds only 100 + Color.FloatValue, and Black's FloatValue is 40, so the
                // price is 140. Low E's 25 is not part of Common's price rule.
                Assert.Equal(140f, line.LineItems[0].DealerPrice);
            }
            finally
            {
                System.Data.SQLite.SQLiteConnection.ClearAllPools();
                Directory.Delete(folder, true);
                if (Directory.Exists(pkRoot)) Directory.Delete(pkRoot, true);
            }
        }

        /// <summary>A copied line run through its configurator (CallConfigurator's UpdateLIMForCopy, as a quote's copy updates its lines) keeps the copy's own line item IDs, not its source's, and its unit's saved group name, product code and special order flags.</summary>
        [Fact]
        public void ACopiedLineUpdatedForTheCopyKeepsNewLineItemIDsAndItsUnitsGroupNameAndSpecialOrderMark()
        {
            string folder = Path.Combine(Path.GetTempPath(), "callconfigurator" + Guid.NewGuid().ToString("N")) + Path.DirectorySeparatorChar;
            Directory.CreateDirectory(folder);
            string pkRoot = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PK101");
            try
            {
                CallConfigurator callConfigurator = ConfiguratorOverABrand(folder, pkRoot);
                CallConfiguratorNewParams parameters = new CallConfiguratorNewParams { LineItemMaster = new TormeVex.Quotation.clsLineItemMaster(), WindowSetID = 7 };
                Assert.True(callConfigurator.NewLineItemMasterFromWindowSetID(parameters), parameters.ErrorMessage);
                // The source unit's ID, kept so the assertions can show that the copy received a
                // different one.
                Guid source = parameters.LineItemMaster.LineItems[0].LineItemID;
                WeltaRia.CallConfiguratorCopyParams copy = new WeltaRia.CallConfiguratorCopyParams { LineItemMaster = parameters.LineItemMaster.SmartClone(2) };
                // The unit's group name, product code and special order flags, as WeltaRia.WindowClassLibrary's save writes them after the unit's wrap ID.
                copy.LineItemMaster.UnitConfiguration = System.Text.RegularExpressions.Regex.Replace(copy.LineItemMaster.UnitConfiguration,
                    "(<windowgrouping>.*?<wrapid [^>]*/>)", "$1<groupname Value=\"Casements\" /><productcode Value=\"MC-2\" /><customprocess Value=\"True\" /><userselectedcustomprocess Value=\"True\" />",
                    System.Text.RegularExpressions.RegexOptions.Singleline);

                Assert.True(callConfigurator.UpdateLIMForCopy(copy), copy.ErrorMessage);
                // The copy must still hold exactly one unit after the update.
                Assert.Single(copy.LineItemMaster.LineItems);
                Assert.NotEqual(source, copy.LineItemMaster.LineItems[0].LineItemID);
                Assert.Contains("<groupname Value=\"Casements\" />", copy.LineItemMaster.UnitConfiguration);
                Assert.Contains("<productcode Value=\"MC-2\" />", copy.LineItemMaster.UnitConfiguration);
                Assert.Contains("<customprocess Value=\"True\" /><userselectedcustomprocess Value=\"True\" />", copy.LineItemMaster.UnitConfiguration);
            }
            finally
            {
                System.Data.SQLite.SQLiteConnection.ClearAllPools();
                Directory.Delete(folder, true);
                if (Directory.Exists(pkRoot)) Directory.Delete(pkRoot, true);
            }
        }

        /// <summary>A service order's line re-priced with EditServiceLinesWithOriginalPK takes its service charge from the latest PK (CallConfigurator's AcquireDataFromLatestPK).</summary>
        [Fact]
        public void AServiceOrdersRepricedLineTakesItsServiceChargeFromTheLatestPK()
        {
            string folder = Path.Combine(Path.GetTempPath(), "callconfigurator" + Guid.NewGuid().ToString("N")) + Path.DirectorySeparatorChar;
            Directory.CreateDirectory(folder);
            // Two PK folders, PK101 for the line's own version and PK102 for a newer one.
            string pkRoot = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PK101"), pk102Root = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PK102");
            try
            {
                CallConfigurator callConfigurator = ConfiguratorOverABrand(folder, pkRoot);
                CallConfiguratorNewParams parameters = new CallConfiguratorNewParams { LineItemMaster = new TormeVex.Quotation.clsLineItemMaster(), WindowSetID = 7 };
                Assert.True(callConfigurator.NewLineItemMasterFromWindowSetID(parameters), parameters.ErrorMessage);
                TormeVex.Quotation.clsLineItemMaster line = parameters.LineItemMaster;

                // PK 102: the same brand database and classes, with the window set's service charge setting.
                string pk102 = Path.Combine(pk102Root, "pk102");
                // Copies every file under pk101 into pk102 at the same relative path. The
                // substring after the pk101 path is appended to the pk102 path.
                foreach (string file in Directory.GetFiles(Path.Combine(pkRoot, "pk101"), "*", SearchOption.AllDirectories))
                {
                    string copy = pk102 + file.Substring(Path.Combine(pkRoot, "pk101").Length);
                    Directory.CreateDirectory(Path.GetDirectoryName(copy));
                    File.Copy(file, copy);
                }
                // A second clsDataAccess over the same BrabeRen.db3 that ConfiguratorOverABrand
                // filled.
                clsDataAccess localData = new clsDataAccess(BrandDatabaseType.SqlLite, folder + "BrabeRen.db3", folder, Guid.Empty, new LocalDataAccessConfiguration(), new CacheOptions());
                // Versions holds one row at this point, so the INSERT ... SELECT adds a single
                // copy of it as PK 102 with WorkingPath PK102. Brand 0 then gets a BrandVersions
                // row at 102.
                ExecuteWith(localData.GetDBConnection(), new object[] { "@VersionID", Guid.NewGuid().ToString() },
                    "INSERT INTO Versions SELECT @VersionID, ConfiguratorID, 102, IncrementalPKType, 'PK102', LocalDataAccessType, CompiledPKDLLType FROM Versions",
                    "INSERT INTO BrandVersions VALUES (0, 102, 0, 102)");
                // The ServiceCharge setting of 25 for window set 7 is written only into PK 102's
                // database, so a charge of 25 on the line can only come from PK 102.
                ExecuteWith(new System.Data.SQLite.SQLiteConnection("Data Source=" + Path.Combine(pk102, "ParadigmPlus.db3")), new object[] { "@ID", Guid.NewGuid().ToString(), "@WSID", 7, "@Name", "ServiceCharge", "@Value", 25 },
                    "INSERT INTO WindowSetSystemSettings VALUES (@ID, @WSID, @Name, @Value)");

                // Writes the application configuration file into the folder, with
                // EditServiceLinesWithOriginalPK set to True. clsApplicationConfiguration(folder)
                // then reads it.
                File.WriteAllText(folder + "BraberenIP.config", "<config><settings EditServiceLinesWithOriginalPK=\"True\" /></config>");
                TormeVex.Quotation.clsQuotation serviceOrder = new TormeVex.Quotation.clsQuotation { ChildType = TormeVex.Quotation.ChildQuoteTypes.ServiceOrder };
                // The line's configurator now has PK 102 as its newest version. This
                // CallConfigurator also receives the application configuration and the service
                // order as its quote.
                callConfigurator = new CallConfigurator(localData.GetNewestVersion(line.ConfiguratorID), null, localData, new clsApplicationConfiguration(folder), Guid.Empty, serviceOrder, null);
                string lockXml = null;
                // The lock XML returned by reference serves as the failure message.
                Assert.True(callConfigurator.UpdatePrice(ref line, false, false, false, ref lockXml), lockXml);
                // Common.Pricing copies the value of any window set setting named ServiceCharge
                // into ServiceCharge, which here is 25.
                Assert.Equal(25, line.LineItems[0].ServiceCharge);
            }
            finally
            {
                System.Data.SQLite.SQLiteConnection.ClearAllPools();
                Directory.Delete(folder, true);
                foreach (string root in new[] { pkRoot, pk102Root })
                    if (Directory.Exists(root)) Directory.Delete(root, true);
            }
        }

        [Fact]
        public void TheBOMOfALineOfAVersionNotOnThisMachineIsMadeOnTheCallersVersion()
        {
            string folder = Path.Combine(Path.GetTempPath(), "callconfigurator" + Guid.NewGuid().ToString("N")) + Path.DirectorySeparatorChar;
            Directory.CreateDirectory(folder);
            string pkRoot = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PK101");
            try
            {
                CallConfigurator callConfigurator = ConfiguratorOverABrand(folder, pkRoot);
                CallConfiguratorNewParams parameters = new CallConfiguratorNewParams { LineItemMaster = new TormeVex.Quotation.clsLineItemMaster(), WindowSetID = 7 };
                Assert.True(callConfigurator.NewLineItemMasterFromWindowSetID(parameters), parameters.ErrorMessage);
                // The ID of the unit as made, which the expected bill of materials must name.
                Guid unit = parameters.LineItemMaster.LineItems[0].LineItemID;

                // The local store finds no such version (an empty one, as the server gives it), so the caller's own version makes the BOM.
                parameters.LineItemMaster.ConfiguratorVersion = Guid.NewGuid();
                // The expected XML has one LineItemBOM for the unit's ID, with empty CommonBOMS
                // and a single window holding empty BOMS.
                Assert.Equal("<MultiLevelBillOfMaterials><LineItemBOMs><LineItemBOM Value=\"" + unit + "\" Multi=\"True\"><CommonBOMS /><Windows><Window><BOMS /></Window></Windows></LineItemBOM></LineItemBOMs></MultiLevelBillOfMaterials>", callConfigurator.GenerateBOM(parameters.LineItemMaster));
            }
            finally
            {
                System.Data.SQLite.SQLiteConnection.ClearAllPools();
                Directory.Delete(folder, true);
                if (Directory.Exists(pkRoot)) Directory.Delete(pkRoot, true);
            }
        }

        [Fact]
        public void AQuickCodeOfTheBrandsQuickCodeTableMakesItsWindowSetsLine()
        {
            string folder = Path.Combine(Path.GetTempPath(), "callconfigurator" + Guid.NewGuid().ToString("N")) + Path.DirectorySeparatorChar;
            Directory.CreateDirectory(folder);
            string pkRoot = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PK101");
            try
            {
                CallConfigurator callConfigurator = ConfiguratorOverABrand(folder, pkRoot);
                // The brand database's quick codes: none of the standards, one of its QuickCode table (WeltaRia.Data's Standard).
                ExecuteWith(new System.Data.SQLite.SQLiteConnection("Data Source=" + Path.Combine(pkRoot, "pk101", "ParadigmPlus.db3")), new object[] { "@ID", Guid.NewGuid().ToString() },
                    "CREATE TABLE WindowsetStandards (standardid text, quickcode text, WSID int)",
                    "CREATE TABLE WindowsetStandards2 (standardid text, quickcode text, WSID int, Height real, Width real, numberwide int)",
                    "CREATE TABLE QuickCode (id text, code text, stopatlayout int, Windowsetid int, numberwide int)",
                    "INSERT INTO QuickCode VALUES (@ID, 'DH1', 0, 7, 1)");
                // Only QuickCode is set, not WindowSetID, so the window set has to come from the
                // QuickCode table.
                CallConfiguratorNewParams parameters = new CallConfiguratorNewParams { LineItemMaster = new TormeVex.Quotation.clsLineItemMaster(), QuickCode = "DH1" };
                Assert.True(callConfigurator.NewLineItemMasterFromQuickCode(parameters), parameters.ErrorMessage);
                // DH1 resolves to window set 7 through the QuickCode row.
                Assert.Contains("<wsid Value=\"7\"", parameters.LineItemMaster.UnitConfiguration);
                Assert.Equal("Double Hung, White", parameters.LineItemMaster.LineItems[0].Description);
            }
            finally
            {
                System.Data.SQLite.SQLiteConnection.ClearAllPools();
                Directory.Delete(folder, true);
                if (Directory.Exists(pkRoot)) Directory.Delete(pkRoot, true);
            }
        }

        [Fact]
        public void ALineGivenAnAnswerTheQuestionLacksIsMadeWithAWarning()
        {
            string folder = Path.Combine(Path.GetTempPath(), "callconfigurator" + Guid.NewGuid().ToString("N")) + Path.DirectorySeparatorChar;
            Directory.CreateDirectory(folder);
            string pkRoot = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PK101");
            try
            {
                CallConfigurator callConfigurator = ConfiguratorOverABrand(folder, pkRoot);
                System.Collections.Generic.Dictionary<string, PKConversionErrorLevels> errors;
                // The XML names window set 7 and answers COLOR with PURPLE, which is not among
                // COLOR's answers White and Black.
                TormeVex.Quotation.clsLineItemMaster line = callConfigurator.GetLineItemMasterFromXML(
                    System.Xml.Linq.XElement.Parse("<root><windowset><windowsetid>7</windowsetid><attribute name=\"COLOR\" value=\"PURPLE\" /></windowset></root>"), out errors, Guid.Empty);
                // The out dictionary maps each message to its level, and this mismatch is recorded
                // as a Warning.
                Assert.Equal(PKConversionErrorLevels.Warning, errors["The question COLOR has no answer PURPLE."]);
                // The line is still built, and COLOR keeps its default answer, White.
                Assert.Equal("Double Hung, White", line.LineItems[0].Description);
            }
            finally
            {
                System.Data.SQLite.SQLiteConnection.ClearAllPools();
                Directory.Delete(folder, true);
                if (Directory.Exists(pkRoot)) Directory.Delete(pkRoot, true);
            }
        }

        /// <summary>A configurator of the newest version over a brand database of one window set of one window, with its PK classes.</summary>
        private static CallConfigurator ConfiguratorOverABrand(string folder, string pkRoot)
        {
            // A fresh SQLite local store in the caller's temporary folder.
            clsDataAccess localData = new clsDataAccess(BrandDatabaseType.SqlLite, folder + "BrabeRen.db3", folder, Guid.Empty, new LocalDataAccessConfiguration(), new CacheOptions());
            Guid configuratorID = Guid.NewGuid();
            // The configurator is registered with ConfiguratorType 0, matching the BrandVersions
            // row. Its single version is PK 101 with IncrementalPKType 4, the OLEDB local access
            // type and the VB.NET compiled-PK type, both bound as integers.
            ExecuteWith(localData.GetDBConnection(), new object[] { "@ConfiguratorID", configuratorID.ToString(), "@VersionID", Guid.NewGuid().ToString(),
                "@OLEDB", (int)LocalDataAccessTypes.OLEDB, "@VBNET", (int)CompiledPKDLLTypes.VBNET },
                "CREATE TABLE Configurators (ConfiguratorID TEXT, ConfiguratorType INT, ConfiguratorName TEXT, AssemblyName TEXT, ClassName TEXT)",
                "CREATE TABLE Versions (VersionID TEXT, ConfiguratorID TEXT, PKVersion INT, IncrementalPKType INT, WorkingPath TEXT, LocalDataAccessType INT, CompiledPKDLLType INT)",
                "INSERT INTO Configurators VALUES (@ConfiguratorID, 0, 'Windows', 'WeltaRia.Client.dll', 'WeltaRia.WindowAndDoorConfigurator')",
                "INSERT INTO Versions VALUES (@VersionID, @ConfiguratorID, 101, 4, 'PK101', @OLEDB, @VBNET)",
                "CREATE TABLE BrandVersions (ConfiguratorType INT, PKVersion INT, BrandID INT, BrandPKVersion INT)",
                "CREATE TABLE TransformationPKInfo (PKVersion INT, BrandID INT, IsTransformationRelease INT, DateReleased TEXT)",
                "INSERT INTO BrandVersions VALUES (0, 101, 0, 101)");
            // The single version, PK 101, which the returned CallConfigurator is built over.
            ConfiguratorStruct newest = localData.GetNewestVersion(configuratorID);

            // The version's brand database (the main brand's) with one window set of one window.
            string pkFolder = Path.Combine(pkRoot, "pk101");
            // The color group and question IDs are reused across the inserts below to link the
            // group, the question and its answers.
            Guid colors = Guid.NewGuid(), color = Guid.NewGuid();
            // Beside the runner, shared by every run: one stopped mid-test (test.sh runs a stopped assembly again) left its own.
            if (Directory.Exists(pkRoot)) Directory.Delete(pkRoot, true);
            Directory.CreateDirectory(pkFolder);
            // Creates the brand database with schema version 4. Window set 7 (moniker WS7) and
            // window 12 (moniker W12, WrapID 1) match the names of the assemblies compiled below.
            // Most tables are created empty. COLOR defaults to WHITE, White's FloatValue is 0 and
            // Black's is 40. The last SELECT runs while Answers holds only White and Black, so
            // only those two are linked to window 12's COLOR.
            ExecuteWith(new System.Data.SQLite.SQLiteConnection("Data Source=" + Path.Combine(pkFolder, "ParadigmPlus.db3")), new object[] { "@Colors", colors.ToString(), "@Color", color.ToString(),
                "@White", Guid.NewGuid().ToString(), "@Black", Guid.NewGuid().ToString() },
                "CREATE TABLE DBSchema (SchemaVersion int)",
                "INSERT INTO DBSchema VALUES (4)",
                "CREATE TABLE windowsets (windowsetid int, Moniker text, DISPNAME text, NAME text, TreeID int, Facing int, Stackable int, KeepGrowVisible int, CenterStack int, MullsDefineStandard int)",
                "INSERT INTO windowsets VALUES (7, 'WS7', 'Double Hung', 'DH', 3, 0, 1, 0, 1, 1)",
                "CREATE TABLE Dimensions (DimensionID text, BackendName text, DisplayName text, DimensionOrder int, DimensionValue real, MeasurementType int, QuestionType int, Visible int, locked int, uomConvert int, CommonLogicValue int, IncludeInAttributeDisplay int, ConsistencyCheck int, ConsistencyCheckLockedForExternal int, RequireAllUnitsInWindowSetSelected int, UnansweredStopType int, ShowAlternateUOM int, AnswerID text)",
                "CREATE TABLE WindowSetsToDimensions (WindowSetID int, DimensionID text)",
                "CREATE TABLE DimensionAnswers (AnswerID text, DisplayName text, FloatValue real, AnswerOrder int, Visible int, BackendName text, HelpImage text, HelpDescription text, InfoLinkURL text, InfoLinkIconURL text, InfoLinkToolTipMessage text)",
                "CREATE TABLE DimensionsToDimensionAnswers (DimensionID text, AnswerID text, WindowSetID int)",
                "CREATE TABLE DimensionAnswersHoverData (AnswerID text, Text text)",
                "CREATE TABLE LayoutQuestions (QuestionID text, Visible int, DisplayName text, QuestionType int, uomConversion int, CallQuestionChangeLogic int, QuestionOrder int, LayoutQuestionType int, BackendName text)",
                "CREATE TABLE WindowSetsToLayoutQuestions (WindowSetID int, QuestionID text, DefaultAnswer text)",
                "CREATE TABLE LayoutAnswers (AnswerID text, Visible int, DisplayName text, StringValue text, FloatValue real, BackendName text, HelpImage text, HelpDescription text, AnswerOrder int)",
                "CREATE TABLE LayoutQuestionsToAnswers (WindowSetID int, QuestionID text, AnswerID text)",
                "CREATE TABLE LayoutAnswersHoverData (AnswerID text, Text text)",
                "CREATE TABLE WindowSetSystemSettings (ID text, WindowSetID int, Name text, SysValue real)",
                "CREATE TABLE WindowSystemSettings (ID text, WindowID int, Name text, SysValue real)",
                "CREATE TABLE WindowDimensions (DimensionID text, DimensionOrder int)",
                "CREATE TABLE WindowsToDimensions (WindowID int, DimensionID text, DefinesStandard int)",
                "CREATE TABLE WindowDimensionAnswers (AnswerID text, DisplayName text, FloatValue real, AnswerOrder int, Visible int, BackendName text, HelpImage text, HelpDescription text, InfoLinkURL text, InfoLinkIconURL text, InfoLinkToolTipMessage text)",
                "CREATE TABLE WindowDimensionsToDimensionAnswers (DimensionID text, AnswerID text, WindowID int)",
                "CREATE TABLE WindowDimensionAnswersHoverData (AnswerID text, Text text)",
                "CREATE TABLE GrilleApp (GAI int, DisplayName text, BarThickness real, ExteriorOffset real, InteriorOffset real, InternalOffset real, LightSpeedOffsetHead real, LightSpeedOffsetSide real, MinDistance real, TDL int, Moniker text, GrilleAppOrder int, helpimage text, HelpDescription text)",
                "CREATE TABLE GrilleAppToWindow (GAI int, WindowID int)",
                "CREATE TABLE GrilleAppTypeAnswerHoverData (AnswerID int, Text text)",
                "CREATE TABLE GrillePattern (GPI int, DisplayName text, Moniker text, GrillePatternOrder int, HelpImage text, HelpDescription text, IsStandardPattern int, ParentGrillePatternID int, BackendName text)",
                "CREATE TABLE GrillePatternToWindow (GPI int, WindowID int)",
                "CREATE TABLE windows (windowid int, Moniker text, WrapID int)",
                "INSERT INTO windows VALUES (12, 'W12', 1)",
                "CREATE TABLE QuestionGroups (GroupID text, GroupName text, BackendName text, GroupOrder int)",
                "INSERT INTO QuestionGroups VALUES (@Colors, 'Colors', 'COLORS', 1)",
                "CREATE TABLE Questions (QuestionID text, GroupID text, CausesRedraw int, QuestionType int, uomConversion int, Visible int, BackendName text, CommonLogicValue int, DeleteGlass int, QuestionOrder int, DisplayName text)",
                "INSERT INTO Questions VALUES (@Color, @Colors, 0, 0, 0, 1, 'COLOR', 0, 0, 1, 'Color')",
                "CREATE TABLE WindowsToQuestions (WindowID int, QuestionID text, DefinesStandard int, DefaultAnswer text)",
                "INSERT INTO WindowsToQuestions VALUES (12, @Color, 0, 'WHITE')",
                "CREATE TABLE Answers (AnswerID text, Visible int, DisplayName text, StringValue text, FloatValue real, AnswerOrder int, BackendName text, HelpImage text, HelpDescription text)",
                "INSERT INTO Answers VALUES (@White, 1, 'White', 'WHITE', 0, 1, 'WHITE', '', ''), (@Black, 1, 'Black', 'BLACK', 40, 2, 'BLACK', '', '')",
                "CREATE TABLE WindowQuestionsToAnswers (WindowID int, QuestionID text, AnswerID text, leadtime int)",
                "INSERT INTO WindowQuestionsToAnswers SELECT 12, @Color, AnswerID, 0 FROM Answers",
                "CREATE TABLE WrappingQuestionGroups (GroupID text, GroupName text, BackendName text, GroupOrder int)",
                "CREATE TABLE WrappingQuestions (QuestionID text, GroupID text, QuestionOrder int)",
                "CREATE TABLE WrapToQuestions (WrapID int, QuestionID text, DefaultAnswer text)");

            // The brand's PK scripts, compiled over the model's generic classes; its window group class is WeltaRia.VSAWindowGroup's, from the build.
            CompilePK(Path.Combine(pkFolder, "ws", "WS7.dll"), "namespace WeltaRia.LoadedWindowSets { public class WSID7 : WeltaRia.Windowset { public WSID7() { SeriesName = \"Classic\"; } " +
                "public override void ApplyLayoutChangesWrap() { if (Windows.Count == 0) Windows.Add((WeltaRia.AWindow)((WeltaRia.Data.LocalDataAccess)DataAccess).GetWindow(12)); } } }");
            // The class names WSID7 and WID12 follow the window set and window IDs. This window
            // adds nothing to WeltaRia.Window.
            CompilePK(Path.Combine(pkFolder, "w", "W12.dll"), "namespace WeltaRia.LoadedWindows { public class WID12 : WeltaRia.Window { } }");
            // The library and grille engine are empty subclasses of the model's base classes.
            CompilePK(Path.Combine(pkFolder, "library", "Library.dll"), "namespace WeltaRia.Library { public class Library : WeltaRia.VSALibrary { } }");
            CompilePK(Path.Combine(pkFolder, "ge", "GrilleEngine.dll"), "namespace WeltaRia.GrilleEngine { public class VSAGrilleEngine : WeltaRia.Grille.clsGrilleEngine { } }");
            Directory.CreateDirectory(Path.Combine(pkFolder, "windowgroup"));
            // Copies WindowGroup.dll from the test's base directory, so that file must be there
            // before this runs.
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "WindowGroup.dll"), Path.Combine(pkFolder, "windowgroup", "WindowGroup.dll"));
            // Its PK library 220, which draws each window (the build's reads the brand database over OleDb, which Mono lacks).
            CompilePK(Path.Combine(pkFolder, "library", "PK220.dll"), "namespace WeltaRia.PKLibrary { public class WindowDrawing : WeltaRia.AVSAPKLibrary { public void WindowDrawMe(WeltaRia.AWindow window) { } } }");
            // The brand's unit: its wrapping class, and its common's description and price rules over the unit's window (and its window set's service charge setting).
            CompilePK(Path.Combine(pkFolder, "wrap", "WRAP1.dll"), "namespace WeltaRia.Wrapping { public class WRAP1 : WeltaRia.AVSAWrapping { } }");
            // Color reads the first window's COLOR answer. Descriptions become "Double Hung, "
            // plus its display name. Pricing clears the modifiers and adds Base = 100 +
            // FloatValue. ServiceCharge takes the value of any window set's ServiceCharge setting,
            // and a null SystemSettings is treated as an empty list.
            CompilePK(Path.Combine(pkFolder, "common", "Common.dll"), "namespace WeltaRia.Common { public class Common : WeltaRia.AVSACommon { " +
                "WeltaRia.Answer Color { get { return ((WeltaRia.AWindow)Windows[0]).QuestionGroups.FindQuestion(\"COLOR\").CurrentAnswer; } } " +
                "public override void GenerateDescriptions() { ShortDescription = \"Double Hung, \" + Color.DisplayName; PKNotes = CommentRoomField; } " +
                "public override void Pricing() { PricingModifiers.Clear(); PricingModifiers.Add(new TormeVex.NameValue.clsNameValueVisible(\"Base\", (100 + Color.FloatValue).ToString(), true)); " +
                "foreach (WeltaRia.AWindowset set in WindowSets) foreach (WeltaRia.SystemSetting setting in set.SystemSettings ?? new WeltaRia.SystemSettingList()) if (setting.Name == \"ServiceCharge\") ServiceCharge = setting.Value; } } }");

            // Returned without an application configuration or a quote; the tests that need those
            // set them afterwards or build their own CallConfigurator.
            return new CallConfigurator(newest, null, localData, null, Guid.Empty, null, null);
        }

        private static void CompilePK(string path, string source)
        {
            // The output folder must exist before the compiler writes the assembly to it.
            Directory.CreateDirectory(Path.GetDirectoryName(path));
            // The references are every loaded, non-dynamic assembly that has a file on disk, plus
            // the model, data-access and web-common assemblies, which may not be loaded yet. Union
            // drops duplicate paths.
            string[] references = AppDomain.CurrentDomain.GetAssemblies().Where(a => !a.IsDynamic && File.Exists(a.Location)).Select(a => a.Location)
                .Union(new[] { typeof(Windowset).Assembly.Location, typeof(WeltaRia.Data.LocalDataAccess).Assembly.Location,
                    typeof(WeltaRia.WebCommon.AWTSWebServicesCommonBinarySerialization).Assembly.Location }).ToArray();
            // The CompilerParameters constructor sets both the referenced assemblies and the
            // output assembly path.
            CompilerResults results = new CSharpCodeProvider().CompileAssemblyFromSource(new CompilerParameters(references, path), source);
            // All compiler errors are joined into the failure message, one per line.
            Assert.False(results.Errors.HasErrors, string.Join("\n", results.Errors.Cast<CompilerError>()));
        }

        private static void Execute(DbConnection connection, params string[] statements)
        {
            // Passes an empty value array, so no parameters are bound.
            ExecuteWith(connection, new object[0], statements);
        }

        /// <summary>Runs the statements with the given name/value pairs bound as their parameters.</summary>
        private static void ExecuteWith(DbConnection connection, object[] values, params string[] statements)
        {
            // The using disposes the connection when all statements have run, so the caller cannot
            // use it again afterwards.
            using (connection)
            {
                // Opens the connection only when it is not already open.
                if (connection.State != System.Data.ConnectionState.Open) connection.Open();
                foreach (string sql in statements)
                    using (DbCommand command = connection.CreateCommand())
                    {
                        command.CommandText = sql;
                        // Every statement receives the full set of named values, including the
                        // ones it does not use.
                        Bind(command, values);
                        command.ExecuteNonQuery();
                    }
            }
        }

        private static void Bind(DbCommand command, params object[] values)
        {
            // Values must come in name/value pairs; with an odd count, values[i + 1] runs past the
            // end and throws. The cast means only SQLite commands are accepted.
            for (int i = 0; i < values.Length; i += 2)
                ((System.Data.SQLite.SQLiteCommand)command).Parameters.AddWithValue((string)values[i], values[i + 1]);
        }
    }
}
