/*
 * One detail row of a processing audit: an action code, a ParentID, a time, and a line item master
 * given by ID and by number.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class ServerProcessingAuditDetail
    {
        public int Action { get; set; }
        public Guid ID { get; set; }
        public Guid LineItemMasterID { get; set; }
        public Guid ParentID { get; set; }
        public DateTime ProcessDate { get; set; }
        public int LineItemMasterNumber { get; set; }

    }
}
