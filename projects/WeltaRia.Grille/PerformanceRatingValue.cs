namespace WeltaRia
{
    /// <summary>What a performance rating value of a unit holds: a rating or a description.</summary>
    public enum PerformanceRatingValueType
    {
        PerformanceRatingValue,
        Description
    }

    /// <summary>One performance rating of a unit or order (U-Value, VT, DP...), by its definition's backend name.</summary>
    public class PerformanceRatingValue
    {
        public string DefinitionBackendName { get; set; }
        public string DisplayTextValue { get; set; }
        public bool NotSet { get; set; } = true;
        public bool NotApplicable { get; set; }
        public PerformanceRatingValueType Type { get; set; }
    }
}
