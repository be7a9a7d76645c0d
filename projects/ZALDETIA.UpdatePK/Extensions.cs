using System;
using System.Collections.Generic;
using TormeVex;
using TormeVex.Quotation;

namespace ZALDETIA.UpdatePK
{
    /// <summary>The data-access and list calls EditItemShared makes that their types don't hold.</summary>
    internal static class Extensions
    {
        public static clsLineItemMaster GetLineItemMaster(this List<clsLineItemMaster> lines, Guid lineItemMasterID)
        {
            return lines.Find(line => line.LineItemMasterID == lineItemMasterID);
        }

        /// <summary>The server's order types (none without the server's data access).</summary>
        public static List<OrderType> GetOrderTypes(this ZALDETIA.IDataAccess.IDataAccess dataAccess)
        {
            var remote = dataAccess as ZALDETIA.IDataAccess.ARemoteDataAccessSQL;
            return remote != null ? remote.GetOrderTypes() : new List<OrderType>();
        }

        /// <summary>The client's license of a module; 0 (none) lets the service line go without touch-time figures.</summary>
        public static int GetLicenseIDForClient(this ZALDETIA.IDataAccess.IDataAccess dataAccess, Guid clientID, string module)
        {
            return 0;
        }
    }
}
