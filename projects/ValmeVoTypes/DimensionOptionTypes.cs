namespace ValmeVoTypes
{
    /// <summary>The kind of sizes a bid sheet's rows are made from.</summary>
    public enum DimensionOptionTypes
    {
        None,
        CallSize,
        FrameSize,
        BlockSize,
        // The dimensions step's names of the same kinds (ValmeVo's BidSheetDimensionsStepViewModel).
        Call_Size = CallSize,
        Frame_Size = FrameSize,
        Block_Size = BlockSize
    }
}
