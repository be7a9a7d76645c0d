namespace WeltaRia
{
    /// <summary>The direction of a mull between two units.</summary>
    public enum MullOrientations
    {
        Deck,
        Vertical,
        Horizontal,
        AlongStartEndAxis,
        AlongTopBottomAxis,
        cVertical,
        eVertical,
        moHorizontal,
        moVertical,
        None,
        Parallel,
        pkOrientationHorizontal,
        VerticalMull,
        NONE_SET
    }
}
