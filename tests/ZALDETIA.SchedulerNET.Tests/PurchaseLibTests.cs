/*
 * Tests PurchaseLib's merging of purchased-part lines and its ordered-quantity arithmetic. The
 * merge tests build parts that all share one line item GUID. They pass those parts to
 * CombineIdenticalPurchasedParts either directly in an ArrayList or as DataTable rows read back
 * through TempDataAccess. They then check the merged list's count, order numbers, summed quantity
 * and combined status. The quantity tests call CalculateOrderedQuantity with fixed numbers and
 * compare the change it returns.
 */
using System;
using System.Collections;
using System.Data;
using System.Collections.Generic;
using TormeVex.Purchasing;
using TormeVex.Scheduling;
using Xunit;

namespace ZALDETIA.SchedulerNET.Tests
{
    public class PurchaseLibTests
    {
        /// <summary>
        /// Created once per test run and shared by every part the Part helper builds. The
        /// stored-parts test also writes its string form into the LineItemID column.
        /// </summary>
        private static readonly Guid LineItem = Guid.NewGuid();

        /// <summary>
        /// Every part gets the same description and line item, so two parts with the same number
        /// differ only in quantity and status.
        /// </summary>
        private static PurchasedPart Part(string number, double quantity, PurchasedPartStatusEnum status)
        {
            PurchasedPart part = new PurchasedPart();
            part.PartNumber = number;
            part.Description = "Lock";
            part.LineItemID = LineItem;
            part.Quantity = quantity;
            part.Status = status;
            return part;
        }

        [Fact]
        public void IdenticalLinesMergeIntoOneNumberedLine()
        {
            ArrayList lines = new ArrayList
            {
                Part("A", 2, PurchasedPartStatusEnum.Open),
                Part("B", 1, PurchasedPartStatusEnum.Open),
                Part("A", 3, PurchasedPartStatusEnum.Received),
            };

            // A's two lines (2 open and 3 received) are expected to fold into one line of 5 marked
            // ReceivePartial, placed ahead of B.
            List<PurchasedPart> merged = PurchaseLib.CombineIdenticalPurchasedParts(lines);

            Assert.Equal(2, merged.Count);
            Assert.Equal("A", merged[0].PartNumber);
            Assert.Equal(5, merged[0].Quantity);
            // Merged lines are numbered from 1 in list order: A is 1 and B is 2.
            Assert.Equal(1, merged[0].PurchasedPartOrder);
            Assert.Equal(PurchasedPartStatusEnum.ReceivePartial, merged[0].Status);
            Assert.Equal(2, merged[1].PurchasedPartOrder);
            // The first input part still holds 2 after the merge, so the sum of 5 is not written
            // back into it.
            Assert.Equal(2, ((PurchasedPart)lines[0]).Quantity);
        }

        /// <summary>The scheduler database's purchased parts of a purchase order, with their stored states.</summary>
        private class StoredParts : RecordingDataAccess
        {
            public DataTable Parts = new DataTable();

            /// <summary>
            /// Returns Parts whatever procedure and parameters are passed, so every read through
            /// this data access sees the same rows.
            /// </summary>
            protected override DataTable Query(string procedure, params object[] parameters) { return Parts; }
        }

        /// <summary>
        /// A purchase order's parts read back under the states the purchase order control saved them with and the views count (1 ordered, 2 received,
        /// 4 partially received), so a received and a partly received line merge as partly received (they read as Approved and
        /// Back_Ordered, which the merge passed over).
        /// </summary>
        [Fact]
        public void StoredPartStatesReadBackAsTheStatesTheMergeAndTheViewsTake()
        {
            StoredParts data = new StoredParts();
            // The text columns; LineItemID holds the GUID's string form rather than a Guid.
            foreach (string column in new[] { "PartNumber", "Description", "LineItemID" })
                data.Parts.Columns.Add(column);
            string line = LineItem.ToString();
            data.Parts.Columns.Add("Quantity", typeof(double));
            // Status is stored as a byte code, which the read must map onto the enum.
            data.Parts.Columns.Add("Status", typeof(byte));
            data.Parts.Rows.Add("A", "Lock", line, 2.0, (byte)2);
            data.Parts.Rows.Add("A", "Lock", line, 3.0, (byte)4);
            data.Parts.Rows.Add("B", "Lock", line, 1.0, (byte)1);

            // The purchase order number is passed, but the Query override ignores it.
            List<PurchasedPart> merged = PurchaseLib.CombineIdenticalPurchasedParts(new TempDataAccess(data).GetPurchasedParts("PO1"));

            Assert.Equal(2, merged.Count);
            // The two A rows (2 and 3) become one partly received line, and B's code 1 reads as
            // Ordered.
            Assert.Equal((PurchasedPartStatusEnum.PartiallyReceived, PurchasedPartStatusEnum.Ordered), (merged[0].Status, merged[1].Status));
            // PartiallyReceived must have the same value, 4, as the stored code it is read from.
            Assert.Equal(4, (int)merged[0].Status);
        }

        [Fact]
        public void ACancelledLineStaysApartFromAnOpenOne()
        {
            ArrayList lines = new ArrayList
            {
                Part("A", 2, PurchasedPartStatusEnum.Open),
                Part("A", 3, PurchasedPartStatusEnum.Cancelled),
            };

            // The cancelled A is not folded into the open A, so both lines remain.
            Assert.Equal(2, PurchaseLib.CombineIdenticalPurchasedParts(lines).Count);
        }

        [Fact]
        public void AReceiptPastTheOrderTakesOnlyWhatWasOutstanding()
        {
            // Called with 10, 5, 6 and 12, with every status Open; the test name ties the expected
            // -48 to a receipt larger than what was outstanding.
            double change = PurchaseLib.CalculateOrderedQuantity(10, 5, 6, PurchasedPartStatusEnum.Open,
                PurchasedPartStatusEnum.Open, 12, PurchasedPartStatusEnum.Open);

            Assert.Equal(-48, change);
        }

        [Fact]
        public void ClosingAShortReceiptAsReceivedTakesTheRestOfTheOrder()
        {
            // Here the statuses are Received, Open and Received and the numbers are 10, 3, 2 and
            // 1; the test expects -8 when a short receipt is closed as received.
            double change = PurchaseLib.CalculateOrderedQuantity(10, 3, 2, PurchasedPartStatusEnum.Received,
                PurchasedPartStatusEnum.Open, 1, PurchasedPartStatusEnum.Received);

            Assert.Equal(-8, change);
        }
    }
}
