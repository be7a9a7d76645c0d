namespace WeltaRia
{
    /// <summary>An answer of a custom dimension the PK test harness offers (GetPKTestingCustomDimensions; WeltaRia.Client spells it so).</summary>
    public class CustomDimensionAsnswer
    {
        public string BackendName { get; set; }
        public string DisplayName { get; set; }
    }
}
