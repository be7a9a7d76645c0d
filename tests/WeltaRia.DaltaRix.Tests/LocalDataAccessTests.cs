/*
 * Checks that quote fields arriving as an XML element are written into a quote already in the
 * local SQLite store. The test saves a quote through clsDataAccess and passes the element, with a
 * German culture, to LocalDataAccess.UpdateQuoteFields. It then reloads the quote through the
 * store and compares the fields.
 */
using System;
using System.Data.SQLite;
using System.Globalization;
using System.IO;
using System.Xml;
using TormeVex.Brands;
using TormeVex.Quotation;
using Xunit;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.LocalDataAccess;

namespace WeltaRia.DaltaRix.Tests
{
    public class LocalDataAccessTests : IDisposable
    {
        /// <summary>
        /// xUnit makes a new instance for each test, so each test gets its own folder; the trailing
        /// separator lets file names be appended by concatenation.
        /// </summary>
        private readonly string folder = Path.Combine(Path.GetTempPath(), "daltarix" + Guid.NewGuid().ToString("N")) + Path.DirectorySeparatorChar;

        public void Dispose()
        {
            // Pooled SQLite connections can hold the database file open, so the pools are cleared
            // before the folder is deleted.
            SQLiteConnection.ClearAllPools();
            Directory.Delete(folder, true);
        }

        [Fact]
        public void QuoteFieldsFromTheServerAreSavedToTheLocalQuote()
        {
            Directory.CreateDirectory(folder);
            clsDataAccess store = new clsDataAccess(BrandDatabaseType.SqlLite, folder + "BrabeRen.db3", folder, Guid.NewGuid(), new LocalDataAccessConfiguration(), new CacheOptions { Enabled = true });
            clsQuotation quote = new clsQuotation { QuotationID = Guid.NewGuid(), ClientID = Guid.NewGuid() };
            clsLineItemMaster master = new clsLineItemMaster();
            clsLineItem item = new clsLineItem();
            master.LineItems.Add(item);
            quote.AddLineItemMaster(master);
            Guid history;
            // Saving first gives the update an existing quote, master and item to change; the
            // returned history ID is not checked.
            store.AddSmartQuote(quote, Guid.Empty, out history);

            XmlDocument doc = new XmlDocument();
            // Comma decimals such as "12,5" read as 12.5 only under the de-DE culture passed
            // below. The master and item IDs are the saved ones, so their fields land on existing
            // objects. The Unknown element must not make the call fail.
            doc.LoadXml("<Quote><QuoteID>" + Guid.NewGuid() + "</QuoteID><Status>4</Status><PONumber>PO-7</PONumber><Field3>third</Field3>" +
                        "<TotalSalesTax>12,5</TotalSalesTax><BookDate>2020-03-15 14:30:05</BookDate><ShipDate>2020-04-01</ShipDate>" +
                        "<HasLinesThatHaveNotBeenOrdered>false</HasLinesThatHaveNotBeenOrdered><Unknown>x</Unknown>" +
                        "<LineItemMasters><LineItemMaster ID=\"" + master.LineItemMasterID + "\"><Quantity>2,5</Quantity><LineItems><LineItem ID=\"" + item.LineItemID +
                        "\"><ProductionStatus>2</ProductionStatus><Field1>cut</Field1></LineItem></LineItems></LineItemMaster></LineItemMasters></Quote>");
            using (LocalDataAccess access = new LocalDataAccess(store))
            {
                Assert.True(access.UpdateQuoteFields(doc.DocumentElement, quote.QuotationID, new CultureInfo("de-DE")));
            }

            clsQuotation loaded = new clsQuotation { QuotationID = quote.QuotationID };
            Assert.True(store.LoadQuote(ref loaded));
            // Field3 lands in ExtraFields index 2. A master count of 1 shows the XML master
            // matched the saved one rather than being added.
            Assert.Equal(new object[] { (QuoteStatus)4, "PO-7", "third", 12.5, new DateTime(2020, 3, 15, 14, 30, 5), new DateTime(2020, 4, 1), 1 },
                new object[] { loaded.Status, loaded.PONumber, loaded.ExtraFields[2], loaded.TotalSalesTax, loaded.BookDate, loaded.ShipDate, loaded.LineItemMasterCount() });
            Assert.Equal((QuoteStatus)4, store.GetQuoteStatus(quote.QuotationID));
            clsLineItem loadedItem = loaded.GetLineItemMaster(master.LineItemMasterID).GetLineItem(item.LineItemID);
            // Quantity 2,5 comes back as the float 2.5f, and Field1 lands in the item's
            // ExtraFields index 0.
            Assert.Equal(new object[] { 2.5f, (ProductionStatus)2, "cut" },
                new object[] { loaded.GetLineItemMaster(master.LineItemMasterID).Quantity, loadedItem.productionStatus, loadedItem.ExtraFields[0] });
        }
    }
}
