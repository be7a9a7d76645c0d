using System;
using WeltaRia.ProgrammingPoints;
using ZALDETIA.CustomUIFramework.Events;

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

    /// <summary>Published by a custom region on the custom UI's global events; Form1 runs the suggestion's action.</summary>
    public class SuggestionTriggeredActionFromCustomRegionEvent : CustomUIEvent<SuggestionTriggeredActionFromCustomRegionEventArgs>
    {
    }

    /// <summary>Published by a custom region on the custom UI's global events; Form1 redisplays the current quote.</summary>
    public class RefreshQuoteDisplayFromCustomRegionEvent : CustomUIEvent<RefreshQuoteDisplayFromCustomRegionEventArgs>
    {
    }
}

namespace WeltaRia.ClientApplication.CustomUI
{
    /// <summary>A custom region asks the client to copy a quote with the options; Result is the copy's ID (Guid.Empty when none was made).</summary>
    public class CopyQuoteFromCustomRegionEventArgs : EventArgs
    {
        public Guid OriginalQuoteID { get; set; }
        public ZALDETIA.QuoteManagement.QuoteCopyOptions Options { get; set; }
        public Guid Result { get; set; }
    }

    /// <summary>A custom region asks the client to send the quote its options (BaseQuoteProgrammingPointParams) hold.</summary>
    public class SendQuoteFromCustomRegionEventArgs : EventArgs
    {
        public object Options { get; set; }
        public bool WasSendSuccessful { get; set; }
    }

    /// <summary>A custom region asks the client to make an alternate of a quote with the options; Result is whether it was made.</summary>
    public class CreateAlternateFromCustomRegionEventArgs : EventArgs
    {
        public Guid OriginalQuoteID { get; set; }
        public CreateAlternateOptions Options { get; set; }
        public bool Result { get; set; }
    }

    /// <summary>Published by TorraTo's suggestion on the custom UI's global events (Form1's OnCreateAlternateWithOptions takes its two values).</summary>
    public class CreateAlternateFromCustomRegionEvent : CustomUIEvent<CreateAlternateFromCustomRegionEventArgs>
    {
    }

    public class CopyQuoteFromCustomRegionEvent : CustomUIEvent<CopyQuoteFromCustomRegionEventArgs>
    {
    }

    public class SendQuoteFromCustomRegionEvent : CustomUIEvent<SendQuoteFromCustomRegionEventArgs>
    {
    }
}
