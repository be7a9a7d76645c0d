namespace WeltaRia
{
    /// <summary>A name and value a PK library adds to a mull's question or value.</summary>
    public class AdditionalAttribute
    {
        public string Name { get; set; }
        public string Value { get; set; }
    }
}
