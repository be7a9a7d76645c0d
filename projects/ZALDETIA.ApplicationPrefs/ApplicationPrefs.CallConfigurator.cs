namespace ZALDETIA.ApplicationPrefs
{
    /// <summary>The preferences the configurator bridge (ZALDETIA.CallOldParadigm's CallConfigurator) hands to a configurator.</summary>
    public partial class ApplicationPrefs
    {
        /// <summary>Whether the configurator rates design pressure.</summary>
        public bool CalculateDPRatings { get; set; }

        /// <summary>The finest fraction measurements are shown to (a MeasurementTypesFractionTolerance value).</summary>
        public int FractionTolerancePref { get; set; }

        /// <summary>The unit system the user enters and reads measurements in.</summary>
        public TormeVex.ManufacturerMeasurementTypes UserType { get; set; }
    }
}
