namespace WeltaRia
{
    /// <summary>
    /// Where a unit stands in its window set. The first eight are the editor's copy of this enum
    /// (WeltaRiaEditor's GeneratedAssemblyEnums, in its order); the others are the locations the PK libraries name.
    /// </summary>
    public enum StandardWindowLocations
    {
        NotSpecified,
        Standard,
        LeftFlank,
        RightFlank,
        LeftCenter,
        RightCenter,
        Center,
        Top,
        Bottom,
        Center1,
        Center2,
        CenterItem,
        FarLeft,
        FarRight,
        Left,
        LeftFlanker,
        LeftItem,
        LeftSide,
        Right,
        RightCorner,
        RightFlanker,
        RightItem,
        RightSide,
        Single,
        Top_Transom,
        TopLeft,
        TopRight,
        Transom
    }
}
