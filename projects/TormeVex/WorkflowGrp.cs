/*
 * A workflow group's ID, name, security text and statuses, as plain data.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class WorkflowGrp
    {
        public int GroupID { get; set; }
        public string GroupName { get; set; }
        public string GroupSecurity { get; set; }
        /// <summary>
        /// Null until assigned.
        /// </summary>
        public WorkflowStatusList GroupStatuses { get; set; }

    }
}
