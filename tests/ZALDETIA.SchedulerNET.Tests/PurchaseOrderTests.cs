/*
 * Checks purchase order rules on PurchaseOrder objects: merging lines by part code, deriving an
 * order status from its lines, and writing a vendor's PO file through a plug-in named in the
 * vendor record. It also checks how a lowered receipt is spread over purchase lots and where a
 * data-source-only report writes its data. VendorData is initialized in its constructor, points
 * the vendor record at TextPOFile in this assembly and at a folder the test sets, and records the
 * orders flagged as sent. NoUnitsData adds an empty unit-of-measure table. The file tests create a
 * uniquely named temporary folder and delete it in finally, whether or not the asserts pass.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using TormeVex.Purchasing;
using TormeVex.Scheduling;
using Xunit;

namespace ZALDETIA.SchedulerNET.Tests
{
    /// <summary>The purchase order rules as the editor runs them: lines added and merged, the status its lines give, and the vendor's PO file.</summary>
    public class PurchaseOrderTests
    {
        /// <summary>
        /// A special order line holding one part record with the same code, quantity and status.
        /// </summary>
        private static PurchasedPartsGroup Line(string code, double quantity, PurchasedPartStatusEnum status)
        {
            PurchasedPartsGroup line = new PurchasedPartsGroup { PartCode = code, Description = code, Quantity = quantity, Status = status, Type = PurchaseOrderType.SpecialOrder };
            line.PurchasedParts.Add(new PurchasedPart { PartNumber = code, Quantity = quantity, Status = status });
            return line;
        }

        [Fact]
        public void ALineAddedTwiceIsMergedIntoOneWithBothPartRecordsAndTheirQuantity()
        {
            List<PurchasedPartsGroup> lines = new List<PurchasedPartsGroup>();

            // GLASS open twice, HINGE once, then GLASS cancelled: the cancelled GLASS is expected
            // to stay its own line, which gives three lines.
            PurchaseLib.MergePurchasedPartWithPurchasedPartGroup(lines, Line("GLASS", 2, PurchasedPartStatusEnum.Open));
            PurchaseLib.MergePurchasedPartWithPurchasedPartGroup(lines, Line("HINGE", 1, PurchasedPartStatusEnum.Open));
            PurchaseLib.MergePurchasedPartWithPurchasedPartGroup(lines, Line("GLASS", 3, PurchasedPartStatusEnum.Open));
            PurchaseLib.MergePurchasedPartWithPurchasedPartGroup(lines, Line("GLASS", 4, PurchasedPartStatusEnum.Cancelled));

            Assert.Equal(3, lines.Count);
            // The two open GLASS lines merge: 2 + 3 = 5, with both part records kept.
            Assert.Equal((5.0, 2), (lines[0].Quantity, lines[0].PurchasedParts.Count));
        }

        [Fact]
        public void AnOrderWhoseLinesAreReceivedOrCanceledIsCompletedUnderReceivedAndAllReceivedIsReceived()
        {
            // The order starts Open, so any status derived from its lines counts as a change.
            PurchaseOrder order = new PurchaseOrder { Status = PurchasedPartStatusEnum.Open };
            order.PurchasedPartsGroups.Add(Line("GLASS", 2, PurchasedPartStatusEnum.Received));
            order.PurchasedPartsGroups.Add(Line("HINGE", 1, PurchasedPartStatusEnum.Canceled));
            PurchasedPartStatusEnum status;

            // With one line received and one canceled, the expected status is
            // CompletedUnderRecieved.
            Assert.True(PurchasingClassLibrary.POStatusUpdateNeeded(order, out status));
            Assert.Equal(PurchasedPartStatusEnum.CompletedUnderRecieved, status);

            // Once both lines are received, the derived status becomes Received.
            order.PurchasedPartsGroups[1].Status = PurchasedPartStatusEnum.Received;
            Assert.True(PurchasingClassLibrary.POStatusUpdateNeeded(order, out status));
            Assert.Equal(PurchasedPartStatusEnum.Received, status);
        }

        /// <summary>The vendor's PO file plug-in this test assembly offers: one line naming the purchase order.</summary>
        public class TextPOFile : IPuchaseOrderIntegrationFile
        {
            private string m_sNumber, m_sDirectory;

            /// <summary>
            /// Keeps the PO number and folder; the data access argument is not used.
            /// </summary>
            public void Initialize(BaseDataAccess dataAccess, string PONumber, string sDirectory) { m_sNumber = PONumber; m_sDirectory = sDirectory; }
            public bool DataExists() { return true; }
            /// <summary>
            /// For number 1042 this gives the path folder/PO1042.txt.
            /// </summary>
            public string FileName() { return Path.Combine(m_sDirectory, "PO" + m_sNumber + ".txt"); }
            /// <summary>
            /// Writes "PO " followed by the number, which is what the test reads back.
            /// </summary>
            public void CreateFile(string FileName) { File.WriteAllText(FileName, "PO " + m_sNumber); }
        }

        /// <summary>A vendor whose integration settings name the plug-in and folder; records the orders flagged sent.</summary>
        private class VendorData : RecordingDataAccess
        {
            /// <summary>
            /// Read on each GetVendorInv call, so changing it redirects every later file write.
            /// </summary>
            public string Folder;
            public List<int> Sent = new List<int>();

            public VendorData()
            {
                Initialize("", "", "", Guid.Empty, Configured("").SchedulerConfiguration, null, "");
            }

            public override TormeVex.Inventory.Vendor GetVendorInv(int VendorID)
            {
                // The assembly and full class names point the library at TextPOFile, and the file
                // goes to Folder.
                return new TormeVex.Inventory.Vendor { ID = VendorID, IntegrationAssembly = typeof(TextPOFile).Assembly.GetName().Name, IntegrationClass = typeof(TextPOFile).FullName, IntegrationFilePath = Folder };
            }

            /// <summary>
            /// Records the IDs flagged; the IsSent value is not kept.
            /// </summary>
            public override void UpdateSentFlagForPurchaseOrders(List<int> PurchaseOrderIDs, bool IsSent) { Sent.AddRange(PurchaseOrderIDs); }
        }

        [Fact]
        public void TheVendorsConfiguredPlugInWritesThePOFileAndTheOrderIsFlaggedSentButAMissingFolderIsRefused()
        {
            // A new GUID in the name keeps parallel or repeated runs from sharing a folder.
            string folder = Path.Combine(Path.GetTempPath(), "pofile-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            try
            {
                VendorData data = new VendorData { Folder = folder };

                // Order 12, vendor 3, PO number 1042: the file is written and order 12 is flagged
                // as sent.
                Assert.True(PurchasingClassLibrary.CreatePurchaseOrderIntegrationFile(12, 3, "1042", true, true, data));
                Assert.Equal("PO 1042", File.ReadAllText(Path.Combine(folder, "PO1042.txt")));
                Assert.Equal(new[] { 12 }, data.Sent);

                // A folder under the test folder that was never created.
                data.Folder = Path.Combine(folder, "missing");
                // The refusal is a plain Exception whose message quotes the missing path.
                Exception refused = Assert.Throws<Exception>(() => PurchasingClassLibrary.CreatePurchaseOrderIntegrationFile(13, 3, "1043", true, true, data));
                Assert.Equal("FilePath '" + data.Folder + "' does not exist.", refused.Message);
                // The failed write flags nothing: only order 12 is recorded as sent.
                Assert.Equal(new[] { 12 }, data.Sent);
            }
            finally
            {
                // Deletes recursively, so the written PO file goes with the folder.
                Directory.Delete(folder, true);
            }
        }

        /// <summary>The stock database of an item with no units of measure.</summary>
        private class NoUnitsData : VendorData
        {
            /// <summary>
            /// Returns an empty table for every item, so the item has no units of measure.
            /// </summary>
            public override System.Data.DataTable GetUnitsOfMeasureForItemMaster(int ItemMasterID, bool IncludeInactive, System.Data.SqlClient.SqlConnection Connection) { return new System.Data.DataTable(); }
        }

        [Fact]
        public void LoweringTheReceiptTakesItFromTheFirstLotAndPutsEveryLaterLotBackAsReceived()
        {
            PurchaseOrder order = new PurchaseOrder();
            foreach (double received in new[] { 5.0, 5.0, 3.0 })
                order.PurchaseLots.Add(new PurchaseLot { ItemMasterID = 7, PurchasedPartsGroupsID = 1, ReceivedQuantity = received, OriginalReceivedQuantity = 5 });
            // Ordered 20, with 13 already received, which matches the lots' total.
            PurchasedPartsGroup line = new PurchasedPartsGroup { PurchasedPartsGroupID = 1, ItemMasterID = 7, Quantity = 20, PreviousQuantityReceived = 13, Type = PurchaseOrderType.SpecialOrder };

            PurchasingClassLibrary.UpdatePurchasedPartsGroupQuantities(order, line, new NoUnitsData(), 20, 11, true, null);

            // The first lot drops from 5 to 3, and the third lot, which held 3, goes back to its
            // original 5.
            Assert.Equal(new[] { 3.0, 5.0, 5.0 }, order.PurchaseLots.Select(lot => lot.ReceivedQuantity));
        }

        [Fact]
        public void ADataSourceOnlyReportWritesThePurchaseOrdersIntoTheConfiguredDataSourceFolder()
        {
            string folder = Path.Combine(Path.GetTempPath(), "podata-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            try
            {
                VendorData data = new VendorData();
                // The configured data-source folder, which differs from the temp path passed to
                // CreateReportXml.
                data.SchedulerConfiguration.ReportDataSourcePath = folder;

                // No orders, and a report marked GenerateDataSourceOnly.
                string file = CreatePurchaseOrderXML.CreateReportXml(new List<PurchaseOrder>(), data, Path.GetTempPath(), 0, new SchedulerActiveReport { Name = "Orders", GenerateDataSourceOnly = true });

                // The file is written in the configured folder, not the temp path passed in.
                Assert.Equal(folder, Path.GetDirectoryName(file));
                // With no orders, the file holds only the empty root element.
                Assert.Equal("<PurchaseOrderXMLs></PurchaseOrderXMLs>", File.ReadAllText(file));
            }
            finally
            {
                Directory.Delete(folder, true);
            }
        }
    }
}
