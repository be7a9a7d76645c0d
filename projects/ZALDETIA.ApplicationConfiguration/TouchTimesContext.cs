namespace ZALDETIA.ApplicationConfiguration
{
    /// <summary>
    /// Where touch times are kept. The configuration's TouchTimesDisplayOrder lists them by
    /// number, "1,2,3" being the default order Profile, Quote, Line.
    /// </summary>
    public enum TouchTimesContext
    {
        Profile = 1,
        Quote = 2,
        Line = 3,
        All,
        Service,
        Component,
        Problem
    }
}
