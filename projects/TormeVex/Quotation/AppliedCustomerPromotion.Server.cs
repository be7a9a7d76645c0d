/*
 * Adds description, savings, promotion dates and extra data to the promotion; unlike AddressInfo,
 * these members start null or zero.
 */
using System;
using System.Collections.Generic;

namespace TormeVex.Quotation
{
    /// <summary>The members the server data access (RemoteDataAccessSQL) fills and reads.</summary>
    public partial class AppliedCustomerPromotion
    {
        public string Description { get; set; }
        public double Savings { get; set; }
        public int PromotionID { get; set; }
        /// <summary>
        /// Starts null, not empty, so a reader must check it before looking up a key.
        /// </summary>
        public Dictionary<int, string> TranslatedDescriptions { get; set; }
        public string DefaultDescription { get; set; }
        public DateTime StartDate { get; set; }
        public DateTime EndDate { get; set; }
        public string ExtraDataString { get; set; }
        public double ExtraDataDouble { get; set; }
    }
}
