/*
 * One status: its name and ID, a sort order and a type number.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class WorkflowStatus
    {
        public int StatusOrder { get; set; }
        public int StatusType { get; set; }
        public int StatusID { get; set; }
        public string StatusName { get; set; }

    }
}
