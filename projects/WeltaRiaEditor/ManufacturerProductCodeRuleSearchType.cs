namespace WeltaRiaEditor
{
    public enum ManufacturerProductCodeRuleSearchType
    {
        All,
        Contains,
        Custom,
        EndsWith,
        Global,
        None,
        RegEx,
        Regex,
        StartsWith
    }
}
