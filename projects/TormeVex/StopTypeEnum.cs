namespace TormeVex
{
    /// <summary>Whether configuring stops at a question until it is answered.</summary>
    public enum StopTypeEnum
    {
        NOSTOP,
        StopHere,
        StopUnlessForced,
        OverrideStop,
        e_HardStop,
        e_Warning,
        LineCanceled,
        None,
        ST_NO_STOP,
        DON_T_STOP,
        FinishingStop,
        NoLongerAvailableAssociatedProductGroup,
        NotStopped = NOSTOP,
        Stop = StopHere,
    }
}
