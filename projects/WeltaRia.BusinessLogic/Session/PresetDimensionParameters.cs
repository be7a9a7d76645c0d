using TormeVex;
using WeltaRia.Data;

namespace WeltaRia.BusinessLogic
{
    /// <summary>Dimensions a new line starts with (from a nomenclature), applied once its window group is made.</summary>
    public class PresetDimensionParameters
    {
        public DimensionList ConfigurationDimensions { get; set; }
        public ManufacturerMeasurementTypes MeasurementType { get; set; }
        public NomenclatureRoles Role { get; set; }
    }
}
