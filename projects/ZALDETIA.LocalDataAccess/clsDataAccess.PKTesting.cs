using System;
using System.Data;

namespace ZALDETIA.LocalDataAccess
{
    /// <summary>The client members PK testing asks of either store; the local store keeps neither.</summary>
    public partial class clsDataAccess
    {
        /// <summary>User-to-client security is merged on the server only: the local store has no client-specific settings.</summary>
        public string GetUserClientSecurity(Guid clientID)
        {
            return "";
        }

        /// <summary>Ship addresses are kept on the server: the local store's answer has no table.</summary>
        public DataSet GetClientShippingDefault(Guid ClientID)
        {
            return new DataSet();
        }
    }
}
