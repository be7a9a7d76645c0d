/*
 * Exercises loading unit configurations stored zipped in a Save/UnitConfigurations folder beside
 * the local database path, one file per line item master named by its ID. Each test builds that
 * folder under its own temporary root, which Dispose deletes. The tests cover four cases:
 * rewriting the stored line IDs to the master's lines, returning the stored bytes with a request
 * to fix them, skipping canceled lines unless asked, and an absent folder giving an empty string
 * or null.
 */
using System;
using System.IO;
using FENMERO.UnitConfigurationDataAccess;
using TormeVex;
using TormeVex.Quotation;
using Xunit;
using ZALDETIA.ApplicationConfiguration;

namespace FENMERO.UnitConfigurationDataAccess.Tests
{
    /// <summary>Loads configurations saved beside the local database, in a folder each test makes.</summary>
    public class LocalUnitConfigurationDataAccessTests : IDisposable
    {
        /// <summary>
        /// A fresh GUID per test instance keeps repeated or parallel runs from sharing files.
        /// </summary>
        private readonly string _root = Path.Combine(Path.GetTempPath(), "ucda-" + Guid.NewGuid().ToString("N"));

        public void Dispose()
        {
            if (Directory.Exists(_root))
                Directory.Delete(_root, true);
        }

        /// <summary>
        /// Writes the XML zipped under the master's ID. It then returns data access pointed at a
        /// database path in the root whose file the test never creates.
        /// </summary>
        private LocalUnitConfigurationDataAccess Save(clsLineItemMaster master, string xml)
        {
            string dir = Path.Combine(_root, "Save", "UnitConfigurations");
            Directory.CreateDirectory(dir);
            File.WriteAllBytes(Path.Combine(dir, master.LineItemMasterID.ToString()), Zip.ZipData(xml));
            return new LocalUnitConfigurationDataAccess(new LocalUnitConfigurationDataAccessConfiguration(Path.Combine(_root, "Braberen.sdf"), false));
        }

        private static clsLineItemMaster MasterWithLines(params clsLineItem[] lines)
        {
            var master = new clsLineItemMaster();
            master.LineItems.AddRange(lines);
            return master;
        }

        [Fact]
        public void UnitConfiguration_WritesTheLinesIDsIntoTheSavedXml()
        {
            var sub = new clsLineItem();
            var line = new clsLineItem();
            line.LineItems.Add(sub);
            var master = MasterWithLines(line);
            var other = Guid.NewGuid();
            var data = Save(master, $"<Unit><LineItem ID=\"{other}\"><LineItem ID=\"{Guid.NewGuid()}\"/></LineItem></Unit>");

            // The stored IDs are replaced in document order by the line's ID and its sub-line's
            // ID, nested as the lines are. The XML comes back with a space before each
            // self-closing tag.
            Assert.Equal($"<Unit><LineItem ID=\"{line.LineItemID}\"><LineItem ID=\"{sub.LineItemID}\" /></LineItem></Unit>", data.UnitConfiguration(master));
        }

        [Fact]
        public void UnitConfigurationNative_WithoutFix_ReturnsTheFileAndAsksForTheFix()
        {
            var master = MasterWithLines(new clsLineItem());
            var data = Save(master, "<Unit><LineItem ID=\"x\"/></Unit>");

            // Passing false for the fix returns the bytes exactly as stored and sets needFix to
            // true.
            byte[] native = data.UnitConfigurationNative(master, false, out bool needFix);

            Assert.True(needFix);
            Assert.Equal("<Unit><LineItem ID=\"x\"/></Unit>", Zip.UnZipData(native));
        }

        [Fact]
        public void UnitConfigurationNative_SkipsCanceledLinesUnlessAsked()
        {
            var canceled = new clsLineItem { Canceled = CanceledStatus.Canceled };
            var active = new clsLineItem();
            var master = MasterWithLines(canceled, active);
            var data = Save(master, "<Unit><LineItem ID=\"a\"/><LineItem ID=\"b\"/></Unit>");

            // With canceled lines skipped, only the active line takes part, so its ID replaces the
            // first stored ID and b stays. The mismatch of 2 stored against 1 line is recorded on
            // the master.
            string activeOnly = Zip.UnZipData(data.UnitConfigurationNative(master, true, out _));
            // The extra true includes canceled lines, so both stored IDs are replaced in the
            // master's line order.
            string all = Zip.UnZipData(data.UnitConfigurationNative(master, true, out _, true));

            Assert.Contains($"<LineItem ID=\"{active.LineItemID}\" /><LineItem ID=\"b\" />", activeOnly);
            Assert.Equal("The unit configuration holds 2 line items where the line has 1.", master.LineItemControlErrorMessage);
            Assert.Contains($"<LineItem ID=\"{canceled.LineItemID}\" /><LineItem ID=\"{active.LineItemID}\" />", all);
        }

        [Fact]
        public void MissingFolder_GivesNoConfiguration()
        {
            var data = new LocalUnitConfigurationDataAccess(new LocalUnitConfigurationDataAccessConfiguration(Path.Combine(_root, "Braberen.sdf"), false));

            Assert.Equal(string.Empty, data.UnitConfiguration(new clsLineItemMaster()));
            Assert.Null(data.UnitConfigurationNative(new clsLineItemMaster(), true, out bool needFix));
            Assert.False(needFix);
        }
    }
}
