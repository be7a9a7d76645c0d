using System;

namespace ZALDETIA.IDataAccess
{
    /// <summary>The client members PK testing asks of the quote store: the user's security settings for a client and the client's shipping defaults.</summary>
    public partial interface IDataAccess
    {
        string GetUserClientSecurity(Guid clientID);
        System.Data.DataSet GetClientShippingDefault(Guid ClientID);
    }
}
