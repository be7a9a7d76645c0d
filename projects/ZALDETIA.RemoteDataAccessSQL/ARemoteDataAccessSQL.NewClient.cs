using System;

namespace ZALDETIA.IDataAccess
{
    public abstract partial class ARemoteDataAccessSQL
    {
        /// <summary>Removes a discount from a client, with its effective dates (032's client form; written from its callers).</summary>
        public abstract void DeleteClientDiscount(Guid clientID, Guid discountID);
        /// <summary>Removes every discount of a client's shipping address, with their effective dates (032's client form).</summary>
        public abstract void DeleteClientShipAddrDiscounts(Guid clientShipAddrID);
    }
}
