namespace WeltaRiaEditor
{
    /// <summary>A bill-of-materials record a simple rule targets (its list finds it by ID).</summary>
    public class BOMBaseUnit
    {
        public int ID { get; set; }
        public string Name { get; set; }

        public BOMBaseUnit() { }

        // The rule builder's condition control names the base unit it picks by its ID and the name shown for it.
        public BOMBaseUnit(int id, string name) { ID = id; Name = name; }
    }
}
