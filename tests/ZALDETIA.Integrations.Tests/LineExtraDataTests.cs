/*
 * Runs StockOrderIntegration over a one-line quote whose line carries zipped extra data. It checks
 * that the exported CSV row uses the short description from that extra data instead of the line's
 * full description. The export path comes from the user's application preferences and points at a
 * new temp folder, which the finally block removes whether or not the asserts pass.
 */
using System;
using System.IO;
using TormeVex;
using TormeVex.Quotation;
using Xunit;
using ZALDETIA.ApplicationObject;
using ZALDETIA.User;

namespace ZALDETIA.Integrations.Tests
{
    public class LineExtraDataTests
    {
        [Fact]
        public void RunIntegration_ALineLoadedFromTheStoreGetsItsShortDescriptionFromItsExtraData()
        {
            // ZALDETIA.RemoteDataAccessSQL's line load sets the zipped extra data as stored; its fields stand in the extrafields CDATA.
            clsLineItem door = new clsLineItem { Number = 1, Description = "Oak door, white", DealerPrice = 10.5, CustomerPrice = 12.25 };
            // The zipped XML's extrafields CDATA holds a name/value list whose
            // Integration_Short_Description entry is "Oak door".
            door.ExtraDataNative = Zip.ZipData("<extradata><extrafields><![CDATA[<clsnamevaluelist><clsnamevalue><name Value=\"Integration_Short_Description\" />"
                + "<value Value=\"Oak door\" /></clsnamevalue></clsnamevaluelist>]]></extrafields></extradata>");
            clsLineItemMaster master = new clsLineItemMaster { Number = 1, Quantity = 1 };
            master.LineItems.Add(door);
            clsQuotation quote = new clsQuotation { QuoteNumber = "Q200" };
            quote.LineItemMasters.Add(master);
            string folder = Path.Combine(Path.GetTempPath(), "StockOrder" + Guid.NewGuid().ToString("N"));
            clsUser user = new clsUser();
            user.ApplicationPreferences.OrderIntegrationExportPath = folder;
            try
            {
                string error;
                // RunIntegration reports failure through its return value, and the out error
                // becomes the assert message.
                Assert.True(new StockOrderIntegration { AppObject = new clsApplicationObject { User = user }, Quote = quote }.RunIntegration(null, out error), error);
                // The file is named after the quote number. Its first row is expected to begin
                // with the short description, not "Oak door, white".
                Assert.StartsWith("L,1,N,,Oak door UI:Q200_1_1,", File.ReadAllLines(Path.Combine(folder, "Q200.csv"))[0]);
            }
            finally
            {
                if (Directory.Exists(folder)) Directory.Delete(folder, true);
            }
        }
    }
}
