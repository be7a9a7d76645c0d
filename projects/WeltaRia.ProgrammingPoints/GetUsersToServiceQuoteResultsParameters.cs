using System.Collections.Generic;

namespace WeltaRia.ProgrammingPoints
{
    /// <summary>What a GetUsersToServiceQuote hook hands back: the IDs of the users who may service the
    /// quote, or null to leave every offered user.</summary>
    public class GetUsersToServiceQuoteResultsParameters
    {
        public List<string> UserIdList { get; set; }
    }
}
