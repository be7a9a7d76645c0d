using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using ZALDETIA.IDataAccess;
using TormeVex;
using System.Transactions;
using System.Windows.Forms;
using WeltaRia;

namespace ZALDETIA.RemoteDataAccessSQL
{
    public partial class RemoteDataAccessSQL : IDataAccess.ARemoteDataAccessSQL
    {
        #region Public Members


        /// <summary>
        /// For each brand, clears user-to-brand rows and then re-adds them per client, so a user
        /// ends up holding the brand only if its client does. With refreshAllAssignmentsForBrand
        /// true, the delete removes the brand from every user whose name is any client's
        /// IntegrationID, once per brand. With it false, the delete is scoped to each listed
        /// client. The caller owns conn, and it must already be open.
        /// </summary>
        private void SyncBrandFilteringToUsers(List<Guid> clientIDs, List<int> brandIDs, bool refreshAllAssignmentsForBrand, SqlConnection conn)
        {
            // The subquery parentheses are left open here and closed below, with or without a
            // ClientID filter depending on the mode.
            string clientIDStatement = "DELETE FROM UsersToBrands WHERE BrandID = @BrandID AND UserID in (SELECT UserID FROM Users WHERE UserName in (SELECT IntegrationID FROM Clients";

            if (refreshAllAssignmentsForBrand)
            {
                clientIDStatement += "))";
            }
            else
            {
                clientIDStatement += " WHERE ClientID = @ClientID))";
            }


            // If no active client (Status = 0) has this ClientID, @ClientIntegrationID stays NULL,
            // the user count is 0 and nothing is inserted. The insert also needs exactly one
            // matching user, exactly one active client with that IntegrationID, and a
            // ClientsToBrands row for the pair.
            string insertStatement = "DECLARE @ClientIntegrationID varchar(200) " +
                "SELECT DISTINCT @ClientIntegrationID = IntegrationID FROM Clients WHERE ClientID = @ClientID and Status = 0 " +
                "IF (SELECT COUNT(userid) FROM Users WHERE UserName = @ClientIntegrationID) = 1 AND (SELECT COUNT(ClientID) FROM Clients WHERE IntegrationID = @ClientIntegrationID and Status = 0 ) = 1 " +
                " AND EXISTS(SELECT 1 FROM ClientsToBrands WHERE BrandID = @BrandID AND ClientID = @ClientID) " +
                "BEGIN " +
                "INSERT INTO UsersToBrands (UserID, BrandID) VALUES((SELECT Distinct userid FROM Users WHERE UserName = @ClientIntegrationID), @BrandID) END ";

            // Both commands are built once and reused for every brand and client, with only
            // parameter values changing between executions.
            using (SqlCommand deleteCommand = CreateCommand(conn, clientIDStatement, CommandType.Text))
            using (SqlCommand insertCommand = CreateCommand(conn, insertStatement, CommandType.Text))
            {
                deleteCommand.Parameters.Add("@BrandID", SqlDbType.Int);

                // @ClientID is added only in per-client mode, because the refresh-all delete text
                // has no such placeholder.
                if (!refreshAllAssignmentsForBrand)
                {
                    deleteCommand.Parameters.Add("@ClientID", SqlDbType.UniqueIdentifier);
                }

                insertCommand.Parameters.Add("@BrandID", SqlDbType.Int);
                insertCommand.Parameters.Add("@ClientID", SqlDbType.UniqueIdentifier);

                // Example: brands {5, 7}, clients {A}, per-client mode runs delete(5,A),
                // insert(5,A), delete(7,A), insert(7,A) in that order.
                foreach (int brandID in brandIDs)
                {

                    deleteCommand.Parameters["@BrandID"].Value = brandID;
                    insertCommand.Parameters["@BrandID"].Value = brandID;

                    // we know exactly who we are deleting so no need to loop them and verify them again
                    if (refreshAllAssignmentsForBrand)
                    {
                        // Runs before the client loop, so the inserts that follow for this brand
                        // are not wiped out.
                        deleteCommand.ExecuteNonQuery();
                    }

                    // With an empty client list in refresh-all mode, the brand is stripped from
                    // all matching users and nothing is re-added.
                    foreach (Guid guid in clientIDs)
                    {
                        if (!refreshAllAssignmentsForBrand)
                        {
                            deleteCommand.Parameters["@ClientID"].Value = guid;
                            deleteCommand.ExecuteNonQuery();
                        }

                        insertCommand.Parameters["@ClientID"].Value = guid;
                        insertCommand.ExecuteNonQuery();
                    }
                }
            }

        }

        /// <summary>
        /// Finds the clients whose integration ID matches a user assigned to the brand
        /// while the client itself is not assigned to that brand.
        /// </summary>
        /// <param name="brandID">Brand to query</param>
        /// <returns>The clients that are out of sync with their users</returns>
        public override ClientsList GetClientsNotInSyncWithUsers(int brandID)
        {
            // Lists clients whose same-named user holds the brand while the client has no
            // ClientsToBrands row for it.
            var results = new ClientsList();

            using (var conn = GetSqlConnection())
            using (var cmd = new SqlCommand())
            {
                cmd.Connection = conn;
                cmd.Parameters.Add("@BrandID", SqlDbType.Int).Value = brandID;
                // t2 holds clients whose IntegrationID is the user name of a user assigned to
                // @BrandID. The right outer join keeps every t2 row, and the IS NULL filter keeps
                // only those with no ClientsToBrands row for that brand.
                cmd.CommandText = "" +
                "SELECT " +
"t2.ClientID, " +
"           t2.IntegrationID, " +
                    "           t2.IntegrationID2 " +
                    "from ClientsToBrands " +
                    "           right outer join ((SELECT ClientID, IntegrationID, IntegrationID2 " +
                    "           from Clients where " +
                    "                   IntegrationID in (SELECT UserName FROM UsersToBrands JOIN Users on Users.UserID = UsersToBrands.UserID AND BrandID = @BrandID AND UserName IN " +
                    "(SELECT IntegrationID FROM Clients)))) t2 " +
                    "           on t2.ClientID = ClientsToBrands.ClientID and BrandID = @BrandID where ClientsToBrands.ClientID is null";

                using (var reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        // ClientID is cast without a null check; the two integration IDs are set
                        // only when not NULL, so otherwise they keep their defaults.
                        var client = new Clients
                        {
                            ClientID = (Guid)reader["ClientID"]
                        };
                        if (reader["IntegrationID"] != DBNull.Value)
                        {
                            client.IntegrationID = reader["IntegrationID"].ToString();
                        }
                        if (reader["IntegrationID2"] != DBNull.Value)
                        {
                            client.IntegrationID2 = reader["IntegrationID2"].ToString();
                        }
                        results.Add(client);
                    }
                }
            }
            return results;
        }

        /// <summary>
        /// Generates records in the ClientsToBrands table based off of the client groupings that a client belongs to
        /// </summary>
        /// <param name="clientList">List of clients to create client assignments for</param>
        public override void GenerateClientsToBrandRecords(List<Guid> clientList)
        {
            // Read once, so every client in this call is handled with the same setting.
            bool shouldSyncBrandFilteringWithToUsers = AppConfig.SyncBrandFilteringBetweenUserAndClient;

            using (var conn = GetSqlConnection())
            using (var cmd = CreateCommand(conn, null, CommandType.Text))
            {
                // One command is shared by all statements for a client; CommandText is swapped
                // between steps while @ClientID stays bound.
                cmd.Parameters.Add("@ClientID", SqlDbType.UniqueIdentifier);

                foreach (Guid id in clientList)
                {
                    cmd.Parameters["@ClientID"].Value = id;

                    List<int> initialBrands = new List<int>();

                    //we only want to check if this client has any initial brands if we are syncing brand filtering
                    if (shouldSyncBrandFilteringWithToUsers)
                    {
                        // Captured before the delete below, because afterwards these rows are
                        // gone.
                        cmd.CommandText = "SELECT BrandID FROM ClientsToBrands WHERE ClientID = @ClientID and AutoGenerated = 1";

                        using (SqlDataReader reader = cmd.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                int current = reader.GetInt32(0);
                                if (!initialBrands.Contains(current))
                                {
                                    initialBrands.Add(current);
                                }
                            }
                        }
                    }

                    cmd.CommandText = "DELETE FROM ClientsToBrands WHERE ClientID = @ClientID AND AutoGenerated = 1";
                    cmd.ExecuteNonQuery();

                    // Adds one row per distinct brand from the client's groupings. Brands the
                    // client still holds (the manual rows left after the delete) are skipped, so
                    // no duplicate client/brand pair is created.
                    cmd.CommandText = "INSERT INTO ClientsToBrands (ClientID, BrandID, AutoGenerated) " +
                                      "SELECT DISTINCT @ClientID, BrandID, 1 FROM ClientGroupingsToBrands WHERE " +
                                      "ClientGroupingID IN (SELECT ClientGroupingID FROM ClientsToClientGroupings WHERE ClientID = @ClientID) " +
                                      "AND BrandID NOT IN (SELECT BrandID FROM ClientsToBrands WHERE @ClientID = ClientID)";
                    cmd.ExecuteNonQuery();

                    if (shouldSyncBrandFilteringWithToUsers)
                    {
                        // Same query as before the rebuild; the results merge into initialBrands
                        // without duplicates.
                        cmd.CommandText = "SELECT BrandID FROM ClientsToBrands WHERE ClientID = @ClientID and AutoGenerated = 1";

                        using (SqlDataReader reader = cmd.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                int current = reader.GetInt32(0);
                                if (!initialBrands.Contains(current))
                                {
                                    initialBrands.Add(current);
                                }
                            }
                        }
                    }

                    if (shouldSyncBrandFilteringWithToUsers && initialBrands.Count > 0)
                    {
                        SyncBrandFilteringToUsers(new List<Guid>() { id }, initialBrands, false, conn);
                    }
                }
            }
        }

        /// <summary>
        /// Returns the brands assigned to the grouping and its parent groupings as checked,
        /// and the other brands assigned to clients in the grouping as indeterminate.
        /// </summary>
        /// <param name="clientGroupingID">Grouping to return brand assignments for</param>
        /// <returns>The list of brands</returns>
        public override List<KeyValuePair<int, CheckState>> GetBrandsAllowedForClientGrouping(Guid clientGroupingID)
        {
            // Each brand appears at most once, as Checked for grouping-level brands or
            // Indeterminate for brands that only the member clients hold.
            var results = new List<KeyValuePair<int, CheckState>>();

            using (var conn = GetSqlConnection())
            using (var cmd = new SqlCommand())
            {
                cmd.Connection = conn;

                // Brands of the grouping itself, plus brands of every ParentID listed with this
                // grouping as ChildID.
                cmd.CommandText = "SELECT DISTINCT BrandID FROM ClientGroupingsToBrands WHERE ClientGroupingID = @ClientGroupingID OR " +
                                  "ClientGroupingID IN (SELECT ParentID FROM ClientGroupingsToClientGroupings WHERE ChildID = @ClientGroupingID)";
                cmd.Parameters.Add("@ClientGroupingID", SqlDbType.UniqueIdentifier).Value = clientGroupingID;
                List<int> partialBrands = new List<int>();

                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        // Values come from a DISTINCT query, so the list has no repeats.
                        partialBrands.Add((int)reader["BrandID"]);
                    }
                }

                cmd.CommandText = "SELECT DISTINCT CB.BrandID FROM ClientsToBrands AS CB " +
                                  "JOIN ClientsToClientGroupings AS CCG ON CCG.ClientGroupingID = @ClientGroupingID " +
                                  "WHERE CB.ClientID = CCG.ClientID";

                List<int> excludedBrands = new List<int>();
                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        int nextID = (int)reader["BrandID"];
                        // Brands already marked Checked are skipped. Example: grouping brands
                        // {1,2}, client brands {2,3} gives 1 and 2 Checked and 3 Indeterminate.
                        if (!partialBrands.Contains(nextID))
                        {
                            excludedBrands.Add((int)reader["BrandID"]);
                        }
                    }
                }

                foreach (int brand in partialBrands)
                {
                    results.Add(new KeyValuePair<int, CheckState>(brand, CheckState.Checked));
                }
                foreach (int brand in excludedBrands)
                {
                    results.Add(new KeyValuePair<int, CheckState>(brand, CheckState.Indeterminate));
                }
            }
            return results;
        }

        /// <summary>
        /// Creates the client grouping hierarchies in the list with the specified distributor ID
        /// </summary>
        /// <param name="recordsToImport">Client grouping hierarchies to create</param>
        /// <param name="distributorID">Distributor ID to assign to each created hierarchy</param> 
        /// <param name="searchOnly">Set to true to skip hierarchy creation - only lookup IDs</param>
        /// <returns>List of hierarchy IDs</returns>
        public override int[] ImportClientGroupingHierarchies(ClientGroupingHierarchyList recordsToImport, int distributorID, bool searchOnly)
        {
            // Slot i receives the ID for recordsToImport[i]; every slot is written in the loop.
            var newClientHierarchyIds = new int[recordsToImport.Count];

            using (var conn = GetSqlConnection())
            using (var cmd = new SqlCommand())
            {
                // On a match, the update bumps LastUpdated and returns the row ID through OUTPUT.
                // A NULL distributor needs the explicit IS NULL pair, because DistributorID = NULL
                // never matches.
                var update = "update ClientGroupingHierarchies set LastUpdated = @LastUpdated output INSERTED.ID where Name = @Name and (DistributorID = @DistributorID or (DistributorID is null and @DistributorID is null))";
                var insert = "insert into ClientGroupingHierarchies (Name, DistributorID, LastUpdated) output INSERTED.ID values (@Name, @DistributorID, @LastUpdated)";
                // Search mode only reads, using a NOLOCK hint, and changes nothing.
                var search = "select ID from ClientGroupingHierarchies with (NOLOCK) where Name = @Name and (DistributorID = @DistributorID or (DistributorID is null and @DistributorID is null))";

                cmd.CommandText = searchOnly ? search : update;
                cmd.Connection = conn;
                cmd.Parameters.Add(@"@Name", SqlDbType.NVarChar);
                cmd.Parameters.Add(@"@LastUpdated", SqlDbType.SmallDateTime);
                cmd.Parameters.Add(@"@DistributorID", SqlDbType.Int);

                // A distributorID of zero or less is stored and matched as NULL.
                if (distributorID > 0)
                {
                    cmd.Parameters[2].Value = distributorID;
                }
                else
                {
                    cmd.Parameters[2].Value = DBNull.Value;
                }

                for (int i = 0; i < recordsToImport.Count; i++)
                {
                    var item = recordsToImport[i];

                    // The 50-character truncation is written back into the caller's item, so the
                    // list reflects the stored name.
                    if (item.Name.Length > 50)
                    {
                        item.Name = item.Name.Substring(0, 50);
                    }

                    cmd.Parameters[0].Value = item.Name;
                    // DateTime.MinValue is treated as unset and replaced with local now, which is
                    // also written back to the item.
                    if (item.LastUpdated == DateTime.MinValue)
                    {
                        item.LastUpdated = DateTime.Now;
                    }

                    cmd.Parameters[1].Value = item.LastUpdated;

                    // ExecuteScalar returns null when the update or search matched no row.
                    var result = cmd.ExecuteScalar();

                    if (result == null || result == DBNull.Value)
                    {
                        if (searchOnly)
                        {
                            // In search mode, 0 stands for a hierarchy that was not found.
                            result = 0;
                        }
                        else
                        {
                            // When the update matched nothing, inserts the row and takes the new
                            // ID from OUTPUT. It then restores the update text for the next item.
                            cmd.CommandText = insert;
                            result = cmd.ExecuteScalar();
                            cmd.CommandText = update;
                        }
                    }

                    newClientHierarchyIds[i] = Convert.ToInt32(result);
                }
            }
            return newClientHierarchyIds;
        }

        /// <summary>
        /// Creates the clients in the list with the specified distributor ID
        /// </summary>
        /// <param name="recordsToImport">Clients to create</param>
        /// <param name="distributorID">Distributor ID to assign to each created client</param> 
        /// <param name="searchOnly">Set to true to skip client creation - only lookup IDs</param>
        /// <returns>List of clientIDs created</returns>
        public override Guid[] ImportClients(ClientsList recordsToImport, int distributorID, bool searchOnly)
        {
            // Slot i receives the ID the procedure returns for recordsToImport[i], or Guid.Empty
            // when it returns NULL.
            Guid[] newClientIDs = new Guid[recordsToImport.Count];
            using (var conn = GetSqlConnection())
            using (var cmd = new SqlCommand("ImportClient", conn))
            {
                // Names use a column type chosen by this helper from the connection string; the
                // integration IDs are always NVarChar.
                SqlDbType nType = ParadigmPlus.DetermineI18NStatus.GetVarCharType(base.ConnectionString);

                cmd.CommandType = CommandType.StoredProcedure;
                // The loop below sets values by index, so this Add order (0 = SuggestedClientID
                // through 5 = Status) must stay as it is.
                cmd.Parameters.Add(@"@SuggestedClientID", SqlDbType.UniqueIdentifier);
                cmd.Parameters.Add(@"@IntegrationID", SqlDbType.NVarChar);
                cmd.Parameters.Add(@"@IntegrationID2", SqlDbType.NVarChar);
                cmd.Parameters.Add(@"@ClientName", nType);
                cmd.Parameters.Add(@"@BillName", nType);
                cmd.Parameters.Add(@"@Status", SqlDbType.Int);
                cmd.Parameters.Add(@"@DistributorID", SqlDbType.Int);

                // Zero or negative distributorID is passed to the procedure as NULL.
                if (distributorID > 0)
                {
                    cmd.Parameters["@DistributorID"].Value = distributorID;
                }
                else
                {
                    cmd.Parameters["@DistributorID"].Value = DBNull.Value;
                }
                // Set once for all rows, since the flag does not change per client.
                cmd.Parameters.Add(@"@SearchOnly", SqlDbType.Bit);
                cmd.Parameters["@SearchOnly"].Value = searchOnly;

                for (int i = 0; i < recordsToImport.Count; i++)
                {
                    Clients client = recordsToImport[i];

                    // Truncation to 50 characters is written back into the caller's Clients
                    // object.
                    if (client.ClientName != null && client.ClientName.Length > 50)
                    {
                        client.ClientName = client.ClientName.Substring(0, 50);
                    }

                    if (client.BillName != null && client.BillName.Length > 50)
                    {
                        client.BillName = client.BillName.Substring(0, 50);
                    }

                    // Adding default parameter values so query doesn't attempt to decide.
                    if (client.ClientID != Guid.Empty)
                    {
                        // Guid.Empty means no suggested ID and is sent as NULL.
                        cmd.Parameters[0].Value = client.ClientID;
                    }
                    else
                    {
                        cmd.Parameters[0].Value = DBNull.Value;
                    }

                    // Empty strings and null are both sent as NULL.
                    if (!String.IsNullOrEmpty(client.IntegrationID))
                    {
                        cmd.Parameters[1].Value = client.IntegrationID;
                    }
                    else
                    {
                        cmd.Parameters[1].Value = DBNull.Value;
                    }
                    if (!String.IsNullOrEmpty(client.IntegrationID2))
                    {
                        cmd.Parameters[2].Value = client.IntegrationID2;
                    }
                    else
                    {
                        cmd.Parameters[2].Value = DBNull.Value;
                    }
                    if (!String.IsNullOrEmpty(client.ClientName))
                    {
                        cmd.Parameters[3].Value = client.ClientName;
                    }
                    else
                    {
                        cmd.Parameters[3].Value = DBNull.Value;
                    }

                    if (!String.IsNullOrEmpty(client.BillName))
                    {
                        cmd.Parameters[4].Value = client.BillName;
                    }
                    else
                    {
                        cmd.Parameters[4].Value = DBNull.Value;
                    }

                    // Status is sent as its integer value.
                    cmd.Parameters[5].Value = (int)client.Status;

                    // Only the first column of the procedure's first result row is read as the
                    // client ID.
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        reader.Read();
                        if (reader.IsDBNull(0))
                        {
                            newClientIDs[i] = Guid.Empty;
                        }
                        else
                        {
                            newClientIDs[i] = reader.GetGuid(0);
                        }
                    }
                }
            }
            return newClientIDs;
        }


        #endregion
    }
}
