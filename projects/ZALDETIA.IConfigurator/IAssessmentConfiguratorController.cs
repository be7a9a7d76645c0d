namespace WeltaRia
{
    /// <summary>What drives the configurator while an assessment is configured.</summary>
    public interface IAssessmentConfiguratorController
    {
    }
}
