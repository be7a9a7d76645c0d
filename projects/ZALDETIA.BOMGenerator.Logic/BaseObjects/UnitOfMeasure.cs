namespace ZALDETIA.BOMGenerator.Logic.BaseObjects
{
    /// <summary>A unit of measure of BOM_UnitOfMeasure: its measurement, measure type (1 metric, 2 imperial), description and kind.</summary>
    public class UnitOfMeasure
    {
        public UnitOfMeasure(int id, string measurement, int measureType, string description, int uomType)
        {
            ID = id;
            Measurement = measurement;
            MeasureType = measureType;
            Description = description;
            UOMType = uomType;
        }

        public int ID { get; set; }
        public string Measurement { get; set; }
        public int MeasureType { get; set; }
        public string Description { get; set; }
        public int UOMType { get; set; }

        public override string ToString()
        {
            return Measurement;
        }
    }

    /// <summary>A row of BOM_InstructionToUnitOfMeasure: an instruction's rounding in one unit of measure.</summary>
    public class InstructToUOM
    {
        public int InstructionID { get; set; }
        public int UnitOfMeasureID { get; set; }
        public bool Assigned { get; set; }
        public double Precision { get; set; }
        public int PrecisionUnitOfMeasure { get; set; }
        public TormeVex.GeneralMath.RoundDirection RoundDirection { get; set; }
    }
}
