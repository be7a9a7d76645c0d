/*
 * Hash codes of one line item master. There is one with line numbers, one without, and a plain
 * hash code, all as strings.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class LineItemMasterHashCode
    {
        public string HashCodeNoLineItemNumbers { get; set; }
        public string HashCodeLineNumbers { get; set; }
        public Guid LineItemMasterID { get; set; }
        public string HashCode { get; set; }

    }
}
