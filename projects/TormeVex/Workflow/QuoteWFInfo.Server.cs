/*
 * Adds to QuoteWFInfo the current step, step list, client name, last update, overdue count, next
 * due date and a save flag; all are plain properties.
 */
using System;
using System.Collections.Generic;

namespace TormeVex
{
    /// <summary>The members the server data access (RemoteDataAccessSQL) fills and reads.</summary>
    public partial class QuoteWFInfo
    {
        public UserContexts UserContext { get; set; }
        public int CurrentStepID { get; set; }
        /// <summary>
        /// Not initialized here, so it stays null until set, unlike Tasks and TaskLinks in the
        /// other part.
        /// </summary>
        public WorkflowStepList Steps { get; set; }
        public string ClientName { get; set; }
        public DateTime LastUpdated { get; set; }
        public int OverdueTaskCount { get; set; }
        public DateTime NextDueDate { get; set; }
        public bool SaveRequired { get; set; }
    }
}
