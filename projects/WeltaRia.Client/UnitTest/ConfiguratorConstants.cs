using TormeVex;

namespace WeltaRia
{
    /// <summary>The configurator's measurement constants (WeltaRia.Client's GetMeasurementTypes: inches when nothing sets the units).</summary>
    public static class ConfiguratorConstants
    {
        public static class RoutineConstants
        {
            public enum MeasurementType
            {
                Inch = ManufacturerMeasurementTypes.Imperial
            }
        }
    }
}
