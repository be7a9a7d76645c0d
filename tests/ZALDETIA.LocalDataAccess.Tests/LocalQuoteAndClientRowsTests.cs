using System;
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

            clsQuotation quote = new clsQuotation();
            Assert.True(access.LoadQuote(ref quote, "Q-7"));
            Assert.Equal(saved.QuotationID, quote.QuotationID);
        }

        [Fact]
        public void AClientKeepsItsNameAndIntegrationIDWhenItsExtraFieldsAreSynced()
        {
            clsDataAccess access = db.Open();
            Guid clientID = Guid.NewGuid();
            db.Execute("INSERT INTO Clients (ClientID, ClientName, IntegrationID) VALUES (?, 'Acme', 'AC-1')", clientID);

            access.SaveClientExtraFields(clientID, new[] { "north", "east" });

            Assert.Equal("AC-1", access.GetClientIntegrationID(clientID));
            Assert.Equal("Acme", access.GetClientBilling(clientID).ClientName);
            Assert.Equal("east", access.GetClientExtraField(clientID, 2));
        }
    }
}
