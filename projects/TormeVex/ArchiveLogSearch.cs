/*
 * Search criteria for archived logs: a user name, a record cap, and a start and stop date.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class ArchiveLogSearch
    {
        public string UserName { get; set; }
        public int MaxRecords { get; set; }

        public DateTime StartDate { get; set; }
        public DateTime StopDate { get; set; }

    }
}
