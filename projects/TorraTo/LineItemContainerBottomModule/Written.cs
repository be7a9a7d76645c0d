using System;
using System.Collections.Generic;
using TormeVex;
using TormeVex.ABTesting;
using TormeVex.Quotation;
using WeltaRia.ProgrammingPoints;
using ZALDETIA.ApplicationObject;
using ZALDETIA.CustomUIFramework.Events;
using ZALDETIA.GlobalChanges;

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

namespace ZALDETIA.GlobalChanges
{
    /// <summary>
    /// GCNewWorkFlow's lines of a master: written here, as an extension, since its project
    /// (ZALDETIA.UpdatePK) is not this module's; it belongs in GCNewWorkFlow.
    /// </summary>
    public static class GCNewWorkFlowCandidateLines
    {
        /// <summary>
        /// The master's lines of the configurator (ID and type) that a global change may reach: not
        /// deleted or canceled; none of a locked master unless includeLocked (as GetCandidates).
        /// </summary>
        public static List<clsLineItem> GetCandidateLinesForGlobalChanges(this GCNewWorkFlow workflow, clsLineItemMaster lim, Guid configuratorID,
            ConfiguratorTypes configuratorType, bool includeLocked)
        {
            if (lim.IsLocked && !includeLocked)
                return new List<clsLineItem>();
            return lim.LineItems.FindAll(line => !line.Deleted && line.Canceled != CanceledStatus.Canceled
                && line.ConfiguratorID == configuratorID && line.ConfiguratorType == configuratorType);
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
