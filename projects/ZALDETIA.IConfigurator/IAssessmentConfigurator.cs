namespace WeltaRia
{
    /// <summary>The assessment configurator's control while sited in the host; the host cancels it when it closes (WeltaRia.PKTestHarness).</summary>
    public interface IAssessmentConfigurator
    {
        void DoCancel();
    }
}
