namespace WeltaRiaEditor
{
    public enum ManufacturerProductCodeRuleSaveType
    {
        CaptureGroup,
        DirectMatch,
        DontSave,
        Found,
        // One save under the names its readers use: the extra code rule dialog gives DontSave,
        // SaveSearchValue, SaveExplicitValue and SaveGroup, the rules' run saves for Found, UseValue and
        // RegexGroup, the rule's load refuses Group on a rule that is no regular expression, and the
        // configuration's grid shows None, SearchValue, DirectMatch and CaptureGroup.
        Group = CaptureGroup,
        None = DontSave,
        RegexGroup = CaptureGroup,
        SaveExplicitValue = DirectMatch,
        SaveGroup = CaptureGroup,
        SaveSearchValue = Found,
        SearchValue = Found,
        UseValue = DirectMatch
    }
}
