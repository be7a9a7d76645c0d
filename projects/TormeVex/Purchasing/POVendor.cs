namespace TormeVex.Purchasing
{
    /// <summary>Written from its callers (ZALDETIA.SchedulerNET's purchase order editor, ZALDETIA.SchedulerNET's FormEditPurchaseOrder). A vendor a
    /// purchase order can be placed with: its name, how orders go to it, and its limit on one order's total.</summary>
    public class POVendor
    {
        public int VendorID { get; set; }
        public string Name { get; set; } = string.Empty;
        /// <summary>1 or 2: orders are faxed or e-mailed to the vendor.</summary>
        public int POFaxEmailMethod { get; set; }
        /// <summary>decimal.MaxValue: no limit.</summary>
        public decimal MaxTotalPOCost { get; set; } = decimal.MaxValue;

        public override string ToString()
        {
            return Name;
        }
    }
}
