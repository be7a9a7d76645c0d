using System;
using System.Collections.Generic;
using TormeVex;
using TormeVex.ABTesting;
using TormeVex.Quotation;
using WeltaRia.ProgrammingPoints;
using ZALDETIA.ApplicationObject;
using ZALDETIA.CustomUIFramework.Events;

// Written from 078's line item container bottom module (in no part), with only what it calls.

// Imported by 078's module; nothing of it is used.
namespace WeltaRia.CustomCode.Shared { }

namespace ApplicationQuery.Broker
{
    public static class ABTestHelper
    {
        /// <summary>
        /// The A/B evaluator of the quote: its evaluated test codes against the application's test
        /// definitions (none without the server database, so no action code is active).
        /// </summary>
        public static ABTestEvaluator CreateABTestEvaluator(clsQuotation quote, clsApplicationObject appObject, AProgrammingPoints programmingPoints)
        {
            return new ABTestEvaluator(quote.TestCodes, appObject.GetABTestDefinitions(), null);
        }
    }
}

namespace WeltaRia.ClientApplication.CustomUI
{
    /// <summary>A custom region asks the client to make an alternate of a quote with the options; Result is whether it was made.</summary>
    public class CreateAlternateFromCustomRegionEventArgs : EventArgs
    {
        public Guid OriginalQuoteID { get; set; }
        public CreateAlternateOptions Options { get; set; }
        public bool Result { get; set; }
    }

    /// <summary>Published by 078's suggestion on the custom UI's global events (071's OnCreateAlternateWithOptions takes its two values).</summary>
    public class CreateAlternateFromCustomRegionEvent : CustomUIEvent<CreateAlternateFromCustomRegionEventArgs>
    {
    }
}
