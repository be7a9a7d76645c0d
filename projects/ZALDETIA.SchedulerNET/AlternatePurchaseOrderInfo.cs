/*
 * Carries purchase-order details for a part (line reference, vendor, expected date, status) plus
 * the assembly instance they relate to, and derives one display string from the date.
 */
using System;
using TormeVex.Scheduling;

namespace ZALDETIA.SchedulerNET
{
    public class AlternatePurchaseOrderInfo
    {
        public string PurchaseOrderNumberAndLineNumber { get; set; }
        public string Vendor { get; set; }
        public DateTime ExpectedDate { get; set; }
        public string ExpectedDateString
        {
            get
            {
                // DateTime.MinValue stands for an unset date and yields an empty string; any other
                // date is formatted with the current culture's short date pattern.
                return (ExpectedDate == DateTime.MinValue) ? "" : ExpectedDate.ToShortDateString();
            }
        }

        public PurchasedPartStatusEnum Status { get; set; }
        public int AssemblyInstanceID { get; set; }
        public string AssemblyInstanceNumberAndName { get; set; }
        public string Part { get; set; }
    }
}
