using System;
using TormeVex;
using TormeVex.Quotation;
using WeltaRia.ProgrammingPoints;
using Xunit;
using ZALDETIA.ApplicationObject;

namespace CydeTro.Tests
{
    public class ServiceOrderTests
    {
        [Fact]
        public void AServiceOrderOfANumberedQuoteStartsWithNoNumberNamesItsParentsAndIsResetBeforeItsSave()
        {
            // Numbered as the server's load and save number a quote (RemoteDataAccessSQL's LoadQuoteSchemaVersionTwo, SaveQuote).
            clsQuotation oQuote = new clsQuotation { QuotationID = Guid.NewGuid(), UserQuoteNumber = "Q-100", Custom2Tiny = 1 };
            // As BrataTec's CreateChildServiceOrders makes it, and as ZALDETIA.UpdatePK's QuoteHelper asks before saving it.
            clsQuotation oServiceOrder = oQuote.CreateChildQuote(ChildQuoteTypes.ServiceOrderWithOpenQuantities, false);
            Assert.True(new ProgrammingPoints().BeforeServiceOrderSave(new CreateServiceOrderInfo(new clsApplicationObject(), oServiceOrder) { ParentQuote = oQuote }));

            Assert.Equal(string.Empty, oServiceOrder.QuoteNumber);
            Assert.Equal("Q-100", oServiceOrder.ParentQuotes[0].ParentQuoteNumber);
            Assert.Equal(0, oServiceOrder.Custom2Tiny);
        }
    }
}
