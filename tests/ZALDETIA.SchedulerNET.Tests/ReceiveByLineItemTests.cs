/*
 * Checks that closing a scanned purchase order through the line item receiving details writes one
 * variance per unreceived, short or over-received part group, using the reason IDs set in the
 * configuration. It then checks that the order is marked received. VarianceData records both kinds
 * of write as strings, which the test compares in order.
 */
using System;
using System.Collections.Generic;
using System.Data;
using TormeVex.Scheduling;
using Xunit;
using ZALDETIA.ApplicationObject;
using ZALDETIA.SchedulerNET.BarCoding;
using ZALDETIA.User;

namespace ZALDETIA.SchedulerNET.Tests
{
    /// <summary>The receiving by line item closing a scanned purchase order with its variances.</summary>
    public class ReceiveByLineItemTests
    {
        /// <summary>Keeps the variances and status the close writes; knows the variance reasons 7 (under) and 8 (over).</summary>
        private class VarianceData : RecordingDataAccess
        {
            /// <summary>
            /// Entries are "group:reason:user", with the user cut at its first space.
            /// </summary>
            public List<string> Variances = new List<string>();
            public string ReceivedOrder;

            /// <summary>
            /// Only reasons 7 and 8 are listed, yet the test still expects the configured
            /// unreceived reason 6 to be written.
            /// </summary>
            public override DataTable GetAllVarianceReasons()
            {
                DataTable reasons = new DataTable();
                reasons.Columns.Add("VarianceTypeID", typeof(int));
                reasons.Rows.Add(7);
                reasons.Rows.Add(8);
                return reasons;
            }

            public override void AddPurchasedPartsGroupsVariance(int PurchasedPartsGroupsID, int VarianceReasonID, string AddedBy)
            {
                Variances.Add(PurchasedPartsGroupsID + ":" + VarianceReasonID + ":" + AddedBy.Split(' ')[0]);
            }

            public override void UpdatePurchaseOrderStatus(string PurchaseOrderID, PurchasedPartStatusEnum Status)
            {
                ReceivedOrder = PurchaseOrderID + ":" + Status;
            }
        }

        /// <summary>
        /// Builds a stock part whose group ID also forms its code. The quantities are the amount
        /// ordered, the amount already received and the amount being received now.
        /// </summary>
        private static PurchasedPartInfo Part(int group, double ordered, double received, double receiving)
        {
            return new PurchasedPartInfo { PurchasedPartsGroupsID = group, IsStock = true, PartCode = "P" + group, Quantity = ordered, ReceivedQuantity = received, ReceivingQuantity = receiving };
        }

        [Fact]
        public void ClosingAnOrderAddsAVarianceForEachUnreceivedShortAndOverReceivedLineOnceAndMarksItReceived()
        {
            RecordingDataAccess config = RecordingDataAccess.Configured("AddPOVarianceOnScan=\"true\" DefaultScanUnReceivedVarianceReasonID=\"6\" DefaultScanUnderReceivedVarianceReasonID=\"7\" DefaultScanOverReceivedVarianceReasonID=\"8\"");
            clsUser user = new clsUser { UserName = "dock", UserID = Guid.NewGuid() };
            VarianceData data = new VarianceData();
            data.Initialize("", "", "", Guid.Empty, config.SchedulerConfiguration, user, "");
            PurchaseOrderInfo order = new PurchaseOrderInfo { PurchaseOrderID = "PO-9", PurchaseOrderNumber = "1009", Status = PurchasedPartStatusEnum.Open };
            // Per group, received plus receiving is set against ordered. Group 1 has 0 of 10
            // (unreceived, reason 6). Group 2 has 4+2=6 of 10 (short, reason 7) and appears twice
            // but must give one variance. Group 3 has 6+6=12 of 10 (over, reason 8). Group 4 has 5
            // of 5 and gives none.
            order.PurchasedParts = new List<PurchasedPartInfo> { Part(1, 10, 0, 0), Part(2, 10, 4, 2), Part(2, 10, 4, 2), Part(3, 10, 6, 6), Part(4, 5, 5, 0) };

            using (SpecialOrderPartDetailsByLI details = new SpecialOrderPartDetailsByLI())
            {
                details.Initialize(data, config.SchedulerConfiguration, new clsApplicationObject { User = user });
                details.SetDetails(order);
                details.ClosePurchaseOrderWithVariance();
            }

            Assert.Equal(new[] { "1:6:dock", "2:7:dock", "3:8:dock" }, data.Variances);
            Assert.Equal("PO-9:Received", data.ReceivedOrder);
        }
    }
}
