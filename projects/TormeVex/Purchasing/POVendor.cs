namespace TormeVex.Purchasing
{
    public class POVendor
    {
        public int VendorID { get; set; }
        public string Name { get; set; } = string.Empty;
        public POFaxEmailMethods POFaxEmailMethod { get; set; }
        public decimal MaxTotalPOCost { get; set; }

        public override string ToString()
        {
            return Name;
        }
    }
}
