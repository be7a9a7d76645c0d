namespace WeltaRia
{
    /// <summary>The templates a unit was made from: its series by backend name, and the sub-unit kinds it splits into.</summary>
    public class WindowTemplates
    {
        public string SeriesBackendName { get; set; }
        public SubUnitTypes[] SplitList { get; set; }
    }
}
