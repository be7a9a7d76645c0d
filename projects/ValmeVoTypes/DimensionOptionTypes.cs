namespace ValmeVoTypes
{
    /// <summary>The kind of sizes a bid sheet's rows are made from.</summary>
    public enum DimensionOptionTypes
    {
        None,
        CallSize,
        FrameSize,
        BlockSize
    }
}
