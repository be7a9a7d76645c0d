using System;
using System.Collections.Generic;

namespace TormeVex.Quotation
{
    /// <summary>The members the server data access (RemoteDataAccessSQL) fills and reads.</summary>
    public partial class LineItemMasterDealerVendor
    {
        public string QuoteNumber { get; set; }
        public int LineItemCount { get; set; }
        public string QuoteXML { get; set; }
        public string ErrorMessage { get; set; }

        public QuoteStatus VendorQuoteStatus { get; set; }

        public Guid QuoteID { get; set; }
    }
}
