/*
 * An archived application error row: the warehouse and user it came from, the error's number,
 * severity, state and message, when it occurred, and notes.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class ArchiveApplicationError
    {
        public int WarehouseID { get; set; }
        public string UserName { get; set; }
        public int ErrorNumber { get; set; }
        public int ErrorSeverity { get; set; }
        public int ErrorState { get; set; }
        public string ErrorMessage { get; set; }
        public DateTime OccurenceTime { get; set; }
        public string Notes { get; set; }

    }
}
