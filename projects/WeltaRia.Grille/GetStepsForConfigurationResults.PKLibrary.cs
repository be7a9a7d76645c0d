namespace WeltaRia
{
    public partial class GetStepsForConfigurationResults
    {
        /// <summary>The configuration step set the window is walked through; a PK's GetStepsForWindow picks it.</summary>
        public int StepSetID { get; set; }
    }
}
