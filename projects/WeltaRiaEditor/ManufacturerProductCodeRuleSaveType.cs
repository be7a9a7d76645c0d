namespace WeltaRiaEditor
{
    public enum ManufacturerProductCodeRuleSaveType
    {
        CaptureGroup,
        DirectMatch,
        DontSave,
        Found,
        Group,
        None,
        RegexGroup,
        SaveExplicitValue,
        SaveGroup,
        SaveSearchValue,
        SearchValue,
        UseValue
    }
}
