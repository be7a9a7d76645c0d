using System;
using System.Data.Common;

namespace ZALDETIA.LocalDataAccess
{
    /// <summary>
    /// IDataAccess.GetClientName for 106's bid sheet units step, written from its callers (in no
    /// part): the client's name in the local Clients table, as the client searches read it.
    /// </summary>
    public partial class clsDataAccess
    {
        /// <summary>The client's name; empty when the client or its name is missing.</summary>
        public string GetClientName(Guid ClientID)
        {
            lock (m_oLockObject)
            {
                using (DbConnection connection = GetDBConnection())
                using (DbCommand command = Command("SELECT ClientName FROM Clients WHERE ClientID = @ClientID", connection, new object[] { "@ClientID", ClientID }))
                {
                    object value = command.ExecuteScalar();
                    return value == null || value == DBNull.Value ? string.Empty : value.ToString();
                }
            }
        }
    }
}
