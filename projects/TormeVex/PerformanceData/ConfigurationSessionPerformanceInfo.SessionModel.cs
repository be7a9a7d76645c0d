/*
 * Adds the session's ID, its finish time and its brand to the session's timings.
 */
namespace TormeVex.PerformanceData
{
    public partial class ConfigurationSessionPerformanceInfo
    {
        public System.Guid ConfigurationSessionID { get; set; }
        public System.DateTime ConfigurationFinishedTime { get; set; }
        public int BrandID { get; set; }
    }
}
