/*
 * An archived automation error row, like ArchiveApplicationError but with the source and command
 * in place of the error's number, severity and state.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class ArchiveDMOAutomationError
    {
        public int WarehouseID { get; set; }
        public string UserName { get; set; }
        public string Source { get; set; }
        public string ErrorMessage { get; set; }
        public DateTime OccurenceTime { get; set; }
        public string Command { get; set; }
        public string Notes { get; set; }

    }
}
