namespace WeltaRia.Data
{
    /// <summary>The side of a window set a stacking inclusion applies to.</summary>
    public enum MullingSides
    {
        mInside,
        mOutside,
        Left,
        Right
    }
}
