namespace TormeVex.Quotation
{
    public partial class clsLineItemMaster
    {
        /// <summary>A copy of the line, read back from its serialization (the configurator's fresh lines).</summary>
        public clsLineItemMaster(clsLineItemMaster copyFrom) : this()
        {
            LoadSerialization(copyFrom.GetSerialization());
        }
    }
}
