namespace ZALDETIA.InventoryManager
{
    /// <summary>The sub-location an inventory adjustment moves quantity in or out of (none when null),
    /// with the quantity change of that sub-location.</summary>
    public class UpdateSubLocationInfo
    {
        public UpdateSubLocationInfo(int? SubLocationID)
        {
            this.SubLocationID = SubLocationID;
        }

        public int? SubLocationID { get; set; }

        public double SubLocationQuantityDelta { get; set; }
    }
}
