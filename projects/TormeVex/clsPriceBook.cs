using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class clsPriceBook
    {
        public int ID { get; set; }
        public string Name { get; set; }
        public DateTime StartDate { get; set; }
        public DateTime EndDate { get; set; }
        public string BackendName { get; set; }
        public bool AvailableForAllClients { get; set; }
        public bool IsDefault { get; set; }

        /// <summary>The PK test harness's price book list (WeltaRia.PKTestHarness) shows the price books by name.</summary>
        public override string ToString()
        {
            return Name ?? string.Empty;
        }

    }
}
