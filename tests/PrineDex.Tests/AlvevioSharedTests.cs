/*
 * Tests run AlvevioShared against a real SQLite file that each test instance builds in its own
 * temp folder. The constructor creates the folder and points the app object's data access at a db3
 * file there. It then does a first read and seeds one client's product-group field and three
 * product-group-to-branch rows. The tests narrow a quote's groups across its line items and choose
 * its shipping branch, and check when a branch override leaves the branch alone. They also read
 * and write quote header XML fields and detect the deferred-screen group. Dispose clears SQLite's
 * connection pools before it deletes the folder.
 */
using System;
using System.Collections.Generic;
using System.Data.SQLite;
using System.IO;
using TormeVex;
using TormeVex.Brands;
using TormeVex.NameValue;
using TormeVex.Quotation;
using Xunit;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.ApplicationObject;
using ZALDETIA.LocalDataAccess;
using ZALDETIA.User;

namespace PrineDex.Tests
{
    /// <summary>Product groups and shipping branches read through the app object's local data access.</summary>
    public class AlvevioSharedTests : IDisposable
    {
        /// <summary>
        /// Two branch IDs, random for each run and shared by every test instance; the constructor
        /// maps Doors to South and Windows to both.
        /// </summary>
        private static readonly Guid North = Guid.NewGuid(), South = Guid.NewGuid();
        /// <summary>
        /// Each test instance gets its own folder; the trailing separator lets file names be
        /// appended by plain concatenation.
        /// </summary>
        private readonly string m_sFolder = Path.Combine(Path.GetTempPath(), "prinedex" + Guid.NewGuid().ToString("N")) + Path.DirectorySeparatorChar;
        /// <summary>
        /// xUnit builds a new instance for each test, so the security XML one test sets on this
        /// user does not reach another.
        /// </summary>
        private readonly clsApplicationObject m_oApp = new clsApplicationObject { User = new clsUser() };
        private readonly Guid m_gClientID = Guid.NewGuid();

        public AlvevioSharedTests()
        {
            Directory.CreateDirectory(m_sFolder);
            string file = m_sFolder + "BrabeRen.db3";
            // The data access and the raw connection below open the same db3 file, so rows
            // inserted directly are what AlvevioShared later reads through m_oApp.
            m_oApp.DataAccess = new clsDataAccess(BrandDatabaseType.SqlLite, file, m_sFolder, Guid.Empty, new LocalDataAccessConfiguration(), new CacheOptions());
            // The first read creates the local tables.
            Assert.Equal(string.Empty, m_oApp.DataAccess.GetClientExtraField(m_gClientID, 16));
            // Seeding goes through a separate connection built from the same connection-string
            // helper, and only after the first read above.
            using (SQLiteConnection connection = new SQLiteConnection(DBFactory.GetConnectionString(BrandDatabaseType.SqlLite, file, null)))
            {
                connection.Open();
                // Extra field 16 holds the client's groups with a stray space and an empty entry;
                // the first test expects Windows, Doors, Trim, so both are dropped.
                Insert(connection, "INSERT INTO Clients (ClientID, ExtraField16) VALUES (?, ?)", m_gClientID, "Windows, Doors,,Trim");
                Insert(connection, "INSERT INTO ProductGroupShippingBranches (ProductGroupName, ShippingBranchID) VALUES (?, ?)", "Doors", South);
                // Windows gets two branch rows; the first test expects it to resolve to North, the
                // row inserted first.
                Insert(connection, "INSERT INTO ProductGroupShippingBranches (ProductGroupName, ShippingBranchID) VALUES (?, ?)", "Windows", North);
                Insert(connection, "INSERT INTO ProductGroupShippingBranches (ProductGroupName, ShippingBranchID) VALUES (?, ?)", "Windows", South);
            }
        }

        /// <summary>
        /// Binds the values in order to the ? placeholders, typing a Guid as DbType.Guid and every
        /// other value as a string.
        /// </summary>
        private static void Insert(SQLiteConnection connection, string sql, params object[] values)
        {
            SQLiteCommand command = new SQLiteCommand(sql, connection);
            foreach (object value in values)
                command.Parameters.Add(new SQLiteParameter { Value = value, DbType = value is Guid ? System.Data.DbType.Guid : System.Data.DbType.String });
            command.ExecuteNonQuery();
        }

        public void Dispose()
        {
            // A pooled connection could still hold the db3 file open, and the recursive delete
            // would then fail.
            SQLiteConnection.ClearAllPools();
            Directory.Delete(m_sFolder, true);
        }

        /// <summary>
        /// Builds a master with one line item; a non-null group goes into that item's ProductGroup
        /// extra field with a trailing space, and the associated groups go onto the master.
        /// </summary>
        private static clsLineItemMaster Line(string productGroup, params string[] associated)
        {
            clsLineItemMaster lim = new clsLineItemMaster();
            clsLineItem item = new clsLineItem();
            if (productGroup != null)
                item.ExtraDataClass.ExtraFields.Add(new clsNameValue("ProductGroup", productGroup + " "));
            lim.LineItems.Add(item);
            lim.AssociatedProductGroups.AddRange(associated);
            return lim;
        }

        [Fact]
        public void QuoteGroupsNarrowToWhatEveryLineAllowsAndPickTheBranch()
        {
            clsQuotation quote = new clsQuotation { ClientID = m_gClientID };
            // The base groups come from client extra field 16, seeded in the constructor.
            quote.BaseProductGroups = AlvevioShared.GetProductGroupsForClient(quote.ClientID, m_oApp);
            Assert.Equal(new[] { "Windows", "Doors", "Trim" }, quote.BaseProductGroups);

            // Each line narrows the groups: no field and no list allows all three, and
            // Windows,Doors leaves Windows and Doors. The Windows/Trim list leaves Windows, the
            // deleted Trim line is skipped, and the Trim-only line would leave none.
            clsLineItemMaster any = Line(null);
            clsLineItemMaster doorsOrWindows = Line("Windows,Doors");
            clsLineItemMaster windows = Line(null, "Windows", "Trim");
            clsLineItemMaster deleted = Line("Trim");
            deleted.Deleted = true;
            clsLineItemMaster trimOnly = Line(null, "Trim");
            quote.LineItemMasters.AddRange(new[] { any, doorsOrWindows, windows, deleted, trimOnly });

            Assert.True(AlvevioShared.CalculateAssociatedProductGroups(quote, m_oApp));

            Assert.Equal(new[] { "Windows" }, quote.AssociatedProductGroups);
            // The last line would leave no group at all, so it is canceled instead.
            Assert.Equal(StopTypeEnum.LineCanceled, trimOnly.StopType);
            Assert.Equal(StopTypeEnum.NOSTOP, windows.StopType);
            // With Windows the only group left, the branch becomes North even though Windows also
            // maps to South.
            Assert.Equal(North, quote.ShippingBranchID);
            // The same group again moves nothing.
            Assert.False(AlvevioShared.SetQuoteShippingBranchId("Windows", quote, false, m_oApp));

            // A space after a comma is no part of the group's name.
            quote.LineItemMasters.Clear();
            quote.LineItemMasters.Add(Line("Trim, Doors"));
            AlvevioShared.CalculateAssociatedProductGroups(quote, m_oApp);
            // The result follows the base order, Doors before Trim, not the line's order. It is
            // worked out again from the base groups, not from the earlier Windows.
            Assert.Equal(new[] { "Doors", "Trim" }, quote.AssociatedProductGroups);
        }

        [Fact]
        public void ShippingBranchStaysWhenTheUserMayOverrideItOrTheGroupHasNone()
        {
            // The quote starts on North, and the security XML grants the branch override right.
            clsQuotation quote = new clsQuotation { ShippingBranchID = North };
            m_oApp.User.SecurityXML = "<Security><OverrideShippingBranchBrandLock value=\"1\" /></Security>";
            // With the right held and the boolean argument false, Doors leaves the branch alone
            // and the call returns false.
            Assert.False(AlvevioShared.SetQuoteShippingBranchId("Doors", quote, false, m_oApp));
            Assert.Equal(North, quote.ShippingBranchID);

            // With it true, a group with no branch row (Trim) still changes nothing, while Doors
            // moves the quote to its only branch, South.
            Assert.False(AlvevioShared.SetQuoteShippingBranchId("Trim", quote, true, m_oApp));
            Assert.Equal(North, quote.ShippingBranchID);
            Assert.True(AlvevioShared.SetQuoteShippingBranchId("Doors", quote, true, m_oApp));
            Assert.Equal(South, quote.ShippingBranchID);
        }

        [Fact]
        public void QuoteHeaderFieldsAreReadAndWrittenOnlyWhereTheyExist()
        {
            // Header XML with an empty PONumber element, a custom Route field and a shipping City
            // held in a Value attribute.
            clsQuotation quote = new clsQuotation { QuoteHeader = new clsQuoteHeader { QuoteHeaderXML =
                "<QuoteHeaderXML><QuoteHeaderData><QuoteHeader><PONumber /><customcontrol><CustomQuoteHeader><Route>A</Route></CustomQuoteHeader></customcontrol></QuoteHeader></QuoteHeaderData>" +
                "<Shipping><ShippingAddress><City Value=\"Lyon\" /></ShippingAddress></Shipping></QuoteHeaderXML>" } };

            AlvevioShared.UpdateQuoteHeaderFieldValue(quote, "PONumber", "PO-1");
            // A field the header does not contain is not added.
            AlvevioShared.UpdateQuoteHeaderFieldValue(quote, "Missing", "x");
            AlvevioShared.UpdateCustomQuoteHeaderFieldValue(quote, "Route", "B");

            string xml = quote.QuoteHeader.QuoteHeaderXML;
            // PONumber is read back with its full path and "Value" as the third argument, the same
            // form the City field uses.
            Assert.Equal("PO-1", AlvevioShared.GetXMLFieldValue(xml, "QuoteHeaderXML/QuoteHeaderData/QuoteHeader/PONumber", "Value"));
            Assert.DoesNotContain("Missing", xml);
            Assert.Equal("B", AlvevioShared.GetCustomQuoteHeaderFieldValue(xml, "Route"));
            Assert.Equal("Lyon", AlvevioShared.GetShippingAddressQuoteHeaderFieldValue(xml, "City"));
            // A shipping field that is absent reads as an empty string.
            Assert.Equal(string.Empty, AlvevioShared.GetShippingAddressQuoteHeaderFieldValue(xml, "State"));
        }

        [Fact]
        public void DeferredScreenIsTheDSProductGroup()
        {
            clsLineItem item = new clsLineItem();
            item.ExtraFields[10] = "DS";
            Assert.True(AlvevioShared.HasDeferredScreen(item));
            // The match is case-sensitive: lowercase ds is not a deferred screen.
            item.ExtraFields[10] = "ds";
            Assert.False(AlvevioShared.HasDeferredScreen(item));
        }
    }
}
