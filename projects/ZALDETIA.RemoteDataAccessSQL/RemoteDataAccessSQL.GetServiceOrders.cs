/*
 * Reads one client's open service orders, meaning rows whose Ordered is not 1, and sorts them by
 * Lot. Each row is joined to its quote's shipping address and quote number, then mapped into a
 * ServiceOrder and added to the returned list. The list comes back empty, not null, when no row
 * matches.
 */
using System;
using System.Data;
using System.Net.Cache;
using System.Net.NetworkInformation;
using System.Text;
using System.Security.Cryptography;
using System.Security.AccessControl;
using System.Data.SqlClient;
using System.Runtime.CompilerServices;

using TormeVex;

namespace ZALDETIA.RemoteDataAccessSQL
{
    public partial class RemoteDataAccessSQL : ZALDETIA.IDataAccess.ARemoteDataAccessSQL 
    {
        public override ServiceOrderList GetServiceOrders(Guid gClientID)
        {
            ServiceOrderList sol = new ServiceOrderList();
            ServiceOrder so = null;

            using (SqlConnection connection = new SqlConnection())
            {
                connection.ConnectionString = sDataBaseLocation;
                connection.Open();

                StringBuilder sbSQL = new StringBuilder();
                sbSQL.AppendLine("SELECT   SO.* ");
                sbSQL.AppendLine("         , QA.Address1 ");
                sbSQL.AppendLine("         , Q.QuoteNumber ");
                sbSQL.AppendLine("FROM     ServiceOrders SO ");
                // Inner joins leave out any service order with no QuoteShippingAddress or Quotes
                // row, and a quote with several address rows repeats the order once per address.
                sbSQL.AppendLine("         INNER JOIN QuoteShippingAddress QA ON SO.QuoteID = QA.QuoteID ");
                sbSQL.AppendLine("         INNER JOIN Quotes Q                ON SO.QuoteID = Q.QuoteID ");
                sbSQL.AppendLine("WHERE    SO.ClientID = @ClientID ");
                // Rows whose Ordered is NULL are also excluded, because a comparison with NULL is
                // not true in SQL.
                sbSQL.AppendLine("         AND SO.Ordered <> 1 ");
                sbSQL.AppendLine("ORDER BY SO.Lot");

                using (SqlCommand command = new SqlCommand(sbSQL.ToString(), connection))
                {
                    command.Parameters.AddWithValue("@ClientID", gClientID);
                    command.CommandTimeout = CommandTimeOut;
                    command.CommandType = CommandType.Text;

                    using (SqlDataReader reader = command.ExecuteReader())
                    {

                        while (reader.Read())
                        {
                            // A new object is made for every row, so each list entry is a separate
                            // ServiceOrder.
                            so = new ServiceOrder();
                            so.ClientID = gClientID;
                            // ShipHash has no NULL check, and DBNull.ToString() yields an empty
                            // string, so a NULL arrives as "".
                            so.ShipHash = reader["ShipHash"].ToString();
                            if (reader["Lot"] != DBNull.Value)
                                so.Lot = reader["Lot"].ToString();
                            else
                                so.Lot = string.Empty;

                            if (reader["Ordered"] != DBNull.Value)
                                so.Ordered = Convert.ToInt32(reader["Ordered"]);
                            else
                                so.Ordered = 1;

                            // The GUID is rebuilt from its string form, and new Guid() is
                            // Guid.Empty.
                            if (reader["QuoteID"] != DBNull.Value)
                                so.QuoteID = new Guid(reader["QuoteID"].ToString());
                            else
                                so.QuoteID = new Guid();

                            // When Address1 or QuoteNumber is NULL, the property keeps whatever
                            // default ServiceOrder gives it.
                            if (reader["Address1"] != DBNull.Value)
                                so.Address1 = reader["Address1"].ToString();

                            if (reader["QuoteNumber"] != DBNull.Value)
                                so.QuoteNumber = reader["QuoteNumber"].ToString();

                            sol.Add(so);


                        }
                    }
                }

            }
            return sol;
        }
    }
}
