namespace WeltaRiaEditor
{
    public enum CustomSizings
    {
        // The generated scripts number a unit's call sizing 1 to 4 (the script generator's InitOtherFields) and the
        // descriptions read 0 as no sizing condition (the templates logic core's CoreRoutines).
        NotSpecified = 0,
        NoCustomSizing = 1,
        Width = 2,
        Height = 3,
        WidthHeight = 4,
        NoValue = NotSpecified,
        None = NotSpecified,
        NotSet = NotSpecified,
        Undefined = NotSpecified
    }
}
