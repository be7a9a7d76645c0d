using System;
using System.Collections.Generic;

namespace TormeVex
{
    /// <summary>The members the server data access (RemoteDataAccessSQL) fills and reads.</summary>
    public partial class Notification
    {
        public int AffectedTaskID { get; set; }
        public int TriggeringTaskID { get; set; }
        public Guid ParentID { get; set; }
        public int UnavailableDays { get; set; }
    }
}
