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
        // One search under the names its readers use: the extra code rule dialog (239) gives RegEx and All
        // ("Entire text"), the rule's load (273) builds the pattern for Regex, the rules' run (175) takes the
        // whole code for Global, and the configuration's grid (239) shows None as "All".
        Global = All,
        None = All,
        Regex = RegEx
    }
}
