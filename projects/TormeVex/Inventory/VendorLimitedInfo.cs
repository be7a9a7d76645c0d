namespace TormeVex.Inventory
{
    /// <summary>A vendor's ID and name, for lists.</summary>
    public class VendorLimitedInfo
    {
        public int ID { get; set; }
        public string Name { get; set; } = string.Empty;

        public override string ToString()
        {
            return Name;
        }
    }
}
