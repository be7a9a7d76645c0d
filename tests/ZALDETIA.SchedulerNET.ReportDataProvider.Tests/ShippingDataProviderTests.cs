/*
 * Tests the XML that BaseShippingDataProvider writes for shipping reports and packing lists. Write
 * builds a provider over ImageDataAccess and a configuration, runs the given report into a unique
 * temporary file, loads the result and deletes the file even if generation or loading throws. Each
 * test then checks nodes by XPath. Configuration deletes its folder as soon as the
 * SchedulerConfiguration constructor returns, so anything the configuration needs must be read
 * inside that constructor.
 */
using System;
using System.IO;
using System.Linq;
using System.Xml;
using TormeVex;
using TormeVex.Scheduling;
using TormeVex.Security;
using Xunit;

namespace ZALDETIA.SchedulerNET.ReportDataProvider.Tests
{
    public class ShippingDataProviderTests
    {
        /// <summary>Hands the report a picture text in place of the scheduler database.</summary>
        private class ImageDataAccess : BaseDataAccess
        {
            public override string GetImageForWorkOrder(Guid LineItemID, int Width, int Height)
            {
                // Returns the same text for any line item and size, which lets the packing-list
                // test look for "img" in the Image element.
                return "img";
            }
        }

        /// <summary>
        /// The customer string fills both the integration ID and the name, so orders built with the
        /// same letter land in one customer group. The fixed ten-digit phone comes out as
        /// "(555)123-4567".
        /// </summary>
        private static WorkOrder Order(string customer, string number, double quantity, double shipped, double due)
        {
            return new WorkOrder
            {
                ShippingIntegrationID = customer, ShippingName = customer, WorkOrderNumber = number,
                Quantity = quantity, QuantityShipped = shipped, TotalDealerDue = due, ShippingPhone = "5551234567"
            };
        }

        /// <summary>A scheduler configuration read from an encrypted file with no settings of its own.</summary>
        private static SchedulerConfiguration Configuration()
        {
            string folder = Path.Combine(Path.GetTempPath(), "scheduler-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            try
            {
                // The encrypted config holds one empty config element, so the configuration starts
                // with no settings.
                new Encryption().Encrypt("<scheduler><config /></scheduler>", Path.Combine(folder, "scheduler.config.enc"));
                return new SchedulerConfiguration(folder, "");
            }
            finally
            {
                Directory.Delete(folder, true);
            }
        }

        private static XmlDocument Write(Action<BaseShippingDataProvider, string> generate)
        {
            BaseShippingDataProvider provider = new BaseShippingDataProvider();
            provider.Initialize(new ImageDataAccess(), Configuration());
            // The "N" format gives 32 hex digits with no dashes, so concurrent tests get distinct
            // file names.
            string file = Path.Combine(Path.GetTempPath(), "shipping-" + Guid.NewGuid().ToString("N") + ".xml");
            try
            {
                generate(provider, file);
                XmlDocument xml = new XmlDocument();
                xml.Load(file);
                return xml;
            }
            finally
            {
                File.Delete(file);
            }
        }

        [Fact]
        public void ShippingReportGroupsCustomersAndOwesOnlyWhatIsNotShipped()
        {
            WorkOrderList orders = new WorkOrderList
            {
                Order("A", "1", 4, 1, 200), Order("A", "2", 2, 2, 80), Order("B", "3", 1, 0, 50)
            };

            // orders is passed by ref from inside the lambda, which captures the local variable
            // itself.
            XmlDocument xml = Write((provider, file) => provider.GenerateShippingReportXml(file, ref orders, "2024-05-01"));

            XmlNodeList customers = xml.SelectNodes("/ShippingReport/Customers/Customer");
            Assert.Equal(2, customers.Count);
            // Customer A's 150 equals 200 × (4 − 1) / 4 from order 1. Order 2 is fully shipped (2
            // of 2) and adds nothing, and the single listed order shows that the fully shipped
            // order is left out.
            Assert.Equal(GeneralMath.FormatCurrencyValue(150), customers[0].SelectSingleNode("TotalDue").InnerText);
            Assert.Equal(1, customers[0].SelectNodes("Orders/Order").Count);
            // customers[1] is customer B, whose only order has nothing shipped.
            Assert.Equal("(555)123-4567", customers[1].SelectSingleNode("Phone").InnerText);
        }

        [Fact]
        public void AShippingReportCustomerListsItsOrdersByShipDateThenSalesOrderAndTakesItsAddressFromTheEarliest()
        {
            WorkOrder late = Order("A", "1", 2, 0, 100), second = Order("A", "2", 2, 0, 100), first = Order("A", "3", 2, 0, 100);
            late.ShipDate = new DateTime(2024, 5, 9);
            // Orders "2" and "3" share the earlier ship date, so their sales orders decide: 15
            // sorts before 20. That gives the order 3, 2, 1, and the address comes from order 3,
            // the only one with the city "Early".
            second.ShipDate = first.ShipDate = new DateTime(2024, 5, 2);
            late.SalesOrderNumber = "10";
            second.SalesOrderNumber = "20";
            first.SalesOrderNumber = "15";
            late.ShippingCity = "Late";
            first.ShippingCity = "Early";
            WorkOrderList orders = new WorkOrderList { late, second, first };

            XmlDocument xml = Write((provider, file) => provider.GenerateShippingReportXml(file, ref orders, "2024-05-31"));

            XmlNode customer = xml.SelectSingleNode("/ShippingReport/Customers/Customer");
            Assert.Equal(new[] { "3", "2", "1" }, customer.SelectNodes("Orders/Order/WorkOrderNumber").Cast<XmlNode>().Select(n => n.InnerText));
            Assert.Equal("Early", customer.SelectSingleNode("City").InnerText);
        }

        [Fact]
        public void PackingListHasEveryOrder()
        {
            // Order 1 is fully shipped (4 of 4), yet the packing list still expects both orders.
            WorkOrderList orders = new WorkOrderList { Order("A", "1", 4, 4, 200), Order("B", "2", 2, 0, 80) };

            XmlDocument xml = Write((provider, file) => provider.GeneratePackingListReportXml(file, ref orders));

            Assert.Equal(2, xml.SelectNodes("/PackingSlipReport/Orders/Order").Count);
            Assert.Equal("img", xml.SelectSingleNode("/PackingSlipReport/Orders/Order/Image").InnerText);
        }

        [Fact]
        public void AnOrderOfQuantityZeroAddsNothingToItsCustomersTotalDue()
        {
            WorkOrderList orders = new WorkOrderList { Order("A", "1", 4, 1, 200), Order("A", "2", 0, 0, 80) };

            XmlDocument xml = Write((provider, file) => provider.GenerateShippingReportXml(file, ref orders, "2024-05-01"));

            // Only order 1's share is counted: 200 × 3 / 4 = 150. The zero-quantity order's 80
            // adds nothing.
            Assert.Equal(GeneralMath.FormatCurrencyValue(150), xml.SelectSingleNode("/ShippingReport/Customers/Customer/TotalDue").InnerText);
        }
    }
}
