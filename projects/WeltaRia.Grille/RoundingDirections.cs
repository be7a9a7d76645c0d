namespace WeltaRia
{
    /// <summary>Which way a PK library rounds a price or length (see AVSAPKLibrary.Round).</summary>
    public enum RoundingDirections
    {
        Nearest,
        Up,
        Down,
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
        UpOrDown
    }
}
