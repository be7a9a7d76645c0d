/*
 * Adds the client's name, billing name, country, currency, taxes, extra field and stored shipping
 * address, plus the release-screens option.
 */
using System;
using System.Collections.Generic;

namespace TormeVex
{
    /// <summary>The members the server data access (RemoteDataAccessSQL) fills and reads.</summary>
    public partial class ClientInfo
    {
        public ReleaseScreensOption ReleaseScreensOption { get; set; }


        public string ClientName { get; set; }
        public string BillingName { get; set; }
        public string Country { get; set; }
        public string CurrencyCode { get; set; }
        public float Tax1 { get; set; }
        public float Tax2 { get; set; }
        public string TaxID { get; set; }
        public string ExtraFieldLarge { get; set; }
        /// <summary>
        /// Kept apart from ShippingInfo, which may hold a quote's address instead of the client's
        /// own.
        /// </summary>
        public ClientShippingInfo DatabaseShippingInfo { get; set; }
    }
}
