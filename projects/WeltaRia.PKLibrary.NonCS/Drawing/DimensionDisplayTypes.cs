namespace WeltaRia.PKLibrary
{
    /// <summary>
    /// How a dimension line shows its distance when the user's units are not respected: as a
    /// fraction, or (ForceMetric, as a PK may set it) as a number rounded to the tolerance.
    /// </summary>
    public enum DimensionDisplayTypes
    {
        FractionalDisplay,
        ForceMetric
    }
}
