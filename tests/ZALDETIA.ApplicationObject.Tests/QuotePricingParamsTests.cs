/*
 * Checks that clsApplicationObject.GetQuotePricingParams gives Pricing.GetQuoteTotals the quote's
 * tax code, fetched from the server database, and the customer list price setting, read from a
 * configuration folder. A private subclass answers GetClientTaxCode for ID 7 only. The
 * configuration is read from a temp folder that is deleted afterwards.
 */
using System;
using System.IO;
using TormeVex;
using TormeVex.NameValue;
using TormeVex.Quotation;
using Xunit;
using ZALDETIA.ApplicationConfiguration;

namespace ZALDETIA.ApplicationObject.Tests
{
    /// <summary>A quote's totals as SimpleQuoteOperations prices them before a save: Pricing.GetQuoteTotals over the app object's parameters.</summary>
    public class QuotePricingParamsTests
    {
        /// <summary>The server database, which holds the quote's tax code.</summary>
        private class TaxServer : ZALDETIA.RemoteDataAccessSQL.RemoteDataAccessSQL
        {
            public override ClientTaxCode GetClientTaxCode(int ID)
            {
                // Any ID other than 7 yields null.
                return ID == 7 ? new ClientTaxCode { ID = 7, SurTaxRate = 10, SurTaxLimit = 1000 } : null;
            }
        }

        [Fact]
        public void AQuoteIsPricedWithItsTaxCodeAndItsClientsListPriceCodes()
        {
            string folder = Path.Combine(Path.GetTempPath(), "PricingParams" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            try
            {
                // UseCustomerListPrice in the IP file makes the list total use CustomerListPrice
                // rather than ListPrice.
                File.WriteAllText(Path.Combine(folder, clsApplicationConfiguration.IPConfigFileName), "<Configuration UseCustomerListPrice=\"True\" />");
                clsApplicationObject app = new clsApplicationObject { AppConfig = new clsApplicationConfiguration(folder), RemoteDataAccessSQL = new TaxServer() };
                clsQuotation quote = new clsQuotation { ClientID = Guid.NewGuid(), ClientTaxCodeID = 7 };
                clsLineItemMaster master = new clsLineItemMaster();
                master.LineItems.Add(new clsLineItem { CustomerExtendedPrice = 200, ListPrice = 50, CustomerListPrice = 80, Quantity = 2 });
                quote.AddLineItemMaster(master);

                QuotePricingTotals totals = Pricing.GetQuoteTotals(quote, app.GetQuotePricingParams(quote));

                // The customer total of 200 plus a 10% surtax of 20, which stays under the 1000
                // limit, gives 220.
                Assert.Equal(220, totals.CustomerGrandTotal, 6);
                // CustomerListPrice 80 times quantity 2 gives 160; using ListPrice 50 would have
                // given 100.
                Assert.Equal(160, totals.TotalListPrice, 6);
            }
            finally
            {
                Directory.Delete(folder, true);
            }
        }
    }
}
