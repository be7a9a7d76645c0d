namespace WeltaRia
{
    /// <summary>The kinds of standard size.</summary>
    public enum StandardTypes
    {
        WindowSetStandardType1,
        WindowSetStandardType2,
        Standards1,
        Standards2,
        Width_x_Height,
        WindowSet
    }
}
