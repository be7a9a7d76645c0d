namespace TormeVex
{
    /// <summary>Whether configuring stops at a question until it is answered.</summary>
    public enum StopTypeEnum
    {
        // The names the versions give the state without a stop are one state: WeltaRia.WindowClassLibrary's serialization writes a stop type
        // unless it is NOSTOP (ST_NO_STOP, None in its sibling files), the PK libraries reset a question to None, WeltaRiaEditor to
        // DON_T_STOP. In this order Mono prints the values as NOSTOP and StopHere.
        NotStopped = 0,
        None = 0,
        NOSTOP = 0,
        ST_NO_STOP = 0,
        DON_T_STOP = 0,
        Stop = 1,
        StopHere = 1,
        StopUnlessForced,
        OverrideStop,
        e_HardStop,
        e_Warning,
        LineCanceled,
        FinishingStop,
        NoLongerAvailableAssociatedProductGroup,
    }
}
