using System;

namespace ZALDETIA.LocalDataAccess
{
    /// <summary>
    /// IDataAccess.GetClientName for ValmeVo's bid sheet units step, written from its callers:
    /// the client's name as GetClientBilling reads it from the local Clients table.
    /// </summary>
    public partial class clsDataAccess
    {
        /// <summary>The client's name; empty when the client or its name is missing.</summary>
        public string GetClientName(Guid ClientID)
        {
            return GetClientBilling(ClientID).ClientName ?? string.Empty;
        }
    }
}
