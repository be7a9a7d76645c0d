namespace WeltaRia
{
    /// <summary>The kinds of layout question of a window set.</summary>
    public enum LayoutQuestionTypes
    {
        Standard,
        Other,
        NumberWide,
        Look,
        Basic,
        SingleAnswer,
        WidthOverHeight,
        WinSize,
    }
}
