namespace WeltaRia
{
    /// <summary>The templates a unit was made from: its series, product type, shape, base product type and configuration, by backend name, and the sub-unit kinds it splits into.</summary>
    public class WindowTemplates
    {
        public string SeriesBackendName { get; set; }
        public string ProductTypeBackendName { get; set; }
        public string ShapeBackendName { get; set; }
        public string BaseProductTypeBackendName { get; set; }
        public string ProductConfigurationBackendName { get; set; }
        public SubUnitTypes[] SplitList { get; set; }
    }
}
