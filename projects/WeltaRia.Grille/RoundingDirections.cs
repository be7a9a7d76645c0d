namespace WeltaRia
{
    /// <summary>Which way a PK library rounds a price or length (see AVSAPKLibrary.Round); as a number,
    /// 0 is the nearest, 1 down and 2 up, as WeltaRia.PKLibrary's rounding samples pair them.</summary>
    public enum RoundingDirections
    {
        Nearest,
        Down,
        Up,
        Away,
        Away_From_Zero,
        Closest,
        driNearest,
        HCPLZero,
        kUp,
        NearestRound,
        Normal,
        NoRounding,
        rAlwaysUp,
        Round,
        roundHalfUp,
        RoundNearest,
        RoundNormal,
        RoundUp,
        TO_NEAREST,
        ToNearest,
        Up_On_5,
        updown0,
        UpOrDown,
        /// <summary>No rounding: a pricing variable's rounding the editor leaves unset (its RoundingDirectionsApplication.None).</summary>
        None
    }
}
