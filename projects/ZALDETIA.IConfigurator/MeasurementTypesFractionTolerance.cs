namespace WeltaRia
{
    /// <summary>The finest fraction a measurement is shown to.</summary>
    public enum MeasurementTypesFractionTolerance
    {
        EighthInch,
        SixtyFourth,
        n16th,
    }
}
