namespace WeltaRia
{
    /// <summary>An answer of a preference question.</summary>
    public class clsPrefAnswer
    {

        public bool Visible { get; set; }

        public string Value { get; set; }

        public string Name { get; set; }
    }
}
