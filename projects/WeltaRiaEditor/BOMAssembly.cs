namespace WeltaRiaEditor
{
    /// <summary>A bill-of-materials record a simple rule targets (its list finds it by ID).</summary>
    public class BOMAssembly
    {
        public int ID { get; set; }
        public string Name { get; set; }

        public BOMAssembly() { }

        // WeltaRiaEditor.RuleBuilder.UI's rule targets name the record they pick by its ID and the name shown for it.
        public BOMAssembly(int id, string name) { ID = id; Name = name; }
    }
}
