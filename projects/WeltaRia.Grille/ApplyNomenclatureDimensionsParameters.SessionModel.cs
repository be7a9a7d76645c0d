using TormeVex;
using WeltaRia.Data;

namespace WeltaRia
{
    /// <summary>
    /// A nomenclature's dimensions handed to the PK library to preset on a new window group; the
    /// library puts those it can't apply in FailedDimensions. The session passes false for the flag,
    /// and no caller or override says more of it.
    /// </summary>
    public class ApplyNomenclatureDimensionsParameters
    {
        public ApplyNomenclatureDimensionsParameters(DimensionList dimensions, bool flag, AWindowGroup windowGroup,
            ManufacturerMeasurementTypes measurementType, NomenclatureRoles role)
        {
            Dimensions = dimensions;
            Flag = flag;
            WindowGroup = windowGroup;
            MeasurementType = measurementType;
            Role = role;
        }

        public DimensionList Dimensions { get; private set; }
        public bool Flag { get; private set; }
        public AWindowGroup WindowGroup { get; private set; }
        public ManufacturerMeasurementTypes MeasurementType { get; private set; }
        public NomenclatureRoles Role { get; private set; }
        public DimensionList FailedDimensions { get; set; }
    }
}
