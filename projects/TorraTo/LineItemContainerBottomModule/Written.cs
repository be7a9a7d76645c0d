using System;
using System.Collections.Generic;
using TormeVex;
using TormeVex.ABTesting;
using TormeVex.Quotation;
using WeltaRia.ProgrammingPoints;
using ZALDETIA.ApplicationObject;

// Written from the line item container bottom module, with only what it calls.

// Imported by the module; nothing of it is used.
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
