/*
 * Title parts that combine as bit flags.
 */
using System;

namespace WeltaRia
{
    [Flags]
    public enum TitleDisplayOptions
	{
		NotSet = 0,
        QuoteNumber = 1,
        QuoteName = 2,
        ClientName = 4,
        ClientIntegrationID = 8,
        CustomerSystemUser = 16,
        /// <summary>
        /// Sets every bit, so it also includes any bits no member names.
        /// </summary>
        All = ~0 // 32bit = -1
	}
}
