using System;
using System.Collections.Generic;

namespace TormeVex.Quotation
{
    /// <summary>The members the server data access (RemoteDataAccessSQL) fills and reads.</summary>
    public partial class ProjectData
    {
        public List<TormeVex.Quotation.ProjectAnswer> Answers { get; set; } = new List<TormeVex.Quotation.ProjectAnswer>();

        public DateTime LastServerUpdate { get; set; }
        public byte PriceOnTable { get; set; }
        public bool GainedEntry { get; set; }
        public DateTime GainedEntryDate { get; set; }
    }
}
