namespace WeltaRia
{
    public partial class CustomDimension
    {
        /// <summary>The dimension's backend and display names.</summary>
        public string BackendName { get; set; }
        public string DisplayName { get; set; }
    }
}
