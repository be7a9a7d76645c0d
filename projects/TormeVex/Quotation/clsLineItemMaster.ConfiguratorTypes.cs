namespace TormeVex.Quotation
{
    public partial class clsLineItemMaster
    {
        /// <summary>A copy of the line, read back from its serialization (the configurator's fresh lines: each a new line, with IDs of its own).</summary>
        public clsLineItemMaster(clsLineItemMaster copyFrom) : this()
        {
            LoadSerialization(copyFrom.GetSerialization());
            LineItemMasterID = System.Guid.NewGuid();
            GetAllLineItems().ForEach(item => item.LineItemID = System.Guid.NewGuid());
        }
    }
}
