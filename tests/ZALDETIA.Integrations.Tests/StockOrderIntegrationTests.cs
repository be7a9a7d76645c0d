/*
 * Exercises the CSV export layer on temporary folders. IntegrationFile turns rows cloned from a
 * template IntegrationRow into comma-separated lines. StockOrderIntegration reads a quote's line
 * item masters and their line items, writing one L row per line item followed by C rows that carry
 * its description in 48-character pieces. The stock order tests route output through a user's
 * OrderIntegrationExportPath preference, read back QuoteNumber.csv and delete the folder
 * afterward. When validation fails, RunIntegration is expected to return false with an error
 * message and write no file.
 */
using System;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Threading;
using TormeVex.NameValue;
using TormeVex.Quotation;
using Xunit;
using ZALDETIA.ApplicationObject;
using ZALDETIA.Integrations;
using ZALDETIA.User;

namespace ZALDETIA.Integrations.Tests
{
    public class IntegrationFileTests
    {
        /// <summary>
        /// Three fields: a plain column, one with a MaxLength of 10 and one with a format string,
        /// so that both NewRow copying and SaveFile formatting can be checked.
        /// </summary>
        private static IntegrationRow Layout()
        {
            return new IntegrationRow
            {
                new IntegrationField { FieldName = "L" },
                new IntegrationField { FieldName = "desc", MaxLength = 10 },
                new IntegrationField { FieldName = "price", Format = "{0:0.00}" }
            };
        }

        [Fact]
        public void SaveFile_WritesEachRowAsCsvIntoNewFolders()
        {
            // A unique folder under the temp path keeps runs apart, and the file sits two levels
            // below it, so SaveFile has to create the missing folders.
            string root = Path.Combine(Path.GetTempPath(), "IntegrationsTests" + Guid.NewGuid().ToString("N"));
            string path = Path.Combine(root, "a", "b", "Q100.csv");
            try
            {
                var file = new IntegrationFile(Layout());
                var row = file.NewRow();
                row["L"].FieldValue = "L";
                // On save the comma and the line break each become a space, so the text comes out
                // as Oak  2 panes white with two spaces. At 18 characters it is longer than the
                // field's MaxLength of 10, so saving does not cut it.
                row["desc"].FieldValue = "Oak, 2 panes" + Environment.NewLine + "white";
                // A decimal of 12.5 passed through {0:0.00} is written as 12.50.
                row["price"].FieldValue = 12.5m;
                file.Add(row);
                // An untouched row writes every field empty, which gives two commas for three
                // fields.
                file.Add(file.NewRow());

                file.SaveFile(path);
                // Saving twice and still reading two lines shows that SaveFile replaces the file
                // rather than appending to it.
                file.SaveFile(path);

                Assert.Equal(new[] { "L,Oak  2 panes white,12.50", ",," }, File.ReadAllLines(path));
            }
            finally
            {
                // Deleting the root recursively removes the nested folders and the file, even when
                // an assertion failed.
                if (Directory.Exists(root)) Directory.Delete(root, true);
            }
        }

        [Fact]
        public void Row_KeepsTheTemplatesFieldsAndRejectsUnknownNames()
        {
            var template = Layout();
            // A value on the template checks that NewRow copies field settings but not field
            // values.
            template["desc"].FieldValue = "template value";
            var row = new IntegrationFile(template).NewRow();

            Assert.Null(row["desc"].FieldValue);
            Assert.Equal(10, row["desc"].MaxLength);
            Assert.Equal("L,desc,price", row.GetCSVHeaderRow());
            // An unknown field name throws IndexOutOfRangeException, and its message lists the
            // row's field names.
            var ex = Assert.Throws<IndexOutOfRangeException>(() => row["qty"]);
            Assert.Contains("L,desc,price", ex.Message);
            // A row with no fields gives an empty CSV line.
            Assert.Equal("", new IntegrationRow().GetCSVRow());
        }
    }

    public class StockOrderIntegrationTests
    {
        private static clsLineItem Line(int number, string description, CanceledStatus canceled, double dealerPrice, double customerPrice)
        {
            return new clsLineItem { Number = number, Description = description, Canceled = canceled, DealerPrice = dealerPrice, CustomerPrice = customerPrice };
        }

        /// <summary>
        /// The export folder comes from the user's application preferences, reached through
        /// AppObject; RunIntegration needs both AppObject and Quote to be set.
        /// </summary>
        private static StockOrderIntegration Integration(string exportPath, clsQuotation quote)
        {
            var user = new clsUser();
            user.ApplicationPreferences.OrderIntegrationExportPath = exportPath;
            return new StockOrderIntegration { AppObject = new clsApplicationObject { User = user }, Quote = quote };
        }

        /// <summary>
        /// Runs the export into a fresh temp folder. If the export reports false, the test fails
        /// with the returned error text; otherwise it returns the lines of QuoteNumber.csv before
        /// the folder is removed.
        /// </summary>
        private static string[] Run(clsQuotation quote)
        {
            string folder = Path.Combine(Path.GetTempPath(), "StockOrder" + Guid.NewGuid().ToString("N"));
            try
            {
                string error;
                Assert.True(Integration(folder, quote).RunIntegration(null, out error), error);
                Assert.Equal("", error);
                return File.ReadAllLines(Path.Combine(folder, quote.QuoteNumber + ".csv"));
            }
            finally
            {
                if (Directory.Exists(folder)) Directory.Delete(folder, true);
            }
        }

        [Fact]
        public void RunIntegration_WritesALineRowAndItsCommentRowsForEveryItemNumberedAcrossTheQuote()
        {
            var door = Line(1, "Oak, door\r\nwhite", CanceledStatus.Active, 10.5, 12.25);
            // The Integration_Short_Description extra field replaces the description in the L row,
            // with its tilde gone, while the C rows still use the full description.
            door.ExtraDataClass.ExtraFields.Add(new clsNameValue("Integration_Short_Description", "Oak~ door"));
            // A canceled child line under the door. The expected output gives it its own L row,
            // numbered 2, with an empty description and no C rows.
            door.LineItems.Add(Line(2, "Canceled handle", CanceledStatus.Canceled, 1, 2));
            var first = new clsLineItemMaster { Number = 1, Quantity = 2 };
            first.LineItems.Add(door);
            var second = new clsLineItemMaster { Number = 2, Quantity = 1 };
            // A 51-character description, 48 As then BBB, which splits into comment rows [1] and
            // [2].
            second.LineItems.Add(Line(1, new string('A', 48) + "BBB", CanceledStatus.Active, 3, 4));
            var quote = new clsQuotation { QuoteNumber = "Q100" };
            quote.LineItemMasters.Add(first);
            quote.LineItemMasters.Add(second);

            var culture = Thread.CurrentThread.CurrentCulture;
            // German culture writes decimals with a comma, so the expected 10.5 and 12.25 show
            // that prices are written with a period whatever the thread culture is.
            Thread.CurrentThread.CurrentCulture = new CultureInfo("de-DE");
            string[] lines;
            try
            {
                lines = Run(quote);
            }
            finally
            {
                // The original culture is restored in finally so that later code on this thread is
                // not affected.
                Thread.CurrentThread.CurrentCulture = culture;
            }

            Assert.Equal(new[]
            {
                "L,1,N,,Oak door UI:Q100_1_1,3644,10.5,12.25,2,Y,22209,,,,",
                "C,[1]Oak door white,Y,Y",
                "L,2,N,,,3644,1,2,2,Y,22209,,,,",
                "L,3,N,," + new string('A', 48) + "BBB UI:Q100_2_1,3644,3,4,1,Y,22209,,,,",
                "C,[1]" + new string('A', 48) + ",Y,Y",
                "C,[2]BBB,Y,Y"
            }, lines);
        }

        [Fact]
        public void RunIntegration_CutsALongDescriptionTo768CharactersKeepingTheLineId()
        {
            var lim = new clsLineItemMaster { Number = 2, Quantity = 1 };
            lim.LineItems.Add(Line(3, new string('x', 800), CanceledStatus.Active, 0, 0));
            var quote = new clsQuotation { QuoteNumber = "Q1" };
            quote.LineItemMasters.Add(lim);

            string[] lines = Run(quote);

            // The fifth comma-separated field is the description: 755 x characters, the
            // 10-character suffix " UI:Q1_2_3" and then "...", for 768 in all.
            string description = lines[0].Split(',')[4];
            Assert.Equal(768, description.Length);
            Assert.EndsWith("x UI:Q1_2_3...", description);
            // One L row plus 16 C rows. The comment text is also capped at 768 characters: 15 full
            // rows of 48 hold 720 x, and row [16] holds the last 45 x plus "..." to reach 48.
            Assert.Equal(17, lines.Length);
            Assert.Equal("C,[16]" + new string('x', 45) + "...,Y,Y", lines[16]);
        }

        [Fact]
        public void RunIntegration_RefusesAQuoteItCannotExportAndWritesNothing()
        {
            string error;
            // With neither AppObject nor Quote set, both missing objects are reported, each
            // message followed by a newline.
            Assert.False(new StockOrderIntegration().RunIntegration(null, out error));
            Assert.Equal("AppObject object is required." + Environment.NewLine + "Quote object is required." + Environment.NewLine, error);

            string folder = Path.Combine(Path.GetTempPath(), "StockOrder" + Guid.NewGuid().ToString("N"));
            // A quote without a QuoteNumber is refused.
            Assert.False(Integration(folder, new clsQuotation()).RunIntegration(null, out error));
            Assert.StartsWith("Quote number needs to set before exporting.", error);

            var big = new clsQuotation { QuoteNumber = "Q2" };
            // 1000 masters is one over the limit of 999.
            big.LineItemMasters.AddRange(Enumerable.Range(0, 1000).Select(i => new clsLineItemMaster()));
            Assert.False(Integration(folder, big).RunIntegration(null, out error));
            Assert.StartsWith("A Quote cannot exceed 999 Line Item Masters.", error);
            // The folder was never created, so none of the refused runs wrote anything.
            Assert.False(Directory.Exists(folder));
        }

        [Fact]
        public void RunIntegration_WithoutAnExportPathWritesBesideTheLibraryAndReportsAFailedSave()
        {
            var quote = new clsQuotation { QuoteNumber = "StockOrderTest" };
            // With an empty export path, the file is expected in the folder of the assembly that
            // holds StockOrderIntegration, named after the quote number.
            string besideLibrary = Path.Combine(Path.GetDirectoryName(typeof(StockOrderIntegration).Assembly.Location), "StockOrderTest.csv");
            string error;
            try
            {
                Assert.True(Integration("", quote).RunIntegration(null, out error));
                Assert.True(File.Exists(besideLibrary));
            }
            finally
            {
                // Removes the file written beside the assembly so that later runs start without
                // it.
                File.Delete(besideLibrary);
            }

            // GetTempFileName creates a file, so using its path as the export folder makes the
            // save fail; RunIntegration then returns false with a non-empty error.
            string notAFolder = Path.GetTempFileName();
            try
            {
                Assert.False(Integration(notAFolder, quote).RunIntegration(null, out error));
                Assert.NotEqual("", error);
            }
            finally
            {
                File.Delete(notAFolder);
            }
        }

        [Fact]
        public void FormatString_RemovesCommasAndTildesAndFlattensLineBreaks()
        {
            // The text Oak, followed by a no-break space and a tilde comes out as Oak left with
            // one ordinary space, and each line break, whether \r\n or \n, becomes a single space.
            Assert.Equal("2 x 3 Oak left hinge", new StockOrderIntegration().FormatString("2 x 3\r\nOak,\u00A0~left\nhinge"));
        }
    }
}
