/*
 * Identifies a test baseline: the run time, test session, label, case, group, baseline session and
 * PK version of a run.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class BaseLineData
    {
        public DateTime TestSessionRunDateTime { get; set; }
        public int TestSessionID { get; set; }
        public string SessionLabel { get; set; }
        public int TestCaseID { get; set; }
        public int TestGroupID { get; set; }
        public int BaseLineSessionID { get; set; }
        public int PKVersion { get; set; }

    }
}
