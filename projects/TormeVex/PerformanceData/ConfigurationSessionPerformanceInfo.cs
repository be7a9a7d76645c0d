namespace TormeVex.PerformanceData
{
    /// <summary>The timings of one configurator session; each new or edit request starts a fresh one, which ZALDETIA.CallOldParadigm hands to a configurator in its own AppDomain.</summary>
    [System.Serializable]
    public partial class ConfigurationSessionPerformanceInfo
    {
    }
}
