/*
 * Just a line item master's ID and its line number.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class LineItemMasterLimited
    {
        public Guid LineItemMasterID { get; set; }
        public int LineNumber { get; set; }

    }
}
