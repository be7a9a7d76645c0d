/*
 * Saves quotes and clients through the store or by direct SQL, then reads them back through other
 * members. The tests find a quote by its number, check that a client's name and integration ID
 * survive an extra-fields save, and check that the client list joins the integration ID to the
 * name. They also check that the project tree's quote list leaves out deleted quotes and child
 * quotes. Most tests use db.Open(); one builds clsDataAccess itself to pass a configuration with
 * PrependClientIDToClientNameInSearch set.
 */
using System;
using System.Linq;
using TormeVex.Quotation;
using Xunit;

namespace ZALDETIA.LocalDataAccess.Tests
{
    /// <summary>The rows the store writes in its Quotes and Clients tables, read back by its other members.</summary>
    public class LocalQuoteAndClientRowsTests : IDisposable
    {
        private readonly LocalDatabase db = new LocalDatabase();

        public void Dispose() { db.Dispose(); }

        [Fact]
        public void ASavedQuoteIsFoundByItsNumber()
        {
            clsDataAccess access = db.Open();
            clsQuotation saved = new clsQuotation { QuotationID = Guid.NewGuid(), QuoteNumber = "Q-7", Status = QuoteStatus.Open };
            Assert.True(access.AddSmartQuote(saved, db.UserID, false, null));

            // An empty quote; LoadQuote with the number "Q-7" fills in the saved quote's ID.
            clsQuotation quote = new clsQuotation();
            Assert.True(access.LoadQuote(ref quote, "Q-7"));
            Assert.Equal(saved.QuotationID, quote.QuotationID);
        }

        [Fact]
        public void AClientKeepsItsNameAndIntegrationIDWhenItsExtraFieldsAreSynced()
        {
            clsDataAccess access = db.Open();
            Guid clientID = Guid.NewGuid();
            // The row is inserted by SQL with a name and integration ID, so the extra-fields save
            // below has to leave those columns as they are.
            db.Execute("INSERT INTO Clients (ClientID, ClientName, IntegrationID) VALUES (?, 'Acme', 'AC-1')", clientID);

            access.SaveClientExtraFields(clientID, new[] { "north", "east" });

            Assert.Equal("AC-1", access.GetClientIntegrationID(clientID));
            Assert.Equal("Acme", access.GetClientBilling(clientID).ClientName);
            // Index 2 gives "east", the second of the two values saved.
            Assert.Equal("east", access.GetClientExtraField(clientID, 2));
        }

        [Fact]
        public void TheHarnessClientListPutsTheIntegrationIDFirstWhenTheSettingSaysSo()
        {
            db.Execute("INSERT INTO Clients (ClientID, ClientName, IntegrationID) VALUES (?, 'Acme', 'AC-1')", Guid.NewGuid());
            var config = new ZALDETIA.ApplicationConfiguration.clsApplicationConfiguration { PrependClientIDToClientNameInSearch = true };
            // Built by hand instead of through db.Open() so the configuration can carry the
            // setting. With it on, each name reads as integration ID, " - ", then client name,
            // e.g. "AC-1 - Acme".
            var access = new clsDataAccess(TormeVex.Brands.BrandDatabaseType.SqlLite, db.DatabaseFile, db.Folder, db.UserID, config, new CacheOptions());

            Assert.Equal(new[] { "AC-1 - Acme" }, access.GetClientsForUser(db.UserID, true, true, TormeVex.ClientFilter.Active).Cast<TormeVex.NameValue.NameGUID>().Select(c => c.Name));
        }

        [Fact]
        public void TheProjectTreeListsTheQuotesThatAreNeitherDeletedNorAnotherQuotesChild()
        {
            clsDataAccess access = db.Open();
            clsQuotation kept = new clsQuotation { QuotationID = Guid.NewGuid(), QuoteNumber = "Q-1", Status = QuoteStatus.Open };
            clsQuotation deleted = new clsQuotation { QuotationID = Guid.NewGuid(), QuoteNumber = "Q-2", Status = QuoteStatus.Open };
            clsQuotation child = new clsQuotation { QuotationID = Guid.NewGuid(), QuoteNumber = "Q-3", Status = QuoteStatus.Open };
            // The relationship is recorded on the parent, marking Q-3 as a revision child of Q-1.
            kept.ChildQuotes.Add(new QuoteRelationShip { ParentID = kept.QuotationID, ChildID = child.QuotationID, ChildType = ChildQuoteTypes.Revision });
            foreach (clsQuotation quote in new[] { kept, deleted, child })
                Assert.True(access.AddSmartQuote(quote, db.UserID, false, null));
            Assert.True(access.DeleteQuote(deleted.QuotationID));

            // Q-2 is dropped as deleted and Q-3 as Q-1's child, leaving only Q-1.
            Assert.Equal(new[] { "Q-1" }, access.GetQuoteIDs().Select(q => q.QuoteNumber));
        }
    }
}
