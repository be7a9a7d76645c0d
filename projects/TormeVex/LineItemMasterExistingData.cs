/*
 * Carries a single server timestamp for a line item master.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class LineItemMasterExistingData
    {
        public DateTime ServerTime { get; set; }

    }
}
