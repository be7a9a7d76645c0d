namespace TormeVex.PerformanceData
{
    /// <summary>The timings of one configurator session; each new or edit request starts a fresh one.</summary>
    public partial class ConfigurationSessionPerformanceInfo
    {
    }
}
