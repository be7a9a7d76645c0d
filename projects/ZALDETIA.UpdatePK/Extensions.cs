using System;
using System.Collections.Generic;
using TormeVex;
using TormeVex.Quotation;

namespace ZALDETIA.UpdatePK
{
    /// <summary>The data-access calls EditItemShared makes in a form their types don't hold: handed on to the server's data access.</summary>
    internal static class Extensions
    {
        /// <summary>The server's order types (none without the server's data access).</summary>
        public static List<OrderType> GetOrderTypes(this ZALDETIA.IDataAccess.IDataAccess dataAccess)
        {
            var remote = dataAccess as ZALDETIA.IDataAccess.ARemoteDataAccessSQL;
            return remote != null ? remote.GetOrderTypes() : new List<OrderType>();
        }

        /// <summary>The client's license of a module, from the server's data access (0, none, without it: the service line then goes without touch-time figures).</summary>
        public static int GetLicenseIDForClient(this ZALDETIA.IDataAccess.IDataAccess dataAccess, Guid clientID, string module)
        {
            var remote = dataAccess as ZALDETIA.IDataAccess.ARemoteDataAccessSQL;
            return remote != null ? remote.GetLicenseIDForClient(clientID, module) : 0;
        }
    }
}
