namespace TormeVex.PerformanceData
{
    public partial class ConfigurationSessionPerformanceInfo
    {
        /// <summary>Whether the session ran in the UX configurator.</summary>
        public bool UseUXConfigurator { get; set; }
    }
}
