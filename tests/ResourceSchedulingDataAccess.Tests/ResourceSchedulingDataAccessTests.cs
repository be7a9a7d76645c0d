/*
 * Checks three row and header readers of ResourceSchedulingDataAccess: FillServiceInfo turns a
 * search row into a service and its quote, FillLineItemInfo turns a line item row into line item
 * information, and ParseShippingFromQuoteHeader copies shipping fields out of quote header XML.
 * Each test builds its input in memory, so no server is reached.
 */
using System;
using System.Data;
using ResourceSchedulingClassLibrary;
using TormeVex;
using TormeVex.Quotation;
using Xunit;
using DataAccess = ResourceSchedulingDataAccess.ResourceSchedulingDataAccess;
using ZALDETIA.ApplicationConfiguration;

namespace ResourceSchedulingDataAccess.Tests
{
    public class ResourceSchedulingDataAccessTests
    {
        [Fact]
        public void FillServiceInfo_ReadsASearchRowIntoTheServiceAndItsQuote()
        {
            DataTable table = new DataTable();
            // Text columns are typed string and the numeric ones int. Several are left unset
            // (ShippingAddress1, MaxSkill, ScheduledTime) so the test sees how DBNull is read.
            foreach (string column in new[] { "QuoteNumber", "ShippingName", "ShippingAddress1", "ShippingAddress2", "ShippingAddress3",
                "ShippingCity", "ShippingState", "ShippingPhone", "ShippingZip", "ClientName", "ClientIntegrationID" })
            {
                table.Columns.Add(column, typeof(string));
            }
            foreach (string column in new[] { "ServiceType", "TouchTime", "MaxCrew", "MaxSkill", "ScheduledTime", "CompletedTime", "Status" })
            {
                table.Columns.Add(column, typeof(int));
            }
            table.Columns.Add("QuoteID", typeof(Guid));
            table.Columns.Add("ShipDate", typeof(DateTime));
            table.Columns.Add("QuoteNotesComp", typeof(byte[]));

            Guid quoteID = Guid.NewGuid();
            DataRow row = table.NewRow();
            row["QuoteID"] = quoteID;
            row["QuoteNumber"] = "Q-100";
            row["ShippingName"] = "Smith";
            row["ShippingCity"] = "Springfield";
            row["ClientName"] = "Acme";
            row["ClientIntegrationID"] = "C7";
            // The service type is stored as the enum's integer value and read back as
            // AppointmentType.
            row["ServiceType"] = (int)AppointmentType.Install;
            row["TouchTime"] = 90;
            row["MaxCrew"] = 2;
            row["CompletedTime"] = 30;
            row["Status"] = 0;
            row["ShipDate"] = new DateTime(2026, 3, 4);
            // The notes are stored compressed with Zip.ZipData; the service is expected to hold
            // the plain text.
            row["QuoteNotesComp"] = Zip.ZipData("call first");
            table.Rows.Add(row);

            // The method is static and needs only the row.
            ServiceInformation service = DataAccess.FillServiceInfo(row);

            Assert.Equal(quoteID, service.Quote.QuoteID);
            Assert.Equal("Q-100", service.Quote.QuoteNumber);
            Assert.Equal("Springfield", service.Quote.ShipCity);
            // ShippingAddress1 was never set, so its DBNull comes back as null.
            Assert.Null(service.Quote.ShipAddress1);
            Assert.Equal(AppointmentType.Install, service.ServiceType);
            // The service's ClientID comes from the ClientIntegrationID column, not from a Guid.
            Assert.Equal("C7", service.ClientID);
            Assert.Equal(90, service.TouchTime);
            Assert.Equal(2, service.MaxCrew);
            // MaxSkill was left unset, and its DBNull reads as 0.
            Assert.Equal(0, service.MaxSkill);
            Assert.Equal(30, service.CompletedTime);
            Assert.Equal(new DateTime(2026, 3, 4), service.ShipDate);
            // The client name is carried onto the quote, and the compressed notes are unzipped.
            Assert.Equal("Acme", service.Quote.ClientName);
            Assert.Equal("call first", service.Quote.QuoteNotes);
            // TaskID is an optional column: a row without it leaves no task.
            Assert.Equal(0, service.QuoteWFTaskID);
        }

        [Fact]
        public void FillLineItemInfo_HidesTheGenericTypeAndPrefersTheCompressedDescription()
        {
            DataTable table = new DataTable();
            table.Columns.Add("LineItemID", typeof(Guid));
            table.Columns.Add("ServiceType", typeof(int));
            table.Columns.Add("Number", typeof(string));
            table.Columns.Add("DescriptionComp", typeof(byte[]));
            table.Columns.Add("Description", typeof(string));
            table.Columns.Add("Quantity", typeof(decimal));

            // The generic row has both a compressed and a plain description; the install row has
            // DBNull in the compressed column, so its plain text is used.
            DataRow generic = table.Rows.Add(Guid.NewGuid(), (int)AppointmentType.Generic, "1", Zip.ZipData("zipped"), "plain", 3m);
            DataRow install = table.Rows.Add(Guid.NewGuid(), (int)AppointmentType.Install, "2", DBNull.Value, "plain", 1m);

            // Unlike the other two readers, this one is an instance method, so a data access is
            // built over a configuration made from an empty string.
            DataAccess dataAccess = new DataAccess(new ResourceSchedulingConfiguration(""));
            LineItemInformation genericItem = dataAccess.FillLineItemInfo(generic);
            LineItemInformation installItem = dataAccess.FillLineItemInfo(install);

            // The Generic service type comes back as a null ServiceType, while Install is kept.
            Assert.Null(genericItem.ServiceType);
            Assert.Equal("zipped", genericItem.Description);
            Assert.Equal(3m, genericItem.Quantity);
            Assert.Equal(AppointmentType.Install, installItem.ServiceType);
            Assert.Equal("plain", installItem.Description);
            Assert.Equal("2", installItem.LineItemNumber);
            // Only a modified install reads its modifications from the server.
            Assert.Null(installItem.LineItemInstallLineModificationList);
        }

        [Fact]
        public void ParseShippingFromQuoteHeader_TakesEachAddressFieldFromItsNode()
        {
            QuoteInformation quote = new QuoteInformation();
            // Values sit in value attributes. The phone element has no attribute, and there is no
            // address2 element at all.
            string header = "<QuoteHeader><Shipping><ShippingAddress>" +
                "<name value=\"Smith\" /><address1 value=\"1 Main St\" /><city value=\"Springfield\" />" +
                "<state value=\"IL\" /><zip value=\"62701\" /><phone />" +
                "</ShippingAddress></Shipping></QuoteHeader>";

            // The method writes into the quote it is given rather than returning a new one.
            DataAccess.ParseShippingFromQuoteHeader(header, quote);

            Assert.Equal("Smith", quote.ShipName);
            Assert.Equal("1 Main St", quote.ShipAddress1);
            Assert.Equal("Springfield", quote.ShipCity);
            Assert.Equal("IL", quote.ShipState);
            Assert.Equal("62701", quote.ShipZip);
            // A node with no attribute gives no value, and a missing node leaves the field alone.
            Assert.Null(quote.ShipPhone);
            Assert.Null(quote.ShipAddress2);
        }
    }
}
