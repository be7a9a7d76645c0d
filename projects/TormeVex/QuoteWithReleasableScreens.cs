/*
 * A quote with screens to release, listing its lot, address, client, ship date and a flag
 * requiring release-all-screens security.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class QuoteWithReleasableScreens
    {
        public Guid QuoteID { get; set; }
        public string Lot { get; set; }
        public string Address1 { get; set; }
        public Guid ClientID { get; set; }
        public string ClientName { get; set; }
        public bool RequireReleaseAllScreensSecurity { get; set; }
        public DateTime ShipDate { get; set; }


    }
}
