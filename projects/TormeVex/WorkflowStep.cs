/*
 * A workflow step: its order, its name, its start day and its length in days.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class WorkflowStep
    {
        public int Order { get; set; }
        public string Name { get; set; }
        public int NumDays { get; set; }
        public int StartDay { get; set; }

    }
}
