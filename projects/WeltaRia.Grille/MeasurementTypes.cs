namespace WeltaRia
{
    /// <summary>The kinds of dimension a unit measures.</summary>
    public enum MeasurementTypes
    {
        EntryDoor2DLookupX,
        EntryDoor2DLookupY
    }
}
