/*
 * Exercises the PK-testing helpers in CommonFunctions directly: building a CallConfigurator from a
 * version row written to a throwaway SQLite database, the percentage-range check on a pricing
 * modifier, the failure messages for modifier and total prices, and turning quote line item
 * masters into PKTestList entries. Each test builds its own inputs, so the tests share no state.
 * Only the first touches the file system, and it removes its folder in a finally block.
 */
using System;
using System.Collections;
using System.Data.Common;
using System.IO;
using System.Linq;
using System.Text;
using TormeVex;
using TormeVex.Brands;
using TormeVex.NameValue;
using TormeVex.Quotation;
using Xunit;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.ApplicationObject;
using ZALDETIA.CallOldParadigm;
using ZALDETIA.LocalDataAccess;
using ZALDETIA.User;

namespace ZALDETIA.PKTesting.Tests
{
    public class CommonFunctionsTests
    {
        [Fact]
        public void ConfiguratorForATestOfAnExactPKVersionEndsInItsLoadError()
        {
            // A fresh GUID in the name keeps repeated runs from sharing a folder. The path ends in
            // a directory separator because the database path below is formed by concatenating a
            // file name onto it.
            string folder = Path.Combine(Path.GetTempPath(), "pktesting" + Guid.NewGuid().ToString("N")) + Path.DirectorySeparatorChar;
            Directory.CreateDirectory(folder);
            try
            {
                clsDataAccess localData = new clsDataAccess(BrandDatabaseType.SqlLite, folder + "BrabeRen.db3", folder, Guid.Empty, new LocalDataAccessConfiguration(), new CacheOptions());
                Guid configuratorID = Guid.NewGuid();
                using (DbConnection connection = localData.GetDBConnection())
                using (DbCommand command = connection.CreateCommand())
                {
                    // Creates just the Configurators and Versions tables with one row each. The
                    // version row links to the configurator through @Configurator, which the batch
                    // uses twice, and records PK version 101 with working path PK101.
                    command.CommandText = "CREATE TABLE Configurators (ConfiguratorID TEXT, ConfiguratorType INT, ConfiguratorName TEXT, AssemblyName TEXT, ClassName TEXT);" +
                        "CREATE TABLE Versions (VersionID TEXT, ConfiguratorID TEXT, PKVersion INT, IncrementalPKType INT, WorkingPath TEXT);" +
                        "INSERT INTO Configurators VALUES (@Configurator, 1, 'Windows', 'WeltaRia.Client.dll', 'WeltaRia.WindowAndDoorConfigurator');" +
                        "INSERT INTO Versions VALUES (@Version, @Configurator, 101, 2, 'PK101');";
                    // One parameter object serves both uses of @Configurator in the batch.
                    DBFactory.AddParameterGuid(command, "@Configurator", configuratorID, DataProviderType.SQLite);
                    DBFactory.AddParameterGuid(command, "@Version", Guid.NewGuid(), DataProviderType.SQLite);
                    command.ExecuteNonQuery();
                }
                clsApplicationObject appObject = new clsApplicationObject { User = new clsUser(), AppConfig = new clsApplicationConfiguration(), DataAccess = localData, LocalDataAccess = localData };
                clsQuotation quote = new clsQuotation { QuoteHeader = new clsQuoteHeader() };

                // GetNewestVersion reads back the version row for this configurator ID. The
                // CallConfigurator built from it is tied to that version, and the test expects
                // UseLatestPK to be false.
                CallConfigurator configurator = CommonFunctions.GetCallConfigurator(localData.GetNewestVersion(configuratorID), appObject, quote, IntPtr.Zero);
                Assert.False(configurator.UseLatestPK);
                // Creating the configuration has to load the assembly and class named in the
                // configurator row. The test expects this to fail with an ApplicationException
                // that names the class.
                ApplicationException error = Assert.Throws<ApplicationException>(() => configurator.CreateCustomUseConfiguratorNoDomain(Guid.Empty, 5, null, null));
                Assert.Contains("WeltaRia.WindowAndDoorConfigurator", error.Message);
            }
            finally
            {
                // Pooled SQLite connections can keep the database file open after the using
                // blocks, which would make the recursive delete fail.
                System.Data.SQLite.SQLiteConnection.ClearAllPools();
                Directory.Delete(folder, true);
            }
        }

        [Fact]
        public void PriceModMatchesWithinTheInclusivePercentageRangeOnly()
        {
            // The range runs from -5 to +5 percent around the expected value passed below, 100.
            PkTestingClass testing = new PkTestingClass { UsePercentagesRange = true, PricingTolTgtModLo = -5, PricingTolTgtModHi = 5 };
            bool match = false, exact = false;
            ArrayList matched = new ArrayList();

            // 106 is 6 percent above 100 and outside the range, so no match is reported.
            CommonFunctions.CompareAndFindExactMatch(ref match, ref exact, ref matched, new clsNameValueVisible("Grille", "106"), 100, testing);
            Assert.False(match);

            // 95 sits exactly on the -5 percent edge, so the bounds are inclusive. It counts as a
            // match but not an exact one, and the modifier is appended to the matched list.
            CommonFunctions.CompareAndFindExactMatch(ref match, ref exact, ref matched, new clsNameValueVisible("Grille", "95"), 100, testing);
            Assert.True(match && !exact);
            Assert.Single(matched);
        }

        [Fact]
        public void PriceModFailureIsCountedAndTotalPriceFailureIsNot()
        {
            // The assertions bear out an absolute tolerance: a difference of 0.03 passes, and a
            // difference of 0.10 fails.
            PkTestingClass testing = new PkTestingClass { PricingTolerancePriceMod = 0.05, PricingToleranceTotalPrice = 0.05 };
            StringBuilder messages = new StringBuilder();
            int failures = 0;

            // 10.03 differs from 10.00 by 0.03, which is within 0.05, so no failure is counted.
            CommonFunctions.BuildModFailMsg(10.00, 10.03, "Grille", ref messages, 3, ref failures, testing);
            Assert.Equal(0, failures);
            // A difference of 0.10 exceeds the tolerance. The count rises to 1, and the message
            // names the modifier and the line number passed in, 3.
            CommonFunctions.BuildModFailMsg(10.00, 10.10, "Grille", ref messages, 3, ref failures, testing);
            Assert.Equal(1, failures);
            Assert.Contains("Price mod Grille(Line 3) does not match the value from PK1", messages.ToString());

            // The total differs by 1, well over its tolerance, so a message is appended. The count
            // stays at 1 because BuildPriceFailMsg takes no counter.
            CommonFunctions.BuildPriceFailMsg(100, 101, ref messages, testing);
            Assert.Equal(1, failures);
            Assert.Contains("Prices do not match", messages.ToString());
        }

        [Fact]
        public void TestsFromQuoteLinesTakeTheirVersionAndPricesAndSyncOnlyUnitPrices()
        {
            clsLineItemMaster unit = new clsLineItemMaster { NumberForDisplay = 2, ProductKnowledgeVer = 41 };
            foreach (double price in new[] { 100.004, 50.004 })
            {
                // Each unit line's customer list price is twice its list price, so the customer
                // total below doubles too.
                clsLineItem line = new clsLineItem { ConfiguratorType = ConfiguratorTypes.Unit, ProductCode = "DH", ListPrice = price, CustomerListPrice = price * 2 };
                line.PricingModifiers.Add(new clsNameValueVisible("Base", price.ToString()));
                line.PricingModifiersCustomer.Add(new clsNameValueVisible("Grille", "5"));
                unit.LineItems.Add(line);
            }
            clsLineItemMaster part = new clsLineItemMaster { NumberForDisplay = 3, ProductKnowledgeVer = 41 };
            part.LineItems.Add(new clsLineItem { ConfiguratorType = ConfiguratorTypes.Part, ProductCode = "P1" });

            // Both masters belong to quote Q7 and each becomes one test in test group 9. This call
            // passes false as the first flag, which leaves PKVersion at 0.
            PKTestList tests = CommonFunctions.CreatePKTestsFromLineItemMaster(new System.Collections.Generic.List<LineItemMasterWrapper> { new LineItemMasterWrapper(unit, "Q7"), new LineItemMasterWrapper(part, "Q7") }, 9, false, false, true);

            // The price is the sum of the master's line list prices, rounded to two places:
            // 100.004 + 50.004 = 150.008 gives 150.01, and the customer sum of 300.016 gives
            // 300.02. The name joins the quote number and the display number, and the new test
            // carries ID -1.
            Assert.Equal(new object[] { "Quote: Q7 LineItem: 2", 9, -1, "DH", true, 0, 150.01, 300.02 },
                new object[] { tests[0].Name, tests[0].PKTestGroupID, tests[0].PKTestID, tests[0].ProductCode, tests[0].SyncPrice, tests[0].PKVersion, tests[0].Price, tests[0].PriceCustomer });
            // Modifiers from all of the master's lines go into one list. ModOrder counts from 0
            // across that whole list, while LineItemNumber is the 1-based position of the line
            // each modifier came from.
            Assert.Equal(new[] { "Base 0 1", "Base 1 2" }, tests[0].PriceMods.Select(m => m.ModName + " " + m.ModOrder + " " + m.LineItemNumber));
            Assert.Equal(new[] { "Grille 0 1", "Grille 1 2" }, tests[0].PriceModsCustomer.Select(m => m.ModName + " " + m.ModOrder + " " + m.LineItemNumber));
            // Only the unit master's test syncs prices; the part master's test does not.
            Assert.False(tests[1].SyncPrice);
            // With the first flag true, the test takes the master's PK version, 41, instead of 0.
            Assert.Equal(41, CommonFunctions.CreatePKTestsFromLineItemMaster(new System.Collections.Generic.List<LineItemMasterWrapper> { new LineItemMasterWrapper(part, "Q7") }, 9, true, false, false)[0].PKVersion);
        }
    }
}
