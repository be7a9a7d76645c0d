namespace WeltaRiaEditor
{
    /// <summary>A bill-of-materials record a simple rule targets (its list finds it by ID).</summary>
    public class BOMInstruction
    {
        public int ID { get; set; }
        public string Name { get; set; }

        public BOMInstruction() { }

        // The rule builder's rule targets name the record they pick by its ID and the name shown for it.
        public BOMInstruction(int id, string name) { ID = id; Name = name; }
    }
}
