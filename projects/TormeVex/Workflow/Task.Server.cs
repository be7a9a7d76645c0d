using System;
using System.Collections.Generic;

namespace TormeVex
{
    /// <summary>The members the server data access (RemoteDataAccessSQL) fills and reads.</summary>
    public partial class Task
    {
        public bool JustForOneQuote { get; set; }
        public int AppointmentType { get; set; }
        public QuoteTaskStatuses EmailOnStatus { get; set; }
    }
}
