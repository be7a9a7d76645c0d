/*
 * Queues outgoing web API calls by inserting one row per call into the ApiMessageQueue table,
 * using a connection the caller supplies and must already have opened. The queue time comes from
 * the database clock in UTC. SendUpdateMessage stores the caller's method and body, with POST as
 * the default, while SendDeleteMessage always stores DELETE with no body.
 */
using TormeVex.SeparationMode;
using System;
using System.Data.SqlClient;
using System.Linq;

namespace ZALDETIA.RemoteDataAccessSQL
{
    internal static class ApiMessageQueueDataAccess
    {
        internal static void SendUpdateMessage(SqlConnection conn,
                                          ApiMessageKeyType keyType, string keyValue, string path, string data, string method = "POST") 
        {
            { 
                using (SqlCommand cmd = new SqlCommand("INSERT INTO ApiMessageQueue (FirstQueuedTime, KeyType, KeyValue, Path, ApiMethod, MethodData, TargetType) "
                    + "VALUES (GETUTCDATE(), @KeyType, @KeyValue, @Path, @ApiMethod, @MethodData, @TargetType)", conn)) 
                {
                    cmd.Parameters.AddWithValue("@KeyType", keyType);
                    // A null key is passed as DBNull, so the column receives NULL instead of the
                    // parameter being left without a value.
                    cmd.Parameters.AddWithValue("@KeyValue", (keyValue == null ? (object)DBNull.Value : keyValue));
                    cmd.Parameters.AddWithValue("@Path", path);
                    cmd.Parameters.AddWithValue("@ApiMethod", method);
                    cmd.Parameters.AddWithValue("@MethodData", data);
                    // The target is chosen from the path text. Any path containing "webmp", for
                    // example "api/webmp/orders", goes to the manufacturer API, and every other
                    // path goes to the ERP API.
                    if (path.Contains("webmp")) {
                        cmd.Parameters.AddWithValue("@TargetType", APIMessageAPITargetPathType.MANUFACTURER_WEBAPI);
                    } else {
                        cmd.Parameters.AddWithValue("@TargetType", APIMessageAPITargetPathType.ERP_WEBAPI);
                    }

                    cmd.ExecuteNonQuery();
                }
            }
        }

        internal static void SendDeleteMessage(SqlConnection conn,
                                                  ApiMessageKeyType keyType, string keyValue, string path) 
        {
            using (SqlCommand cmd = new SqlCommand("INSERT INTO ApiMessageQueue (FirstQueuedTime, KeyType, KeyValue, Path, ApiMethod, MethodData, TargetType) "
                    + "VALUES (GETUTCDATE(), @KeyType, @KeyValue, @Path, @ApiMethod, @MethodData, @TargetType)", conn))
            {
                cmd.Parameters.AddWithValue("@KeyType", keyType);
                cmd.Parameters.AddWithValue("@KeyValue", (keyValue == null ? (object)DBNull.Value : keyValue));
                cmd.Parameters.AddWithValue("@Path", path);
                cmd.Parameters.AddWithValue("@ApiMethod", "DELETE");
                cmd.Parameters.AddWithValue("@MethodData", DBNull.Value);
                // Delete messages always target the ERP API, whatever the path contains.
                cmd.Parameters.AddWithValue("@TargetType", APIMessageAPITargetPathType.ERP_WEBAPI);
                cmd.ExecuteNonQuery();

            }
        }
    }
}
