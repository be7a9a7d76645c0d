namespace WeltaRia
{
    /// <summary>What drives the configurator while an assessment is configured.</summary>
    public interface IAssessmentConfiguratorController
    {
        /// <summary>Shows the configurator's control in the host (272's touch quote assessments).</summary>
        void Site(object ConfiguratorControl);
    }
}
