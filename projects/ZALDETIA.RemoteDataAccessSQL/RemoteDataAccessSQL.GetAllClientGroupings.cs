using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using TormeVex;
using System.Data;
using System.Data.SqlClient;

namespace ZALDETIA.RemoteDataAccessSQL
{
    public partial class RemoteDataAccessSQL : ZALDETIA.IDataAccess.ARemoteDataAccessSQL
    {
        /// <summary>
        /// Returns every grouping whose Deleted column is NULL or 0, with scalar columns only;
        /// child grouping IDs and client IDs are not loaded here.
        /// </summary>
        public override ClientGroupingForAdminList GetAllClientGroupings()
        {
            ClientGroupingForAdminList output = new ClientGroupingForAdminList();

            using (SqlConnection oConn = GetSqlConnection())
            using (SqlCommand cmd = new SqlCommand("SELECT ClientGroupingID, GroupBackendName, GroupType, IntegrationID, IntegrationID2, Deleted, HierarchyID, HierarchyLevel, ExcludeFromVendorExport, GroupHierarchyID FROM ClientGroupings" + " WHERE (Deleted IS NULL OR Deleted = 0)", oConn))
            using (SqlDataReader oReader = cmd.ExecuteReader())
            {
                // The ordinals passed to the typed getters follow the SELECT column order, so
                // adding or reordering a column in the query means shifting every index below.
                while (oReader.Read())
                {
                    ClientGroupingForAdmin clientGrouping = new ClientGroupingForAdmin();
                    // ClientGroupingID is read without a null check, so the key column is
                    // required; every other column is guarded.
                    clientGrouping.ClientGroupingID = oReader.GetGuid(0);
                    // Typed getters throw on SQL NULL, so each nullable column is checked with
                    // IsDBNull first; skipped fields keep the default values of a new
                    // ClientGroupingForAdmin.
                    if (!oReader.IsDBNull(1))
                        clientGrouping.GroupBackendName = oReader.GetString(1);
                    if (!oReader.IsDBNull(2))
                        clientGrouping.GroupType = oReader.GetString(2);
                    if (!oReader.IsDBNull(3))
                        clientGrouping.IntegrationID = oReader.GetString(3);
                    if (!oReader.IsDBNull(4))
                        clientGrouping.IntegrationID2 = oReader.GetString(4);
                    if (!oReader.IsDBNull(5))
                        clientGrouping.Deleted = oReader.GetBoolean(5);
                    if (!oReader.IsDBNull(6))
                        clientGrouping.HierarchyID = oReader.GetInt32(6);
                    // GetByte only accepts a tinyint column; a wider integer type here would throw
                    // InvalidCastException.
                    if (!oReader.IsDBNull(7))
                        clientGrouping.HierarchyLevel = oReader.GetByte(7);
                    if (!oReader.IsDBNull(8))
                        clientGrouping.ExcludeFromVendorExport = oReader.GetBoolean(8);
                    if (!oReader.IsDBNull(9))
                        clientGrouping.GroupHierarchyID = oReader.GetInt32(9);
                    output.Add(clientGrouping);
                }
            }
            return output;
        }

        /// <summary>
        /// Loads each requested grouping with its child IDs and client IDs and marks it selected.
        /// It then loads each direct child that was not itself requested, without that child's own
        /// children or clients. Only one level of children is added, because children are loaded
        /// with loadChildGroupIDs false. The returned list puts these extra children first,
        /// followed by the requested groupings in input order.
        /// </summary>
        public override ClientGroupingForAdminList GetClientGroupingsForExport(Guid[] groupIDs)
        {
            ClientGroupingForAdminList output = new ClientGroupingForAdminList();
            // Keyed by ClientGroupingID and seeded with every requested grouping, so a child that
            // was also requested, or that is shared by two parents, is fetched and added only
            // once. Example: request P and C where C is a child of P; C is already in the
            // dictionary, so the output is just P and C.
            Dictionary<Guid, ClientGroupingForAdmin> groupings = new Dictionary<Guid, ClientGroupingForAdmin>();
            using (SqlConnection oConn = GetSqlConnection())
            {
                ClientGroupingForAdminList clientGroupings = new ClientGroupingForAdminList();
                // A duplicate ID in groupIDs is loaded and added to clientGroupings twice, while
                // the dictionary keeps only one entry for it.
                foreach (Guid id in groupIDs)
                {
                    ClientGroupingForAdmin clientGrouping = null;
                    // When a current version exists, its VersionID is passed so membership comes
                    // from that snapshot. Otherwise the four-argument overload passes no version,
                    // and the loader looks up the latest version itself, falling back to the live
                    // tables when there is none.
                    var currentVersion = GetCurrentClientVersion(id);
                    if(currentVersion!= null)
                        clientGrouping = GetClientGrouping(id, true, true, oConn, currentVersion.VersionID, false);
                    else
                        clientGrouping = GetClientGrouping(id, true, true, oConn);

                    // IDs with no ClientGroupings row come back as null and are dropped without
                    // error.
                    if (clientGrouping != null)
                    {
                        clientGrouping.SelectedForExport = true;
                        clientGroupings.Add(clientGrouping);
                        groupings[clientGrouping.ClientGroupingID] = clientGrouping;
                    }
                }
                foreach (ClientGroupingForAdmin clientGrouping in clientGroupings)
                {
                    foreach (Guid childID in clientGrouping.ChildGroupingIDs)
                    {
                        if (!groupings.ContainsKey(childID))
                        {
                            // The child is loaded without its children or clients, but it still
                            // goes through the loader's latest-version lookup, so its Version may
                            // be set.
                            ClientGroupingForAdmin childClientGrouping = GetClientGrouping(childID, false, false, oConn);
                            if (childClientGrouping != null)
                            {
                                groupings[childClientGrouping.ClientGroupingID] = childClientGrouping;
                                output.Add(childClientGrouping);
                            }
                        }
                    }
                }
                // Appended after the loop, which places the requested groupings after the extra
                // children.
                output.AddRange(clientGroupings);
            }
            return output;
        }

        /// <summary>
        /// Passes no version and no forcing, so the loader resolves the latest version on its own.
        /// </summary>
        private ClientGroupingForAdmin GetClientGrouping(Guid groupID, bool loadChildGroupIDs, bool loadClientIDs, SqlConnection conn)
        {
            return GetClientGrouping(groupID, loadChildGroupIDs, loadClientIDs, conn, null, false);
        }

        /// <summary>
        /// Runs the base SELECT and then, optionally, the latest-version lookup, the client query
        /// and the child query. One SqlCommand is reused throughout, with its CommandText and
        /// parameters replaced between steps. A versionID value selects the
        /// ClientGroupVersionClients and ClientGroupVersionGroups snapshots; no value selects
        /// ClientsToClientGroupings and ClientGroupingsToClientGroupings. forceLoadUnversionedData
        /// skips the lookup so the live tables are used, and the guard above rejects combining it
        /// with an explicit version.
        /// </summary>
        private ClientGroupingForAdmin GetClientGrouping(Guid groupID, bool loadChildGroupIDs, bool loadClientIDs, SqlConnection conn, int? versionID, bool forceLoadUnversionedData)
        {
            //When loading clientgroup from version and force retrieve the data from main table, raise an InvalidOperationException
            if (forceLoadUnversionedData && versionID.HasValue)
                throw new InvalidOperationException();

            // output stays null when no row matches. The version lookup still runs, but the
            // membership queries and the Version load below are skipped, so the caller receives
            // null.
            ClientGroupingForAdmin output = null;
            using (SqlCommand cmd = new SqlCommand("SELECT ClientGroupingID, GroupBackendName, GroupType, IntegrationID, IntegrationID2, Deleted, HierarchyID, HierarchyLevel, ExcludeFromVendorExport, GroupHierarchyID FROM ClientGroupings WHERE ClientGroupingID = @GroupID", conn))
            {
                // This @GroupID parameter stays on the command and is reused by the version lookup
                // below.
                cmd.Parameters.Add("@GroupID", SqlDbType.UniqueIdentifier).Value = groupID;
                // The reader is disposed before the next query on the same command, because a
                // connection normally allows only one open reader at a time.
                using (SqlDataReader oReader = cmd.ExecuteReader())
                {
                    if (oReader.Read())
                    {
                        output = new ClientGroupingForAdmin();
                        output.ClientGroupingID = oReader.GetGuid(0);
                        if (!oReader.IsDBNull(1)) output.GroupBackendName = oReader.GetString(1);
                        if (!oReader.IsDBNull(2)) output.GroupType = oReader.GetString(2);
                        if (!oReader.IsDBNull(3)) output.IntegrationID = oReader.GetString(3);
                        if (!oReader.IsDBNull(4)) output.IntegrationID2 = oReader.GetString(4);
                        if (!oReader.IsDBNull(5)) output.Deleted = oReader.GetBoolean(5);
                        if (!oReader.IsDBNull(6)) output.HierarchyID = oReader.GetInt32(6);
                        if (!oReader.IsDBNull(7)) output.HierarchyLevel = oReader.GetByte(7);
                        if (!oReader.IsDBNull(8)) output.ExcludeFromVendorExport = oReader.GetBoolean(8);
                        if (!oReader.IsDBNull(9)) output.GroupHierarchyID = oReader.GetInt32(9);
                    }
                }

                // Picks the ClientGroupVersionID whose ClientGroupVersionNumber is the highest for
                // this grouping. Example: versions numbered 1, 2 and 3 give the ID of version 3.
                // With no version rows, ExecuteScalar returns null and the live tables are used.
                if (!versionID.HasValue && !forceLoadUnversionedData)
                {
                    cmd.CommandText = @"Select ClientGroupVersionID From ClientGroupVersions 
                                Where ClientGroupingID = @GroupID 
                                    and ClientGroupVersionNumber = (Select Max(ClientGroupVersionNumber)  
                                                                    From ClientGroupVersions 
                                                                    Where ClientGroupingID = @GroupID)";
                    // The `as` conversion yields null instead of throwing when the scalar is null
                    // or not a boxed int.
                    versionID = cmd.ExecuteScalar() as Nullable<int>;
                    //Clear the parasmeters for GroupID and running the further query
                    cmd.Parameters.Clear();
                }

                // Parameters are cleared because each branch adds only the one parameter its own
                // SQL uses.
                if (output != null && loadClientIDs)
                {
                    cmd.Parameters.Clear();
                    String associatedClientGroupSql;
                    if (versionID.HasValue)
                    {
                        associatedClientGroupSql = @"SELECT DISTINCT ClientID FROM ClientGroupVersionClients WHERE ClientGroupVersionID = @versionID";
                        cmd.Parameters.AddWithValue("@versionID", versionID);
                    }
                    else {
                        associatedClientGroupSql = @"SELECT DISTINCT ClientID FROM ClientsToClientGroupings WHERE ClientGroupingID = @GroupID";
                        cmd.Parameters.AddWithValue("@GroupID", groupID);
                    }
                     // The DISTINCT association query is wrapped in a LEFT JOIN to Clients, so an
                     // associated ID with no Clients row still yields a row, with NULL in columns
                     // 1 to 4. Column 0 is the associated ID; column 1, the Clients key, tells
                     // whether a match was found.
                     cmd.CommandText = "SELECT AssociatedClients.ClientID AssociatedClientID,Clients.ClientID,Clients.ClientName,Clients.IntegrationID,Clients.IntegrationID2 FROM (" + associatedClientGroupSql
                                                 + ") AssociatedClients LEFT JOIN Clients ON AssociatedClients.ClientID = Clients.ClientID";
                    using (SqlDataReader oReader = cmd.ExecuteReader())
                    {
                        Dictionary<Guid, Clients> clientDict = new Dictionary<Guid, Clients>();

                        while (oReader.Read())
                        {
                            // Every row adds its ID to ClientIDs, matched or not, but only matched
                            // rows reach ClientInformations. Example: associated IDs X and Y where
                            // only X exists in Clients gives ClientIDs {X, Y} and
                            // ClientInformations {X}. DISTINCT keeps each ID to one row.
                            Guid cid = (Guid)oReader[0];
                            output.ClientIDs.Add(cid);
                            if (oReader[1] != DBNull.Value)
                            {
                                Clients client = new Clients();
                                client.ClientID = cid;
                                if (oReader[2] != DBNull.Value)
                                    client.ClientName = oReader.GetString(2);
                                if (oReader[3] != DBNull.Value)
                                    client.IntegrationID = oReader.GetString(3);
                                if (oReader[4] != DBNull.Value)
                                    client.IntegrationID2 = oReader.GetString(4);

                                clientDict[cid] = client;
                            }
                        }
                        // Replaces ClientInformations outright rather than merging into it.
                        output.ClientInformations = clientDict;
                    }
                }
                
                // Child IDs are added in the order the query returns them, from the version
                // snapshot when a version is known and from the live parent-child links otherwise.
                if (output != null && loadChildGroupIDs) {
                   if (versionID.HasValue)
                   {
                       cmd.CommandText = "Select ClientGroupingID from ClientGroupVersionGroups where ClientGroupVersionID = @versionID";
                       cmd.Parameters.Clear();
                       cmd.Parameters.AddWithValue("@versionID", versionID);
                       using (SqlDataReader oReader = cmd.ExecuteReader())
                           while (oReader.Read())
                           {
                               output.ChildGroupingIDs.Add(oReader.GetGuid(0));
                           }
                   }
                   else
                   {
                       // The join to ClientGroupings yields rows only while the parent grouping
                       // row exists; NOLOCK reads without waiting on locks held by other sessions.
                       cmd.CommandText = @"select CGTCG.ChildID 
from  ClientGroupingsToClientGroupings CGTCG with (nolock)
join ClientGroupings CG with(nolock)  on CG.ClientGroupingID = CGTCG.parentID 
where CG.ClientGroupingID = @groupID ";
                       cmd.Parameters.Clear();
                       cmd.Parameters.AddWithValue("@GroupID", groupID);
                       using (SqlDataReader oReader = cmd.ExecuteReader())
                           while (oReader.Read())
                           {
                               output.ChildGroupingIDs.Add(oReader.GetGuid(0));
                           }
                   }
                }
 
            }
            // Runs after the command is disposed. Version is set whenever versionID has a value,
            // whether passed in or found by the lookup.
            if (output != null && versionID.HasValue)
                output.Version = GetClientVersion(versionID.Value);
            return output;
        }


        /// <summary>
        /// Opens a dedicated connection, loads the grouping and disposes the connection after the
        /// result is returned.
        /// </summary>
        public override ClientGroupingForAdmin GetClientGrouping(Guid groupID, bool loadChildGroupIDs, bool loadClientIDs)
        {
            using (SqlConnection oConn = GetSqlConnection())
            {
                return GetClientGrouping(groupID, loadChildGroupIDs, loadClientIDs, oConn);
            }
        }

        /// <summary>
        /// Passing a versionID together with forceLoadUnversionedData true makes the loader throw
        /// InvalidOperationException.
        /// </summary>
        public override ClientGroupingForAdmin GetClientGrouping(Guid groupID, bool loadChildGroupIDs, bool loadClientIDs, int? versionID, bool forceLoadUnversionedData )
        {
            using (SqlConnection oConn = GetSqlConnection())
            {
                return GetClientGrouping(groupID, loadChildGroupIDs, loadClientIDs, oConn, versionID, forceLoadUnversionedData);
            }
        }

        /// <summary>
        /// Returns true when the CheckForDuplicateClientGrouping procedure reports a count above
        /// zero. A null or empty name or type returns false without touching the database.
        /// </summary>
        public override bool DoesClientGroupingNameExist(string ClientName, string GroupType, Guid EditedGroupID)
        {
            bool result = false;

            if (!String.IsNullOrEmpty(ClientName) && !String.IsNullOrEmpty(GroupType))
            {
                using (SqlConnection conn = GetSqlConnection())
                {
                    using (SqlCommand cmd = new SqlCommand("CheckForDuplicateClientGrouping", conn))
                    {
                        cmd.CommandType = CommandType.StoredProcedure;

                        cmd.Parameters.AddWithValue("@GroupBackendName", ClientName);
                        cmd.Parameters.AddWithValue("@GroupType", GroupType);
                        // An EditedGroupID equal to Guid.Empty is sent as DBNull; any other value
                        // is sent as given.
                        cmd.Parameters.Add("@EditedGroupID", SqlDbType.UniqueIdentifier).Value = EditedGroupID == Guid.Empty ? (object)DBNull.Value : (object)EditedGroupID;

                        // Convert.ToInt32 turns a null scalar into 0, so a procedure that returns
                        // no row gives false.
                        int retValue = Convert.ToInt32(cmd.ExecuteScalar());

                        if (retValue > 0)
                        {
                            result = true;
                        }
                    }
                }
            }
            return result;
        }
        /// <summary>
        /// Updates the Distributors row for backendName, stamping LastClientImport and, on the FTP
        /// path, Version, and returns its ID through OUTPUT. When no row is updated, it inserts one
        /// and returns the new ID. Example: no row named "X" means the update outputs nothing,
        /// ExecuteScalar returns null, and the insert runs. If several rows share the name,
        /// ExecuteScalar returns the first output ID.
        /// </summary>
        public override int ImportClientDistributor(string backendName, int Version, bool isImportFromFTP)
        {
            using (SqlConnection conn = GetSqlConnection())
            {
                using (SqlCommand cmd = new SqlCommand())
                {
                    string sql = string.Empty;
                    string sql2 = string.Empty;
                    // Version is written only on the FTP path, which is why @Version is added only
                    // in that case, matching the SQL texts.
                    if (isImportFromFTP)
                    {
                        sql = "update Distributors set LastClientImport = GetDate(), Version = @Version output INSERTED.ID where BackendName = @BackendName";
                        sql2 = "insert into Distributors (BackendName, LastClientImport, Version) output INSERTED.ID values (@BackendName, GetDate(), @Version)";
                    }
                    else
                    {
                        sql = "update Distributors set LastClientImport = GetDate() output INSERTED.ID where BackendName = @BackendName";
                        sql2 = "insert into Distributors (BackendName, LastClientImport) output INSERTED.ID values (@BackendName, GetDate())";
                    }

                    cmd.CommandText = sql;
                    cmd.Connection = conn;
                    cmd.Parameters.AddWithValue("@BackendName", backendName);
                    if (isImportFromFTP)
                    {
                        cmd.Parameters.AddWithValue("@Version", Version);
                    }

                    // The insert below reuses the same parameters, so it stores the same
                    // BackendName and, for FTP, the same Version.
                    object id = cmd.ExecuteScalar();
                    if (id == null || id == DBNull.Value)
                    {
                        cmd.CommandText = sql2;
                        id = cmd.ExecuteScalar();
                        cmd.CommandText = sql;
                    }
                    return Convert.ToInt32(id);
                }
            }
        }

        /// <summary>
        /// check version of current client.
        /// </summary>
        /// <param name="backendName">client name</param>
        /// <returns>value version from the database. Return -1, if don't found the version.</returns>
        public override int GetClientDistributorVersion(string backendName)
        {
            using (SqlConnection conn = GetSqlConnection())
            {
                using (SqlCommand cmd = new SqlCommand())
                {
                    int version;
                    string sql = "Select Version from Distributors where BackendName = @BackendName";

                    cmd.CommandText = sql;
                    cmd.Connection = conn;
                    cmd.Parameters.AddWithValue("@BackendName", backendName);

                    object id = cmd.ExecuteScalar();
                    // Null means no row matched; DBNull means a row exists but its Version is
                    // NULL. Both cases give -1.
                    if (id == null || id == DBNull.Value)
                    {
                        version = -1;
                    }
                    else
                    {
                        version = Convert.ToInt32(id);
                    }
                    return version;
                }
            }
        }

        /// <summary>
        /// The HashSet uses the default case-sensitive comparer, so exact duplicates collapse while
        /// values differing only in letter case are both kept. NULL emails are skipped.
        /// </summary>
        public override HashSet<string> GetEmailFromPKVendorTable()
        {
            HashSet<string> output = new HashSet<string>();

            using (SqlConnection oConn = GetSqlConnection())
            using (SqlCommand cmd = new SqlCommand("SELECT Email FROM PKVendors", oConn))
            using (SqlDataReader oReader = cmd.ExecuteReader())
            {
                while (oReader.Read())
                {
                    if (!oReader.IsDBNull(0))
                        output.Add(oReader.GetString(0));
                }
            }
            return output;
        }

        /// <summary>
        /// Get the brand to client mapping to show user the choice of selecting client directly or selecting client groups
        /// </summary>
        /// <param name="brandID">selected brand id</param>
        /// <param name="clients">the clients used for brand filtering</param>
        /// <param name="groupings">the client groupings used for brand filtering</param>
        /// <param name="hierarchyID">the hierarchy id used for client brand filtering</param>
        public override void GetBrandsToClientsAndGroupings(int brandID, ref ClientsList clients, ref ClientGroupingForAdminList groupings, ref int? hierarchyID)
        {
            // Appends to the lists the caller passes in rather than replacing them, so those lists
            // must be non-null. One command runs three queries that all share the @BrandID
            // parameter added below.
            using (SqlConnection oConn = GetSqlConnection())
            using (SqlCommand cmd = CreateCommand(oConn, null, CommandType.Text))
            {
                cmd.Parameters.Add("@BrandID", SqlDbType.Int).Value = brandID;

                // Only ID and the two integration IDs are filled in; the other grouping fields
                // keep their defaults.
                cmd.CommandText = "SELECT CGB.ClientGroupingID, C.IntegrationID, C.IntegrationID2 FROM ClientGroupingsToBrands AS CGB JOIN ClientGroupings AS C ON C.ClientGroupingID = CGB.ClientGroupingID WHERE CGB.BrandID = @BrandID";

                using (var oReader = cmd.ExecuteReader())
                {
                    while (oReader.Read())
                    {
                        ClientGroupingForAdmin cg = new ClientGroupingForAdmin();
                        cg.ClientGroupingID = (Guid)oReader["ClientGroupingID"];
                        if (oReader["IntegrationID"] != DBNull.Value)
                            cg.IntegrationID = oReader["IntegrationID"].ToString();
                        if (oReader["IntegrationID2"] != DBNull.Value)
                            cg.IntegrationID2 = oReader["IntegrationID2"].ToString();
                        groupings.Add(cg);
                    }
                }

                cmd.CommandText = "SELECT CB.ClientID, C.IntegrationID, C.IntegrationID2 FROM ClientsToBrands AS CB JOIN Clients AS C ON C.ClientID = CB.ClientID WHERE CB.BrandID = @BrandID AND (CB.AutoGenerated IS NULL OR CB.AutoGenerated = 0)";

                using (var oReader = cmd.ExecuteReader())
                {
                    while (oReader.Read())
                    {
                        Clients c = new Clients();
                        c.ClientID = (Guid)oReader["ClientID"];
                        if (oReader["IntegrationID"] != DBNull.Value)
                            c.IntegrationID = oReader["IntegrationID"].ToString();
                        if (oReader["IntegrationID2"] != DBNull.Value)
                            c.IntegrationID2 = oReader["IntegrationID2"].ToString();
                        clients.Add(c);
                    }
                }

                cmd.CommandText = "SELECT ClientHierarchyIDForBrandFiltering From Brands WHERE Brands.BrandID = @BrandID";

                var result = cmd.ExecuteScalar();
               
                // hierarchyID is left as the caller passed it when the column is NULL.
                if(result != DBNull.Value)
                    hierarchyID = Convert.ToInt32(result);
             
            }
        }

        /// <summary>
        /// Save the brand to clients and client groupings mapping.
        /// </summary>
        /// <param name="brandID">selected brand id</param>
        /// <param name="hierarchyID">the hierarchy id used for client brand filtering</param>
        /// <param name="ClientIDs">the clients used for brand filtering</param>
        /// <param name="ClientGroupingIDs">the client groupings used for brand filtering</param>
        public override void SaveBrandsToClientsAndClientGroupings(int brandID, int hierarchyID, List<Guid> ClientIDs, List<Guid> ClientGroupingIDs)
        {
            // Replaces the brand's whole mapping: it expands the groupings into clients, deletes
            // the existing rows, stores the hierarchy, and then inserts one row per client and one
            // per grouping. Timestamps are updated both before and after, so clients leaving the
            // brand and clients joining it are both touched.
            using (SqlConnection oConn = GetSqlConnection())
            {
                //this is necessary for client AutoUpdates to work
                UpdateLastUpdateForClientsAndUsers(oConn, brandID);
                using (SqlCommand cmd = CreateCommand(oConn, null, CommandType.Text))
                {
                    // The set merges the direct clients with every grouping's members, so a client
                    // chosen directly and also present in several groupings is inserted once.
                    HashSet<Guid> clientsToSet = new HashSet<Guid>();
                    clientsToSet.UnionWith(ClientIDs);
                    foreach (var cgID in ClientGroupingIDs)
                    {
                        var clientsInCG = GetClientsForClientGrouping(cgID);
                        clientsToSet.UnionWith(clientsInCG);
                    }

                    // All three statements run as one batch under the same two parameters.
                    cmd.CommandText = @"DELETE FROM ClientsToBrands WHERE BrandID = @BrandID DELETE FROM ClientGroupingsToBrands WHERE BrandID = @BrandID ";
                    cmd.CommandText += "UPDATE Brands SET ClientHierarchyIDForBrandFiltering = @HierarchyID WHERE BrandID = @BrandID";

                    cmd.Parameters.Add("@BrandID", SqlDbType.Int).Value = brandID;
                    cmd.Parameters.Add("@HierarchyID", SqlDbType.Int).Value = hierarchyID;
                    cmd.ExecuteNonQuery();

                    cmd.Parameters.Clear();
                    cmd.CommandText = "INSERT INTO ClientsToBrands (ClientID, BrandID, LastUpdate, AutoGenerated) VALUES (@ClientID, @BrandID, GetDate(), @AutoGenerated)";
                    cmd.Parameters.Add("@BrandID", SqlDbType.Int).Value = brandID;
                    cmd.Parameters.Add("@AutoGenerated", SqlDbType.Bit);
                    cmd.Parameters.Add("@ClientID", SqlDbType.UniqueIdentifier);

                    foreach (var clientID in clientsToSet)
                    {
                        cmd.Parameters["@AutoGenerated"].Value = ClientIDs.Contains(clientID) ? 0 : 1;
                        cmd.Parameters["@ClientID"].Value = clientID;
                        cmd.ExecuteNonQuery();
                    }

                    cmd.Parameters.Clear();
                    cmd.CommandText = "INSERT INTO ClientGroupingsToBrands (ClientGroupingID, BrandID) VALUES (@ClientGroupingID, @BrandID)";
                    cmd.Parameters.Add("@BrandID", SqlDbType.Int).Value = brandID;
                    cmd.Parameters.Add("@ClientGroupingID", SqlDbType.UniqueIdentifier);

                    foreach (var id in ClientGroupingIDs)
                    {
                        cmd.Parameters["@ClientGroupingID"].Value = id;
                        cmd.ExecuteNonQuery();
                    }

                    if (AppConfig.SyncBrandFilteringBetweenUserAndClient) 
                    {
                        SyncBrandFilteringToUsers(new List<Guid>(clientsToSet), new List<int>() { brandID }, true, oConn);
                    }
                }
                // This second call sees the new ClientsToBrands rows and stamps the clients and
                // users now mapped to the brand.
                UpdateLastUpdateForClientsAndUsers(oConn, brandID);
            }
        }

        private void UpdateLastUpdateForClientsAndUsers(SqlConnection oConn, int brandID)
        {
            using (SqlCommand cmd = CreateCommand(oConn, null, CommandType.Text))
            {
                cmd.CommandText = "UPDATE Clients SET FENMEROExternalClientSearchUpdate = GetDate() WHERE ClientID IN (SELECT ClientID FROM ClientsToBrands WHERE BrandID = @BrandID)";
                cmd.Parameters.Add("@BrandID", SqlDbType.Int).Value = brandID;
                cmd.ExecuteNonQuery();

                cmd.CommandText = "UPDATE Users SET LastUpdated = GetDate() WHERE UserID IN (SELECT UserID FROM UsersToClients WHERE ClientID IN (SELECT ClientID FROM ClientsToBrands WHERE BrandID = @BrandID))";
                cmd.ExecuteNonQuery();

            }
        }

        /// <summary>
        /// check the client grouping is assigned to brand or not, return false if the cg isn't assigned to brand.
        /// </summary>
        /// <param name="clientGroupingID"></param>
        /// <returns>return false if cg isn't associated to a brand</returns>
        public override Boolean IsClientGroupingUsedForBrandFiltering(Guid clientGroupingID)
        {
            // SELECT TOP 1 1 returns 1 when any row exists and no row otherwise; no row makes
            // ExecuteScalar return null, so the method returns false.
            using (SqlConnection oConn = GetSqlConnection())
            using (SqlCommand cmd = CreateCommand(oConn, "SELECT TOP 1 1 FROM ClientGroupingsToBrands WHERE ClientGroupingID = @GroupID", CommandType.Text))
            {
                cmd.Parameters.Add("@GroupID", SqlDbType.UniqueIdentifier).Value = clientGroupingID;
                var result = cmd.ExecuteScalar();
                return result != null && result != DBNull.Value;
            }
        }

        /// <summary>
        /// Sync users to clients after edit or add brand filtering of clients; 
        /// this will add users to brands that match their clients' brands
        /// </summary>
        /// <param name="clientIDs">the clients that were edited</param>
        /// <param name="brandIDs">the brands assigned to clients</param>
        public override void SyncBrandFilteringToUsers(List<Guid> clientIDs, List<int> brandIDs)
        {
            // Builds one parameter per client and finds the users whose UserName equals a client's
            // IntegrationID. Each such user is then passed to AddUsersToBrands with the full brand
            // list. Example: two clients produce "IN (@ClientID0, @ClientID1)".
            using (SqlConnection conn = GetSqlConnection())
            {
                //add users to brands based on edited clients
                List<string> clientParams = clientIDs.Select((c, index) => "@ClientID" + index).ToList();
                string sql = "SELECT u.UserID FROM Users u JOIN Clients c ON u.UserName = c.IntegrationID WHERE c.ClientID IN (" + string.Join(", ", clientParams) + ")";
                List<Guid> users = new List<Guid>();
                using (SqlCommand cmd = CreateCommand(conn, sql, CommandType.Text))
                {
                    // Parameter names and values are paired by the same index used to build
                    // clientParams.
                    for (int index = 0; index < clientIDs.Count; index++)
                        cmd.Parameters.Add(clientParams[index], SqlDbType.UniqueIdentifier).Value = clientIDs[index];
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            users.Add((Guid)reader["UserID"]);
                        }
                    }
                }
                // The user IDs are gathered first and the reader is closed before any
                // AddUsersToBrands call runs.
                foreach (var user in users)
                {
                    AddUsersToBrands(user, brandIDs);
                }
            }
        }

        /// <summary>
        /// Copies the version rules for a client and returns the result as datatable
        /// </summary>
        /// <param name="clientID"></param>
        /// <param name="destinationClientIDs"></param>
        /// <param name="RuleType"></param>
        /// <param name="includeInactiveRules"></param>
        /// <returns>datatable of copied rules </returns>
        public override DataTable CopyBrandVersionRulesForClient(Guid clientID, List<Guid> destinationClientIDs, VersionType RuleType, bool includeInactiveRules)
        {
            // The stored procedure performs the copy; its result set is loaded into a DataTable,
            // with the rule type sent as its integer value.
            DataTable dtResult = new DataTable();

            using (SqlConnection conn = GetSqlConnection())
            {
                using (SqlCommand cmd = new SqlCommand("CopyBrandVersionFilterRulesForClient", conn))
                {
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.AddWithValue("@ClientID", clientID);
                    cmd.Parameters.AddWithValue("@RuleType", (int)RuleType);
                    cmd.Parameters.AddWithValue("@IncludeInactiveRules", includeInactiveRules);
                    // Destination IDs are joined with commas, so two GUIDs become "g1,g2" and an
                    // empty list becomes an empty string.
                    cmd.Parameters.AddWithValue("@DestinationClientIDs", String.Join(",", destinationClientIDs.Select(c => c.ToString()).ToArray()));

                    using (SqlDataReader dtReader = cmd.ExecuteReader())
                    {
                        dtResult.Load(dtReader);
                    }
                }
            }
            return dtResult;
        }

          /// <summary>
        /// Updates ConditionDescription in BrandVersonFilteringRule if users edits on UI during assign brandversions to clients
        /// </summary>
        /// <param name="ruleDataTable"></param>
        /// <param name="userName"></param>
        public override void UpdateBrandVersionRulesConditionDescription(System.Data.DataTable ruleDataTable, string userName)
        {
            // Returns early on an empty table so no empty IN list is built. Otherwise it loads the
            // listed rules, overwrites their ConditionDescription, writes them back, and then logs
            // a history row for each rule.
            if (ruleDataTable.Rows.Count == 0)
                return;
            StringBuilder sb1 = new StringBuilder();
            sb1.Append("SELECT * FROM BrandVersionFilteringRules WHERE RuleID IN (");

            foreach (DataRow drRule in ruleDataTable.Rows)
            {
                // Only integers pass through Convert.ToInt32 into the SQL text. Example: RuleIDs 5
                // and 9 build "IN (5,9," and the Remove below drops the trailing comma to give "IN
                // (5,9)".
                sb1.Append(Convert.ToInt32(drRule["RuleID"]));
                sb1.Append(",");
            }
            sb1.Remove(sb1.Length - 1, 1);
            sb1.Append(")");

            StringBuilder ruleHistoryCommand = new StringBuilder();
            // The history insert selects from the rule rows after they are updated, so
            // DetailDescription records the new ConditionDescription. Date style 101 formats dates
            // as mm/dd/yyyy.
            ruleHistoryCommand.Append(@"INSERT INTO BrandVersionFilteringRuleHistory(RuleID, BrandID, BrandVersion, [Action], ModifiedDate, UserName,DetailDescription, [RuleType]) 
				 SELECT ruleid,brandid,brandversion,2,getdate(),@UserName, 'Start Date: '+Convert(varchar(10),StartDate,101)+', End Date: '+Convert(varchar(10),EndDate,101)+', Condition: '+ConditionDescription as detaildescription,ruletype
				 FROM BrandVersionFilteringRules WITH (NOLOCK) WHERE RuleID in (");
            foreach (DataRow drRule in ruleDataTable.Rows)
            {
                ruleHistoryCommand.Append(Convert.ToInt32(drRule["RuleID"]));
                ruleHistoryCommand.Append(",");
            }
            ruleHistoryCommand.Remove(ruleHistoryCommand.Length - 1, 1);
            ruleHistoryCommand.Append(")");

            using (SqlConnection conn = GetSqlConnection())
            {
                SqlDataAdapter dataAdapter = new SqlDataAdapter();
                dataAdapter.SelectCommand = new SqlCommand(sb1.ToString(), conn);

                // Creating the builder attaches UPDATE commands derived from the SELECT to the
                // adapter. This requires the selected table to include a primary key or unique
                // column.
                SqlCommandBuilder builder = new SqlCommandBuilder(dataAdapter);
                DataTable dtResult = new DataTable();
                dataAdapter.Fill(dtResult);

                foreach (DataRow drRule in ruleDataTable.Rows)
                {
                    // The (int) cast requires RuleID to be a boxed Int32 in the input table.
                    // Indexing [0] throws IndexOutOfRangeException when a RuleID has no matching
                    // loaded row.
                    dtResult.Select("RuleID=" + ((int)drRule["RuleID"]).ToString())[0]["ConditionDescription"] = drRule["ConditionDescription"];
                }
                // Update sends only the rows whose state changed to Modified.
                dataAdapter.Update(dtResult);

                // Runs after the adapter update on the same connection, so the history reflects
                // the written descriptions.
                using (SqlCommand cmd = new SqlCommand(ruleHistoryCommand.ToString(), conn))
                {
                    cmd.CommandType = CommandType.Text;
                    cmd.Parameters.AddWithValue("@UserName", userName);

                    cmd.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Gets the product filtering rules for a client and copies the same to the selected clients
        /// </summary>
        /// <param name="clientID">The client ID for which to copy the rules from</param>
        /// <param name="destinationClientIDs"> The client IDs for which to create the copies</param>
        /// <returns>The set of copied product filter rules</returns>
        public override DataTable CopyCentralizedProductFilterRulesForClient(Guid clientID, List<Guid> destinationClientIDs)
        {
            // The stored procedure copies the client's product filter rules to the comma-joined
            // destination IDs and returns the copies, which are loaded into the DataTable.
            DataTable dtResult = new DataTable();

            using (SqlConnection conn = GetSqlConnection())
            {
                using (SqlCommand cmd = new SqlCommand("CopyCentralizedFilteringRulesForClient", conn))
                {
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.AddWithValue("@ClientID", clientID);
                    cmd.Parameters.AddWithValue("@DestinationClientIDs", String.Join(",", destinationClientIDs.Select(c => c.ToString()).ToArray()));

                    using (SqlDataReader dtReader = cmd.ExecuteReader())
                    {
                        dtResult.Load(dtReader);
                    }
                }
            }
            return dtResult;
        }

        /// <summary>
        /// Updates ConditionDescription in CentralizedProductFilterRules if users edits on UI during assign product filtering to clients
        /// </summary>
        /// <param name="ruleDataTable"></param>
        public override void UpdateCentralizedProductFilterRulesConditionDescription(System.Data.DataTable ruleDataTable)
        {
            // Follows the same load, edit and write-back steps as the brand version updater,
            // without a history insert.
            if (ruleDataTable.Rows.Count == 0)
                return;
            StringBuilder sb1 = new StringBuilder();
            sb1.Append("SELECT * FROM CentralizedProductFilterRules WHERE RuleID IN (");

            foreach (DataRow drRule in ruleDataTable.Rows)
            {
                sb1.Append(Convert.ToInt32(drRule["RuleID"]));
                sb1.Append(",");
            }
            sb1.Remove(sb1.Length - 1, 1);
            sb1.Append(")");

            using (SqlConnection conn = GetSqlConnection())
            {
                SqlDataAdapter dataAdapter = new SqlDataAdapter();
                dataAdapter.SelectCommand = new SqlCommand(sb1.ToString(), conn);

                SqlCommandBuilder builder = new SqlCommandBuilder(dataAdapter);
                DataTable dtResult = new DataTable();
                dataAdapter.Fill(dtResult);

                foreach (DataRow drRule in ruleDataTable.Rows)
                {
                    // RuleID must be a boxed Int32 for the cast. A RuleID missing from the loaded
                    // rows makes [0] throw IndexOutOfRangeException.
                    dtResult.Select("RuleID=" + ((int)drRule["RuleID"]).ToString())[0]["ConditionDescription"] = drRule["ConditionDescription"];
                }
                dataAdapter.Update(dtResult);
            }
        }
    }
}
