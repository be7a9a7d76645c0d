namespace WeltaRia
{
    /// <summary>A window set of a series, with the switch that names its counterpart in the other series (GetTargetWSID).</summary>
    public class SeriesWSID
    {
        public int WSID { get; set; }
        public string Switch { get; set; }
    }
}

namespace TormeVex
{
    /// <summary>The e-mail messages of one mulled unit: its common, library, wrapping, window set, window and grille messages.</summary>
    public class EmailMessageList : System.Collections.ArrayList
    {
    }
}
