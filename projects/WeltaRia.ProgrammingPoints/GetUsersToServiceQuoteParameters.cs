using System;
using System.Collections.Generic;
using ZALDETIA.ApplicationObject;

namespace WeltaRia.ProgrammingPoints
{
    /// <summary>
    /// Hook parameters for narrowing the users who may service a quote: the quote and the IDs of
    /// the users offered for it.
    /// </summary>
    public class GetUsersToServiceQuoteParameters : BaseProgrammingPointParams
    {
        public GetUsersToServiceQuoteParameters(clsApplicationObject appObject) : base(appObject)
        {
        }

        public Guid QuoteID { get; set; }

        public List<string> UserIdList { get; set; }
    }
}
