/*
 * One audit entry for a hash code: its ID, hash, date and a free-text note.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class LineItemMasterHashCodeAudit
    {
        public int ID { get; set; }
        public string HashCode { get; set; }
        public DateTime Date { get; set; }
        public string Note { get; set; }

    }
}
