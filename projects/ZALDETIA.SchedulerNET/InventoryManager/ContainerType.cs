namespace ZALDETIA.InventoryManager
{
    /// <summary>A kind of container (box, rack, cart): new containers of the type are coded as its
    /// prefix, a dash and the number after the last one used (BOX-042).</summary>
    public class ContainerType
    {
        public int ContainerTypeID { get; set; }
        public string Name { get; set; } = string.Empty;
        public string Prefix { get; set; } = string.Empty;
        /// <summary>The number of the last container coded with the type.</summary>
        public int Number { get; set; }

        public override string ToString()
        {
            return Name;
        }
    }
}
