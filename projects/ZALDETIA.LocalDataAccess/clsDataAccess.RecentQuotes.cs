using System;

namespace ZALDETIA.LocalDataAccess
{
    public partial class clsDataAccess
    {
        /// <summary>
        /// A manufacturer's new quote is open in its recent quotes (the client's copy and alternate): the
        /// local store keeps no recent quotes list and no per-user state of a quote, so nothing is
        /// recorded here.
        /// </summary>
        public void SetManufacturerOpenForRecentQuotes(Guid QuoteID, Guid UserID)
        {
        }
    }
}
