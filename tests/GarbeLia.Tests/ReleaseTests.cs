/*
 * Feeds DataTable readers into the fill methods behind the release screens and checks what they
 * build. Release information groups rows by quote in first-seen order and skips rows without a
 * quote ID. It keeps a line only while some quantity is known to be left. The delayed release
 * search maps each row to a result and keeps only the note1 entry of the zipped notes.
 */
using System;
using System.Data;
using System.Linq;
using PrineDex;
using TormeVex;
using Xunit;

namespace GarbeLia.Tests
{
    /// <summary>
    /// The release screens read their stored procedures' rows through these fill methods; the
    /// rows are given here as a DataTable's reader.
    /// </summary>
    public class ReleaseTests
    {
        /// <summary>
        /// Note columns are typed byte[] so zipped notes stay bytes. All other columns are object,
        /// so GUIDs, numbers, strings and DBNull go in as given.
        /// </summary>
        private static DataTable Table(params string[] columns)
        {
            var table = new DataTable();
            foreach (string column in columns)
                table.Columns.Add(column, column == "Note" ? typeof(byte[]) : typeof(object));
            return table;
        }

        [Fact]
        public void ReleaseInformation_GroupsLinesByQuote_AndDropsLinesWithNothingLeft()
        {
            Guid q1 = Guid.NewGuid(), q2 = Guid.NewGuid(), master = Guid.NewGuid();
            DataTable rows = Table("QuoteID", "QuoteNumber", "QuoteName", "OriginalQuantity", "UsedQuantity", "LineNumber",
                "LineItemNumber", "LineOneDescription", "Description", "LineItemMasterID", "LineItemID");
            rows.Rows.Add(q1, "100", "Smith", 10, 4, 3, 2, DBNull.Value, "Casement", master, DBNull.Value);
            rows.Rows.Add(q1, "100", "Smith", 5, DBNull.Value, 4, DBNull.Value, "Line one", "Other", master, DBNull.Value);
            // A row with no quote ID is left out entirely.
            rows.Rows.Add(DBNull.Value, "999", "No quote", 1, 0, 1, DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value);
            // Original 2 with used 2 leaves nothing, so this quote keeps no lines.
            rows.Rows.Add(q2, "200", "Jones", 2, 2, 1, DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value);

            QuoteReleaseInformationCollection quotes;
            Assert.True(CustomRemoteDataAccess.FillQuoteReleaseInformationCollection(rows.CreateDataReader(), out quotes));

            Assert.Equal(new[] { q1, q2 }, quotes.Select(q => q.QuoteID));
            Assert.Equal("Smith", quotes[0].QuoteName);
            // The second line has no used quantity, so nothing is known to be available: it is dropped.
            LineItemReleaseInformation line = Assert.Single(quotes[0].LineItems);
            Assert.Equal("3-2", line.Number);
            // With LineOneDescription null, the line's description comes from the Description
            // column.
            Assert.Equal("Casement", line.Description);
            Assert.Equal(10, line.TotalQuantity);
            Assert.Equal(6, line.AvailableQuantity);
            Assert.Equal(6, line.ReleaseQuantity);
            Assert.Equal(master, line.LineItemMasterID);
            // A quote whose every line is used up is still listed, with no lines.
            Assert.Empty(quotes[1].LineItems);
        }

        [Fact]
        public void DelayedReleaseSearch_KeepsOnlyTheQuoteOwnersNote()
        {
            string[] columns = { "QuoteID", "QuoteNumber", "ProjectName", "QuoteName", "ClientName", "Address1", "Address2", "City",
                "State", "PostalCode", "JIAddress1", "JIAddress2", "JICity", "JIState", "JIPostalCode", "Note" };
            DataTable rows = Table(columns);
            Guid quoteID = Guid.NewGuid();
            byte[] notes = Zip.ZipData("<notes><note1>Call before delivery</note1><note2>Internal only</note2></notes>");
            rows.Rows.Add(quoteID, "100", "Lake house", "Smith", "Acme", "1 Main St", null, "Springfield", "IL", "62701",
                "9 Job Rd", null, "Shelbyville", "IL", "62565", notes);
            // A row of nulls with an empty notes blob still yields a result, with null notes.
            rows.Rows.Add(Guid.NewGuid(), "101", null, null, null, null, null, null, null, null, null, null, null, null, null, new byte[0]);

            DelayedReleaseSearchResultCollection results;
            Assert.True(CustomRemoteDataAccess.FillDelayedReleaseSearchResultsCollection(rows.CreateDataReader(),
                new DelayedReleaseSearchParameters(SetupChargeTypeCode.DeferredScreen), out results));

            Assert.Equal(2, results.Count);
            Assert.Equal(quoteID, results[0].QuoteID);
            // Only note1 survives from the unzipped notes, and note2 is dropped.
            Assert.Equal("Call before delivery", results[0].QuoteNotes);
            Assert.Equal("Shelbyville", results[0].JobInfoCity);
            Assert.Null(results[1].QuoteNotes);
        }
    }
}
