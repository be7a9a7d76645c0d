namespace TormeVex
{
    /// <summary>The unit system a manufacturer's data is kept in, or shown in (stored as its number).</summary>
    public enum ManufacturerMeasurementTypes
    {
        Undefined = 0,
        Imperial = 1,
        Metric = 2,
        ImperialVeronaType = 3,
        United_States_Inches,
        English,
        InchModeStandard,
        EnglishFraction,
        Fraction,
    }
}
