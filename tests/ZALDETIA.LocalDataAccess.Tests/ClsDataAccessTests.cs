/*
 * Exercises clsDataAccess against a SQLite database created for each test. It covers contact
 * searches over plain and encrypted columns, user and per-quote disclaimers, deferred conversion
 * flags updated by ID, and loading a quote by number with its line items and linked quotes. Rows
 * are often inserted with raw SQL through LocalDatabase.Execute, so the reading side is tested
 * against exact column values.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using TormeVex;
using TormeVex.Quotation;
using TormeVex.Security;
using Xunit;

namespace ZALDETIA.LocalDataAccess.Tests
{
    public class ClsDataAccessTests : IDisposable
    {
        /// <summary>
        /// The same key encrypts the test rows and is passed to SearchForContacts, so encrypted
        /// columns can be matched and read back.
        /// </summary>
        private const string Key = "0123456789ABCDEF";
        private readonly LocalDatabase db = new LocalDatabase();

        public void Dispose() { db.Dispose(); }

        /// <summary>
        /// Builds a search list with a single field and value.
        /// </summary>
        private static SearchParmList Search(string field, string value)
        {
            return new SearchParmList { new SearchParm(field, value) };
        }

        [Fact]
        public void ContactsAreFoundByPlainOrEncryptedFields()
        {
            Encryption encryption = new Encryption(Key);
            // Brand discounts are stored as zipped XML in a blob, and the search is expected to
            // unzip them into ShipBrandDiscounts.
            byte[] discounts = Zip.ZipData("<BrandDiscounts><BrandDiscount Brand=\"Oak\" Discount=\"0.25\"/></BrandDiscounts>");
            db.Execute("INSERT INTO Contacts (ClientID, ShipName, ShipFirstName, ShipLastName, ShipDiscount, BillingAsShip, HavePreferences, CustAccountID, ShipBrandDiscountsComp) VALUES (?, 'Smith Co', 'Ann', 'Smith', 0.1, 1, 0, 42, ?)", Guid.NewGuid(), discounts);
            // This contact's ship name exists only in the encrypted EShipName column; its bill
            // name is stored both plain and encrypted, with different text.
            db.Execute("INSERT INTO Contacts (ClientID, EShipName, BillName, EBillName) VALUES (?, ?, 'plain', ?)", Guid.NewGuid(), encryption.Encrypt("Smyth Ltd"), encryption.Encrypt("secret"));
            db.Execute("INSERT INTO Contacts (ClientID, ShipName) VALUES (?, 'Jones')", Guid.NewGuid());
            clsDataAccess access = db.Open();
            // Naming ShipName as encrypted lets the search look in EShipName as well.
            List<string> encrypted = new List<string> { "ShipName" };

            // The pattern Sm* finds only the plain Smith row, not the encrypted Smyth Ltd.
            ClientsStruct smith = access.SearchForContacts(Search("ShipName", "Sm*"), Key, encrypted).Single();
            Assert.Equal("Smith Co", smith.ShipName);
            // The DOUBLE 0.1 is read as a float, and the INT flags 1 and 0 become true and false.
            Assert.Equal(0.1f, smith.ShipDiscount);
            Assert.True(smith.BillingSameAsShipping);
            Assert.False(smith.HavePreferences);
            Assert.Equal(42, smith.CustAccountID);
            Assert.Equal(0.25f, smith.ShipBrandDiscounts["Oak"]);
            // ContactName joins ShipFirstName and ShipLastName with a space.
            Assert.Equal("Ann Smith", smith.ContactName);

            // The whole value finds the row whose ship name exists only in encrypted form.
            ClientsStruct smyth = access.SearchForContacts(Search("ShipName", "Smyth Ltd"), Key, encrypted).Single();
            Assert.Equal("Smyth Ltd", smyth.ShipName);
            // With a key, the decrypted EBillName is returned rather than the plain BillName.
            Assert.Equal("secret", smyth.BillName);

            // With the key, * matches all three rows.
            Assert.Equal(3, access.SearchForContacts(Search("ShipName", "*"), Key, encrypted).Count);
            // Without a key the encrypted columns are neither searched nor read.
            Assert.Equal(new[] { "Smith Co", "Jones" }, access.SearchForContacts(Search("ShipName", "*"), "", null).Select(c => c.ShipName));
            // An empty search value still returns the Smyth row at index 1, and without a key its
            // BillName comes from the plain column.
            Assert.Equal("plain", access.SearchForContacts(Search("ShipName", ""), "", null)[1].BillName);
            // A field name carrying extra SQL is refused with ArgumentException.
            Assert.Throws<ArgumentException>(() => access.SearchForContacts(Search("ShipName; DROP TABLE Contacts", "x"), "", null));
        }

        [Fact]
        public void DisclaimersAreKeptPerUserAndPerQuote()
        {
            clsDataAccess access = db.Open();
            Guid quote = Guid.NewGuid(), other = Guid.NewGuid();
            // With nothing saved, the disclaimer is an empty string rather than null.
            Assert.Equal("", access.GetDisclaimer());
            access.SaveDisclaimer("General terms");
            access.SaveDisclaimer("New terms");
            Assert.Equal("New terms", access.GetDisclaimer());
            // Two saves leave one AppPreferences row, so the second save updated the first. SQLite
            // returns COUNT(*) as a long.
            Assert.Equal(1L, db.Execute("SELECT COUNT(*) FROM AppPreferences"));
            // Saving an empty string clears the disclaimer.
            access.SaveDisclaimer("");
            Assert.Equal("", access.GetDisclaimer());

            access.SaveDisclaimer("Quote terms", quote);
            access.SaveDisclaimer("Other terms", other);
            // Quote disclaimers are kept per quote id, and saving again for the same quote
            // replaces its text.
            access.SaveDisclaimer("Quote terms 2", quote);
            Assert.Equal("Quote terms 2", access.GetQuoteDisclaimer(quote));
            Assert.Equal("Other terms", access.GetQuoteDisclaimer(other));
            Assert.Equal("", access.GetQuoteDisclaimer(Guid.NewGuid()));
            // A new clsDataAccess on the same file still reads the cleared user disclaimer, so the
            // quote disclaimers did not set it.
            Assert.Equal("", db.Open().GetDisclaimer());
        }

        [Fact]
        public void DeferredConversionsAreInsertedOrUpdatedById()
        {
            clsDataAccess access = db.Open();
            Assert.True(access.SaveDeferredConversionData(new DeferredConversionDataList
            {
                new DeferredConversionData { ID = 1, Name = "Prices", Completed = false },
                new DeferredConversionData { ID = 2, Name = "Images", Completed = true }
            }));
            // Saving ID 1 again updates its Completed flag without adding a row. ID 2, absent from
            // this list, keeps its stored values.
            access.SaveDeferredConversionData(new DeferredConversionDataList { new DeferredConversionData { ID = 1, Name = "Prices", Completed = true } });
            DeferredConversionDataList stored = access.GetDeferredConversionData();
            // Sorting by ID keeps the assertion independent of the order the rows are read in.
            Assert.Equal(new[] { "1 Prices True", "2 Images True" }, stored.OrderBy(d => d.ID).Select(d => d.ID + " " + d.Name + " " + d.Completed));
        }

        [Fact]
        public void QuotesLoadByNumberWithTheirLinksAndLines()
        {
            clsDataAccess access = db.Open();
            clsQuotation saved = new clsQuotation { QuotationID = Guid.NewGuid(), ClientID = Guid.NewGuid(), ProjectName = "Lake house" };
            clsLineItemMaster line = new clsLineItemMaster();
            line.LineItems.Add(new clsLineItem());
            saved.AddLineItemMaster(line);
            Guid history;
            // AddSmartQuote saves the quote with its line item master and hands back a Guid
            // through history, which this test does not use.
            Assert.True(access.AddSmartQuote(saved, db.UserID, out history));
            Guid parent = Guid.NewGuid(), child = Guid.NewGuid();
            // The quote number is written straight into the Quotes row so that LoadQuote can find
            // the quote as Q-100.
            db.Execute("INSERT INTO Quotes (QuoteID, QuoteNumber) VALUES (?, 'Q-100')", saved.QuotationID);
            // A parent link with a comment, the parent's number and ChildType 1, which reads back
            // as ChildQuoteTypes.Revision.
            db.Execute("INSERT INTO QuotesToQuotes (ParentQuoteID, ChildQuoteID, comment, Parentquotenumber, ChildType) VALUES (?, ?, 'revised', 'Q-099', 1)", parent, saved.QuotationID);
            // A child link from this quote to another id.
            db.Execute("INSERT INTO QuotesToQuotes (ParentQuoteID, ChildQuoteID, Childquotenumber) VALUES (?, ?, 'Q-101')", saved.QuotationID, child);

            clsQuotation quote = new clsQuotation();
            // Loading by number fills the quote passed by ref.
            Assert.True(access.LoadQuote(ref quote, "Q-100"));
            Assert.Equal(saved.QuotationID, quote.QuotationID);
            Assert.Equal(saved.ClientID, quote.ClientID);
            Assert.Equal(line.LineItemMasterID, quote.LineItemMasters.Single().LineItemMasterID);
            Assert.Equal(1, quote.LineItemMasters[0].LineItemCount());
            // The ProjectName set on the saved quote comes back under ProjectInfo.
            Assert.Equal("Lake house", quote.ProjectInfo.ProjectName);
            QuoteRelationShip up = quote.ParentQuotes.Single();
            Assert.Equal(new object[] { parent, "Q-099", "revised", ChildQuoteTypes.Revision }, new object[] { up.ParentID, up.ParentQuoteNumber, up.Comment, up.ChildType });
            Assert.Equal(child, quote.ChildQuotes.Single().ChildID);
            // LoadedLineItemMasters reads false after this load, even though the masters are
            // present.
            Assert.False(quote.LoadedLineItemMasters);

            clsQuotation header = new clsQuotation { QuotationID = saved.QuotationID };
            // Loading by QuotationID without line information leaves LineItemMasters empty.
            Assert.True(access.LoadQuoteWithoutLineInformation(ref header));
            Assert.Empty(header.LineItemMasters);

            bool fileNotFound = false;
            clsQuotation missing = new clsQuotation { QuotationID = Guid.NewGuid() };
            // An unknown id returns false and sets fileNotFound to true.
            Assert.False(access.LoadQuote(ref missing, true, false, ref fileNotFound));
            Assert.True(fileNotFound);
            // An unknown number also returns false.
            Assert.False(access.LoadQuote(ref missing, "Q-404"));
        }
    }
}
