/*
 * Checks that deleting one line of a two-line quote reprices the remaining line with the customer
 * discount passed to DeleteItem, when one is given. The fact runs twice on fresh quotes built from
 * the same editor. With 10 the remaining item's customer price must become 90. With -1 it must
 * keep its stored 95. Dispose removes the temp folder the fact creates.
 */
using System;
using System.IO;
using TormeVex;
using TormeVex.Quotation;
using WeltaRia.ProgrammingPoints;
using Xunit;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.ApplicationObject;
using ZALDETIA.User;

namespace ZALDETIA.UpdatePK.Tests
{
    public class CustomerDiscountTests : IDisposable
    {
        /// <summary>
        /// Each test instance gets its own GUID-named folder, and xUnit calls Dispose after the
        /// fact, which deletes the folder only if it was created.
        /// </summary>
        private readonly string m_sFolder = Path.Combine(Path.GetTempPath(), "updatepk" + Guid.NewGuid().ToString("N"));

        public void Dispose()
        {
            if (Directory.Exists(m_sFolder))
                Directory.Delete(m_sFolder, true);
        }

        [Fact]
        public void AfterADelete_TheOtherLinesTakeAKnownCustomerDiscount_AndKeepTheirPricesWhenNoneIsKnown()
        {
            Directory.CreateDirectory(m_sFolder);
            File.WriteAllText(Path.Combine(m_sFolder, clsApplicationConfiguration.IPConfigFileName), "<config><settings /></config>");
            EditItemShared editor = new EditItemShared(new clsApplicationObject { User = new clsUser(), AppConfig = new clsApplicationConfiguration(m_sFolder) }, new ProgrammingPoints(), null);
            // Two discount cases run in one fact: a known discount of 10 and -1, which the
            // expected price below treats as none known.
            foreach (float discount in new[] { 10f, -1f })
            {
                clsQuotation quote = new clsQuotation { QuotationID = Guid.NewGuid(), Status = QuoteStatus.Work };
                for (int number = 1; number <= 2; number++)
                {
                    clsLineItemMaster line = new clsLineItemMaster(number) { Quantity = 1 };
                    // Each item lists at 100 for the customer and is currently priced at 95. Only
                    // the Discountable flag lets a discount apply.
                    line.LineItems.Add(new clsLineItem { Quantity = 1, Discountable = true, CustomerListPrice = 100, CustomerPrice = 95, ConfiguratorType = ConfiguratorTypes.WindowAndDoor });
                    quote.LineItemMasters.Add(line);
                }

                editor.DeleteItem(quote, quote.LineItemMasters[0], null, discount, out EditItemSharedResults results);

                // The expected value is traced from list price 100: a discount of 10 gives 100 ×
                // (1 − 0.10) = 90. A negative discount leaves the stored 95. Values are compared
                // to three decimal places.
                Assert.Equal(discount < 0 ? 95 : 90, quote.LineItemMasters[0].LineItems[0].CustomerPrice, 3);
            }
        }
    }
}
