namespace WeltaRia
{
    public partial class CustomDimension
    {
        /// <summary>The dimension's backend and display names.</summary>
        public string BackendName { get; set; }
        public string DisplayName { get; set; }

        /// <summary>The dimension's answers the test harness offers.</summary>
        public System.Collections.Generic.List<CustomDimensionAsnswer> Answers { get; set; }
    }
}
