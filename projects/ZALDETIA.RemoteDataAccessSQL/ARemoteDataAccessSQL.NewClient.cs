using System;

namespace ZALDETIA.IDataAccess
{
    public abstract partial class ARemoteDataAccessSQL
    {
        /// <summary>Removes a discount from a client, with its effective dates (the client form formNewClient; written from its callers).</summary>
        public abstract void DeleteClientDiscount(Guid clientID, Guid discountID);
        /// <summary>Removes every discount of a client's shipping address, with their effective dates (the client form formNewClient).</summary>
        public abstract void DeleteClientShipAddrDiscounts(Guid clientShipAddrID);
    }
}
