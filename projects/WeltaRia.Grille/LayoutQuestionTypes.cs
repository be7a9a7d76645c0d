namespace WeltaRia
{
    /// <summary>The kinds of layout question of a window set.</summary>
    public enum LayoutQuestionTypes
    {
        Other = 1,
        Look = 3,
        Basic,
        SingleAnswer,
        // The number wide question, as WindowAndDoorConfigurator and WeltaRia.UI name it (the unit test's and the quick code's number wide, the number wide buttons).
        WidthOverHeight = 0,
        WinSize = 0,
        Main = 0,
        NumberWide = 0,  // as the brand database stores it (WeltaRia.Client's unit test reads the number wide answers of type 0); declared last, so that Mono prints it
    }
}
