using System;
using WeltaRia.ProgrammingPoints;

namespace WeltaRia.ClientApplication.CustomUI
{
    /// <summary>A custom region asks the client to run the suggestion's action on a quote; Result is whether it ran.</summary>
    public class SuggestionTriggeredActionFromCustomRegionEventArgs : EventArgs
    {
        public Guid OriginalQuoteID { get; set; }
        public SuggestionInformation SuggestionInformation { get; set; }
        public bool Result { get; set; }
    }

    /// <summary>A custom region asks the client to redisplay the quote on screen.</summary>
    public class RefreshQuoteDisplayFromCustomRegionEventArgs : EventArgs
    {
    }
}
