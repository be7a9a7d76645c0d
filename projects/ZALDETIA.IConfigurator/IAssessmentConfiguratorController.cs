namespace WeltaRia
{
    /// <summary>What drives the configurator while an assessment is configured.</summary>
    public interface IAssessmentConfiguratorController
    {
        /// <summary>Shows the configurator's control in the host (WeltaRia.PKTestHarness's touch quote assessments).</summary>
        void Site(object ConfiguratorControl);
    }
}
