namespace WeltaRia
{
    /// <summary>The kinds of mull.</summary>
    public enum MullTypes
    {
        MULL,
        FieldMull,
        InstalledWithAccessories,
        Configurable,
        NoMull,
        Standard,
        Aligned
    }
}
