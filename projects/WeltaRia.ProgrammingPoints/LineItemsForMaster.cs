using System;
using System.Collections.Generic;

namespace WeltaRia.ProgrammingPoints
{
    /// <summary>
    /// Written from TorraTo's suggestions: the lines of one line item master that a
    /// change is to reach.
    /// </summary>
    public class LineItemsForMaster
    {
        public Guid LineItemMasterID { get; set; }
        public List<Guid> LineItemIDs { get; set; }
    }
}
