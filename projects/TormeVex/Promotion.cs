/*
 * Plain data record for a promotion: ID, name, description, start, stop and last-updated dates,
 * backend name, and deleted and quote-header selection flags.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class Promotion
    {
        public bool Deleted { get; set; }

        public int ID { get; set; }
        public string Name { get; set; }
        public string Description { get; set; }
        public DateTime LastUpdated { get; set; }
        public DateTime StartDate { get; set; }
        public DateTime StopDate { get; set; }
        public string BackendName { get; set; }
        public bool SelectedOnQuoteHeader { get; set; }

    }
}
