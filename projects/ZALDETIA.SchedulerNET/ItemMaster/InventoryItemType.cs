namespace ZALDETIA.InventoryManager
{
    /// <summary>Written from its callers (AddEditItemMaster): an item type of the item master's type list.</summary>
    public class InventoryItemType
    {
        public int ID { get; set; }

        public string Name { get; set; }

        public override string ToString()
        {
            return Name;
        }
    }
}
