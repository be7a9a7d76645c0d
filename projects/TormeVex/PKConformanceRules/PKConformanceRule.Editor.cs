using System;
using System.Data;

namespace TormeVex.PKConformanceRules
{
    /// <summary>A rule's state and its last run's result, as the editor's data access saves and reloads them.</summary>
    public partial class PKConformanceRule
    {
        public byte Status { get; set; }
        public RuleRunStatuses RunStatus { get; set; }
        public int? TestSessionID { get; set; }
        public long? ResultID { get; set; }
        public int FailedRecordCount { get; set; }
        public string RunOutputMessage { get; set; }

        /// <summary>The run's result from a result row: the columns the data access writes for it.</summary>
        public void FillResultInfoFromDataReader(IDataRecord record)
        {
            RunStatus = (RuleRunStatuses)Convert.ToByte(record["RunStatus"]);
            FailedRecordCount = Convert.ToInt32(record["FailedRecordCount"]);
            RunOutputMessage = record["OutputMessage"] as string;
            TestSessionID = Convert.ToInt32(record["PKConformanceRuleTestSessionID"]);
        }
    }
}
