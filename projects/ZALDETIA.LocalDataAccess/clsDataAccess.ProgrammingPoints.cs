using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using TormeVex;

namespace ZALDETIA.LocalDataAccess
{
    /// <summary>
    /// What the customer's programming points ask of either store. The local store keeps the
    /// clients' integration IDs; ship addresses, shipping branches, setup charges, client discount
    /// dates and the synchronization times are kept on the server.
    /// </summary>
    public partial class clsDataAccess
    {
        /// <summary>The client's integration ID; empty when the client or the value is missing.</summary>
        public string GetClientIntegrationID(Guid ClientID)
        {
            lock (m_oLockObject)
            {
                using (DbConnection connection = GetDBConnection())
                using (DbCommand command = Command("SELECT IntegrationID FROM Clients WHERE ClientID = @ClientID", connection, new object[] { "@ClientID", ClientID }))
                {
                    object value = command.ExecuteScalar();
                    return value == null || value == DBNull.Value ? string.Empty : value.ToString();
                }
            }
        }

        /// <summary>Ship addresses are kept on the server: the local store's answer has no table.</summary>
        public DataSet GetClientShipping(Guid ClientID)
        {
            return new DataSet();
        }

        /// <summary>Shipping branches are kept on the server: none here.</summary>
        public ShippingBranch GetShippingBranch(Guid ID)
        {
            return null;
        }

        /// <summary>Setup charges are kept on the server: none here.</summary>
        public CustomSetupChargeList GetCustomSetupCharges(bool bIncludeDeleted)
        {
            return new CustomSetupChargeList();
        }

        /// <summary>Client discounts are kept on the server: none here.</summary>
        public Dictionary<string, List<ClientDiscountEffectiveDate>> GetClientDiscountEffectiveDates(Guid clientId)
        {
            return new Dictionary<string, List<ClientDiscountEffectiveDate>>();
        }

        /// <summary>When the server last changed the table this machine synchronizes; the local store keeps no such time, so it reads as never.</summary>
        public DateTime GetSynchronizationTableLastModified(LocalSynchronizationTableType tableType)
        {
            return DateTime.MinValue;
        }

        /// <summary>How many clients the user has (a manufacturer's are all clients).</summary>
        public int GetClientsForUserCount(Guid UserID, bool bManufacturer)
        {
            return GetClientsForUser(UserID, bManufacturer, false).Count;
        }

        /// <summary>The user's first client by name; Guid.Empty when the user has none.</summary>
        public Guid GetClientForUser(Guid UserID)
        {
            System.Collections.ArrayList clients = GetClientsForUser(UserID, false, false);
            return clients.Count == 0 ? Guid.Empty : ((TormeVex.NameValue.NameGUID)clients[0]).ID;
        }
    }
}
