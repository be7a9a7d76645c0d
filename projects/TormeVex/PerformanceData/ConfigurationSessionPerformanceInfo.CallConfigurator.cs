namespace TormeVex.PerformanceData
{
    public partial class ConfigurationSessionPerformanceInfo
    {
        /// <summary>When the configurator of this session was started.</summary>
        public System.DateTime ConfiguratorLaunchedTime { get; set; }
    }
}
