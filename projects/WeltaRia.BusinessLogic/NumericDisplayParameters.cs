using TormeVex;

namespace WeltaRia.BusinessLogic
{
    /// <summary>
    /// How the configurator shows numbers: the user's measurement type, the brand's backend
    /// measurement type and the fraction tolerance answers are rounded to.
    /// </summary>
    public class NumericDisplayParameters
    {
        public NumericDisplayParameters(ManufacturerMeasurementTypes DisplayMeasurementType, ManufacturerMeasurementTypes BackendMeasurementType, float FractionTolerance)
        {
            this.DisplayMeasurementType = DisplayMeasurementType;
            this.BackendMeasurementType = BackendMeasurementType;
            this.FractionTolerance = FractionTolerance;
        }

        public ManufacturerMeasurementTypes DisplayMeasurementType { get; set; }

        public ManufacturerMeasurementTypes BackendMeasurementType { get; set; }

        public float FractionTolerance { get; set; }

        /// <summary>Values are converted when the user's measurement type is not the backend's.</summary>
        public bool ConvertMeasurementValues
        {
            get { return DisplayMeasurementType != BackendMeasurementType; }
        }
    }
}
