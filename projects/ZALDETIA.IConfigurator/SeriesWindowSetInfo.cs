namespace WeltaRia
{
    /// <summary>A window set of a brand with its series, as the configurator reads them from the brand's PK.</summary>
    public class SeriesWindowSetInfo
    {
        public int iSeriesID { get; set; }
        public bool bActiveSeries { get; set; }
        public string sSeriesDisplayName { get; set; }
        public string sSeriesBackEndName { get; set; }
        public int iWindowSetID { get; set; }
        public string sWindowSetName { get; set; }
    }
}
