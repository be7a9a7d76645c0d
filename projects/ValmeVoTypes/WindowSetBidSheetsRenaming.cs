namespace ValmeVoTypes
{
    // Written from their callers (ValmeVo's units step). The units step hands these to
    // the PK library's custom functions, which fill them, and reads them back.

    /// <summary>GetWindowSetRenamingFlag sets whether the brand's windowsets are renamed on bid sheets.</summary>
    public class WindowSetBidSheetsRenamingFlag
    {
        public bool WindowSetBidSheetsRenamingEnabled { get; set; }
    }

    /// <summary>GetRenamedWindowSetName gets the series name and sets the name it is shown under.</summary>
    public class WindowSetBidSheetsRenamingParameter
    {
        public string SeriesName { get; set; }
        public string RenamedSeriesName { get; set; }
    }
}
