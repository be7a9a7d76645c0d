namespace WeltaRiaEditor
{
    public enum CustomSizings
    {
        Height,
        NoCustomSizing,
        NoValue,
        None,
        NotSet,
        NotSpecified,
        Undefined,
        Width,
        WidthHeight
    }
}
