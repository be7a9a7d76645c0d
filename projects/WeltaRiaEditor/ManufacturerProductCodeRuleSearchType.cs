namespace WeltaRiaEditor
{
    public enum ManufacturerProductCodeRuleSearchType
    {
        All,
        Contains,
        Custom,
        EndsWith,
        RegEx,
        StartsWith,
        // One search under the names its readers use: the extra code rule dialog gives RegEx and All
        // ("Entire text"), the rule's load builds the pattern for Regex, the rules' run takes the
        // whole code for Global, and the configuration's grid shows None as "All".
        Global = All,
        None = All,
        Regex = RegEx
    }
}
