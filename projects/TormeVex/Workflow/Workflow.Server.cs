/*
 * Adds to the workflow template the order types, business segments and clients it is tied to,
 * three Default flags, its parent and its steps.
 */
using System;
using System.Collections.Generic;

namespace TormeVex
{
    /// <summary>The members the server data access (RemoteDataAccessSQL) fills and reads.</summary>
    public partial class Workflow
    {
        /// <summary>
        /// These three lists start empty rather than null, so callers can add to them at once.
        /// </summary>
        public List<int> OrderTypes { get; set; } = new List<int>();
        public List<int> BusinessSegments { get; set; } = new List<int>();
        public List<System.Guid> Clients { get; set; } = new List<System.Guid>();

        public int ParentID { get; set; }
        public bool EmailSubmitter { get; set; }
        public bool IsCustomProcessWF { get; set; }
        /// <summary>
        /// Not initialized, so it stays null until assigned, unlike the three lists above.
        /// </summary>
        public WorkflowStepList Steps { get; set; }
        public string ParentName { get; set; }
        public bool OrderTypeDefault { get; set; }
        public bool BusinessSegmentDefault { get; set; }
        public bool ClientDefault { get; set; }
    }
}
