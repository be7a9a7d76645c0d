namespace WeltaRia
{
    /// <summary>The kinds of layout question of a window set.</summary>
    public enum LayoutQuestionTypes
    {
        NumberWide,  // 0, as the brand database stores it (292 reads the number wide answers of type 0)
        Other,
        Look = 3,
        Basic,
        SingleAnswer,
        // 172 and 200 name the number wide question so: the unit test's and the quick code's number wide, the number wide buttons.
        WidthOverHeight = NumberWide,
        WinSize = NumberWide,
        Main = NumberWide,
    }
}
