using System;
using System.Collections.Generic;
using System.Data.Common;

namespace ZALDETIA.LocalDataAccess
{
    /// <summary>
    /// The clients' extra fields (Clients.ExtraField1..25) and the shipping branches set to each
    /// product group, as the server keeps them, in the local database.
    /// </summary>
    public partial class clsDataAccess
    {
        private const int cNumberOfExtraFields = 25;

        private const string cClientsTable = "CREATE TABLE IF NOT EXISTS Clients (ClientID GUID PRIMARY KEY, ClientName TEXT, IntegrationID TEXT, ExtraField1 TEXT, ExtraField2 TEXT, ExtraField3 TEXT, ExtraField4 TEXT, ExtraField5 TEXT, ExtraField6 TEXT, ExtraField7 TEXT, ExtraField8 TEXT, ExtraField9 TEXT, ExtraField10 TEXT, ExtraField11 TEXT, ExtraField12 TEXT, ExtraField13 TEXT, ExtraField14 TEXT, ExtraField15 TEXT, ExtraField16 TEXT, ExtraField17 TEXT, ExtraField18 TEXT, ExtraField19 TEXT, ExtraField20 TEXT, ExtraField21 TEXT, ExtraField22 TEXT, ExtraField23 TEXT, ExtraField24 TEXT, ExtraField25 TEXT)";

        private const string cProductGroupShippingBranchesTable = "CREATE TABLE IF NOT EXISTS ProductGroupShippingBranches (ProductGroupName TEXT, ShippingBranchID GUID)";

        /// <summary>
        /// The client's extra field; a Field outside 1..25 reads ExtraField1. Empty when the client
        /// or the value is missing.
        /// </summary>
        public string GetClientExtraField(Guid ClientID, int Field)
        {
            lock (m_oLockObject)
            {
                int iWhichField = (Field > 1 && Field <= cNumberOfExtraFields) ? Field : 1;
                using (DbConnection connection = GetDBConnection())
                using (DbCommand command = Command("SELECT ExtraField" + iWhichField.ToString() + " FROM Clients WHERE ClientID = @ClientID", connection, new object[] { "@ClientID", ClientID }))
                {
                    object value = command.ExecuteScalar();
                    return value == null || value == DBNull.Value ? string.Empty : value.ToString();
                }
            }
        }

        /// <summary>The shipping branches set to the product group, in the order they were stored; empty for a null name.</summary>
        public List<Guid> GetShippingBranchIdsForProductGroup(string productGroupName)
        {
            lock (m_oLockObject)
            {
                List<Guid> shippingBranchIds = new List<Guid>();
                if (productGroupName != null)
                {
                    using (DbConnection connection = GetDBConnection())
                    using (DbCommand command = Command("SELECT ShippingBranchID FROM ProductGroupShippingBranches WHERE ProductGroupName = @ProductGroupName ORDER BY rowid", connection, new object[] { "@ProductGroupName", productGroupName }))
                    using (DbDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            shippingBranchIds.Add((Guid)reader["ShippingBranchID"]);
                        }
                    }
                }
                return shippingBranchIds;
            }
        }
    }
}
