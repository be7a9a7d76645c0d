namespace WeltaRia
{
    /// <summary>How the units of a window set face.</summary>
    public enum FacingTypes
    {
        Independent,
        Both
    }
}
