/*
 * Holds search criteria for method call log entries: a record limit, a method name, a date range,
 * and token, machine and user IDs.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class FunctionRemotingMessageLogSearch
    {
        public int MaxRecords { get; set; }
        public string MethodName { get; set; }

        public DateTime StartDate { get; set; }
        public DateTime StopDate { get; set; }
        public int TokenID { get; set; }
        public Guid MachineID { get; set; }
        public Guid UserID { get; set; }

    }
}
