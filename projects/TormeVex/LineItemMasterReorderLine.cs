/*
 * One line being reordered, given by its previous master ID, major and minor line numbers,
 * description and order number.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class LineItemMasterReorderLine
    {
        public Guid PreviousLineItemMasterID { get; set; }
        public int PreviousMajorLineNumber { get; set; }
        public int PreviousMinorLineNumber { get; set; }
        public string PreviousLineDescription { get; set; }
        public string PreviousOrderNumber { get; set; }

    }
}
