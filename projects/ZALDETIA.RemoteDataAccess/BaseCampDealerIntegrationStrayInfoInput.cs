using System;

namespace ZALDETIA.RemoteDataAccess
{
    /// <summary>What the dealer integration asks the quote service about a quote.</summary>
    public class BaseCampDealerIntegrationStrayInfoInput
    {
        public Guid QuoteID { get; set; }
    }
}
