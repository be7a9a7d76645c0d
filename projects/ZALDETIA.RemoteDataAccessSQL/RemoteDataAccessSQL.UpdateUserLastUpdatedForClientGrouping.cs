/*
 * Reads and maintains client groupings in SQL Server, along with several related quote and line
 * item lookups. Groupings are linked to clients through ClientsToClientGroupings and to child
 * groupings through ClientGroupingsToClientGroupings, and each change can be recorded against a
 * version row. AddNewClientGroupVersion creates that row, and the overloads that take a VersionID
 * record the affected ids under it, so callers create the version first and pass its number on.
 * The line item master loaders pick one of two code paths based on the quote's row schema version.
 * Most reads use NOLOCK, so they can see rows that are not yet committed.
 */
using TormeVex.Quotation;
using ZALDETIA.IDataAccess;
using ZALDETIA.UpdatePKBusinessLogic;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;

namespace ZALDETIA.RemoteDataAccessSQL
{
    public partial class RemoteDataAccessSQL : ARemoteDataAccessSQL
    {
        /// <summary>
        /// This will set the time on the user that is tied to the client grouping. This will do a sub-select
        /// to get all the users tied to the client groupings
        /// </summary>
        /// <param name="clientGroupingID">Client Grouping that changed</param>
        /// <param name="conn">Database connection for the transaction</param>
        private void UpdateUserLastUpdatedForClientGrouping(Guid clientGroupingID, SqlConnection conn)
        {
            using SqlCommand cmd2 = new("update Users set LastUpdated = GetDate() where UserID in (select UsersToClients.UserID from UsersToClients WITH (NOLOCK) where UsersToClients.ClientID in (select ctcg.ClientID from ClientsToClientGroupings ctcg with (NOLOCK) where ctcg.ClientGroupingID = @GroupID)); update Clients set FENMEROExternalClientSearchUpdate = GetDate() where ClientID in (select ctcg.ClientID from ClientsToClientGroupings ctcg with (NOLOCK) where ctcg.ClientGroupingID = @GroupID)", conn);
            // Both statements in this batch share @GroupID. The first stamps every user linked to
            // a client in the grouping, and the second stamps the clients themselves. The command
            // runs on the caller's connection and never opens or closes it, so the caller owns its
            // lifetime.
            cmd2.Parameters.Add("@GroupID", SqlDbType.UniqueIdentifier).Value = clientGroupingID;
            cmd2.Parameters[0].Value = clientGroupingID;
            cmd2.ExecuteNonQuery();
        }

        /// <summary>
        /// This will return a dictionary key'd off of GroupID value = GroupName;GroupType
        /// </summary>
        /// <returns>A dictionary of custom groups that exist in the database</returns>
        public override Dictionary<Guid, string> GetCustomClientGroups()
        {
            // Each value is "BackendName:GroupType:flag". The flag is 1 only when
            // ExcludeFromVendorExport is true. For example, a row ("Region", "Custom", true)
            // becomes "Region:Custom:1", and the same row with a null or false exclude column
            // becomes "Region:Custom:0".
            Dictionary<Guid, string> groupIDList = new();
            using (SqlConnection conn = GetSqlConnection())
            {
                // We only want the un-hierarchied items, since the hierarchied
                // ClientGrouping items will always exist, even if the client is not assigned to
                // their parent.
                SqlCommand command = new("SELECT ClientGroupingID, GroupBackendName, GroupType, ExcludeFromVendorExport FROM ClientGroupings WITH (NOLOCK) WHERE HierarchyID IS NULL AND ([Deleted] IS NULL or [Deleted] = 0)", conn);
                // There could be items without group types.  We just want to ignore them.
                using SqlDataReader reader = command.ExecuteReader();
                // Only groupings that are not soft-deleted and have no HierarchyID come back here.
                while (reader.Read())
                {
                    // A row whose GroupType is null is skipped entirely, so its id never appears
                    // as a key.
                    if (reader["GroupType"] is not DBNull)
                    {
                        // Dictionary.Add throws if the same ClientGroupingID is read twice. The
                        // export flag is appended afterwards by looking the entry up again under
                        // the same id.
                        groupIDList.Add(reader.GetGuid(0), (string)reader["GroupBackendName"] + ":" + (string)reader["GroupType"]);
                        // Column 3 is ExcludeFromVendorExport, and a null in it is treated the
                        // same as false.
                        if (reader[3] is DBNull || !((bool)reader[3]))
                            groupIDList[reader.GetGuid(0)] += ":0";
                        else
                            groupIDList[reader.GetGuid(0)] += ":1";
                    }
                }
            }
            // If no rows qualify, the result is an empty dictionary rather than null.
            return groupIDList;
        }

        /// <summary> 
        /// This method will get all client grouping to client groupings for the dictionary built in the clientgroupings.cs model
        /// </summary>
        /// <returns>Dictionary is a GroupID/List of parent ids</returns>
        public override Dictionary<Guid, List<Guid>> GetClientGroupingsToClientGroupings()
        {
            // Despite the summary, the key is ParentID (column 0) and each list holds that
            // parent's child ids.
            Dictionary<Guid, List<Guid>> retVal = new Dictionary<Guid, List<Guid>>();
            Guid key;
            Guid child;
            using (SqlConnection conn = GetSqlConnection())
            {
                using SqlCommand cGroupingsToGroupingsCommand = new SqlCommand("Select ParentID, ChildID From ClientGroupingsToClientGroupings With (NoLock)", conn);
                using SqlDataReader reader = cGroupingsToGroupingsCommand.ExecuteReader();
                while (reader.Read())
                {
                    // Column 0 is ParentID and column 1 is ChildID, matching the order in the
                    // select list.
                    key = reader.GetGuid(0);
                    child = reader.GetGuid(1);
                    // The first row seen for a parent creates its list, and later rows append to
                    // it. Duplicate link rows stay in the list as duplicate entries.
                    if (retVal.ContainsKey(key))
                    {
                        retVal[key].Add(child);
                    }
                    else
                    {
                        retVal.Add(key, new List<Guid> { child });
                    }
                }
            }
            // Parents that have no link rows do not appear, so callers must treat a missing key as
            // "no children".
            return retVal;
        }

        /// <summary>
        /// Return all client groupings to clients
        /// </summary>
        /// <returns>Retval dictionary is a clientID/List of groupids</returns>
        public override Dictionary<Guid, List<Guid>> GetClientsToClientGroupings()
        {
            // Despite the summary, the result is keyed by ClientGroupingID (column 1), and each
            // list holds the client ids assigned to that grouping.
            Dictionary<Guid, List<Guid>> retVal = new Dictionary<Guid, List<Guid>>();
            Guid key;
            Guid child;
            using (SqlConnection conn = GetSqlConnection())
            {
                using SqlCommand cGroupingsToGroupingsCommand = new SqlCommand("Select ClientID, ClientGroupingID From ClientsToClientGroupings With (NoLock) Where (CreatedByFlattening is Null Or CreatedByFlattening = 0)", conn);
                using SqlDataReader reader = cGroupingsToGroupingsCommand.ExecuteReader();
                while (reader.Read())
                {
                    // Here "key" holds the ClientID and "child" holds the ClientGroupingID, so the
                    // dictionary below is filled the opposite way from what the variable names
                    // suggest.
                    key = reader.GetGuid(0);
                    child = reader.GetGuid(1);
                    // Only direct assignments are gathered, because rows written by flattening are
                    // filtered out in the query.
                    if (retVal.ContainsKey(child))
                    {
                        retVal[child].Add(key);
                    }
                    else
                    {
                        retVal.Add(child, new List<Guid> { key });
                    }
                }
            }
            // Groupings that have no directly assigned clients are absent from the result.
            return retVal;
        }

        /// <summary>
        /// Inserts the next version row for a grouping and returns its identity. The version number
        /// is the grouping's current maximum plus one, or 1 when it has none. For example, existing
        /// numbers 1, 2 and 3 give 4, and no rows gives MAX = NULL, then IsNull 0, then 1. Because
        /// MAX without GROUP BY always yields one row, the insert happens even for a grouping's
        /// first version. INSERT…SELECT maps columns by position, so the alias on the first select
        /// column has no effect.
        /// </summary>
        public override int AddNewClientGroupVersion(Guid GroupID)
        {
            // The value -1 is returned only if the method ends without a parsed identity. A
            // failing query or parse throws instead.
            int versionID = -1;
            using (SqlConnection conn = GetSqlConnection())
            {
                using SqlCommand command = new("Insert Into [ClientGroupVersions] ([ClientGroupVersionNumber],[ClientGroupVersionDate],[ClientGroupVersionInfo],[ClientGroupingID])\r\n                            Select [ClientGroupVersions] = CASE IsNull(Max([ClientGroupVersionNumber]),0) When 0 Then 1 else Max([ClientGroupVersionNumber])+1 END,\r\n                                    [ClientGroupVersionDate] = @ClientGroupVersionDate,\r\n                                    [ClientGroupVersionInfo] = @ClientGroupVersionInfo,\r\n                                    [ClientGroupingID] = @ClientGroupingID\r\n                            From [ClientGroupVersions] Where [ClientGroupingID] = @ClientGroupingID;Select SCOPE_IDENTITY()", conn);
                command.Parameters.AddWithValue("@ClientGroupVersionDate", DateTime.Now.Date);
                command.Parameters.AddWithValue("@ClientGroupVersionInfo", "Version created due to changes made in Braberen client group management.");
                command.Parameters.AddWithValue("@ClientGroupingID", GroupID);
                // SCOPE_IDENTITY() returns the identity of the row just inserted in this batch. It
                // comes back as a decimal, so it is turned into a string and parsed back to int.
                versionID = int.Parse(command.ExecuteScalar().ToString());
            }
            // The returned number is the ClientGroupVersionID that the VersionID overloads expect.
            return versionID;
        }

        /// <summary>
        /// Adds a client grouping object to a parent client grouping
        /// </summary>
        /// <param name="ChildIDs">The list of ids you want to add to the parent client grouping</param>
        /// <param name="ParentID">The parent client grouping</param>
        public override void AddClientGroupingToCustomGroup(List<Guid> ChildIDs, Guid ParentID)
        {
            // Each child is linked and the parent is then re-flattened. No transaction wraps the
            // loop, so a failure partway leaves the earlier children linked and flattened.
            using (SqlConnection conn = GetSqlConnection())
            {
                // An empty ChildIDs list does nothing at all, not even a flatten of the parent.
                foreach (Guid g in ChildIDs)
                {
                    using SqlCommand command = new("If Not Exists (Select 1 From ClientGroupingsToClientGroupings Where ChildID = @ChildID And ParentID = @ParentID) Insert Into ClientGroupingsToClientGroupings(ParentID,ChildID) Values (@ParentID,@ChildID)", conn);
                    using SqlCommand command2 = new("FlattenClientGrouping", conn);
                    //parameters
                    command.Parameters.AddWithValue("@ParentID", ParentID);
                    command.Parameters.AddWithValue("@ChildID", g);
                    command2.Parameters.AddWithValue("@ClientGroupingID", ParentID);
                    command2.CommandType = CommandType.StoredProcedure;

                    // The insert is guarded by IF NOT EXISTS, so adding an existing parent/child
                    // pair a second time is a no-op.
                    command.ExecuteNonQuery();
                    // FlattenClientGrouping runs for the parent once per child, after that child's
                    // link row exists. The procedure sees each new link as soon as it is written.
                    command2.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Adds a client grouping object to a parent client grouping
        /// </summary>
        /// <param name="ChildIDs">The list of ids you want to add to the parent client grouping</param>
        /// <param name="ParentID">The parent client grouping</param>
        public override void AddClientGroupingToCustomGroup(List<Guid> ChildIDs, Guid ParentID, int VersionID)
        {
            // Works like the overload without a version, and also records every child id in
            // ClientGroupVersionGroups under VersionID.
            using (SqlConnection conn = GetSqlConnection())
            {
                // Each child gets its own link insert, flatten call and version row, run in that
                // order.
                foreach (Guid g in ChildIDs)
                {
                    using (SqlCommand command = new("If Not Exists (Select 1 From ClientGroupingsToClientGroupings Where ChildID = @ChildID And ParentID = @ParentID) Insert Into ClientGroupingsToClientGroupings(ParentID,ChildID) Values (@ParentID,@ChildID)", conn))
                    {
                        using SqlCommand command2 = new("FlattenClientGrouping", conn);
                        //parameters
                        command.Parameters.AddWithValue("@ParentID", ParentID);
                        command.Parameters.AddWithValue("@ChildID", g);
                        command2.Parameters.AddWithValue("@ClientGroupingID", ParentID);
                        command2.CommandType = CommandType.StoredProcedure;

                        // The link insert must run before the flatten call, so the procedure can
                        // see the new parent/child row.
                        command.ExecuteNonQuery();
                        command2.ExecuteNonQuery();
                    }

                    // This version insert has no existence check. It runs even when the link
                    // already existed, and repeated ids in ChildIDs produce repeated version rows.
                    using (SqlCommand command = new("Insert Into [ClientGroupVersionGroups](ClientGroupingID, ClientGroupVersionID) Values (@ChildID, @VersionID)", conn))
                    {
                        //parameters
                        command.Parameters.AddWithValue("@VersionID", VersionID);
                        command.Parameters.AddWithValue("@ChildID", g);
                        command.ExecuteNonQuery();
                    }
                }
            }
        }

        /// <summary>
        /// Deletes all client groupings attached to the clientgroup
        /// </summary>
        /// <param name="ParentID">the parentid of the group you want to remove all the groupings from</param>
        public override void DeleteClientGroupingToCustomGroup(Guid ParentID)
        {
            using SqlConnection conn = GetSqlConnection();
            using SqlCommand command = new("Delete From ClientGroupingsToClientGroupings Where ParentID = @ParentID", conn);
            //parameters
            command.Parameters.AddWithValue("@ParentID", ParentID);

            //execute
            command.ExecuteNonQuery();
        }

        /// <summary>
        /// Deleted all clients for the client group
        /// </summary>
        /// <param name="GroupID">the client group you want to remove all the clients from</param>
        public override void DeleteClientToCustomGroup(Guid GroupID)
        {
            using SqlConnection conn = GetSqlConnection();
            using SqlCommand command = new("Delete From ClientsToClientGroupings Where ClientGroupingID = @GroupID", conn);
            //parameters
            command.Parameters.AddWithValue("@GroupID", GroupID);

            //execute
            command.ExecuteNonQuery();
        }

        /// <summary>
        /// Assigns clients to a client group
        /// </summary>
        /// <param name="ClientIDs">list of client ids you want to assign to the client group</param>
        /// <param name="GroupID">the client group you want to assign the clients to</param>
        public override void AddClientToCustomGroup(List<Guid> ClientIDs, Guid GroupID)
        {
            // The two branches differ in effect, not just in speed. More than 50 ids replaces the
            // grouping's whole client list, while 50 or fewer only adds missing links and keeps
            // the existing ones.
            using (SqlConnection conn = GetSqlConnection())
            {
                // For example, 51 ids clear every row for GroupID first, including rows created by
                // flattening, while exactly 50 go through the per-id insert loop below.
                if (ClientIDs.Count > 50)
                {
                    // this may take too long via transaction, so clear the table and do a bulk insert

                    using SqlCommand command2 = new("Delete From ClientsToClientGroupings Where ClientGroupingID = @GroupID", conn);
                    command2.Parameters.AddWithValue("@GroupID", GroupID);
                    // The delete has no CreatedByFlattening filter, so flattened memberships of
                    // this grouping are removed as well.
                    _ = command2.ExecuteNonQuery();

                    // SqlBulkCopy without column mappings maps DataTable columns to the
                    // destination by ordinal, so these three columns must keep the table's
                    // physical column order.
                    DataTable clientGroupsTable = new("ClientsToClientGroupings");
                    clientGroupsTable.Columns.Add("ClientID", typeof(Guid));
                    clientGroupsTable.Columns.Add("ClientGroupingID", typeof(Guid));
                    clientGroupsTable.Columns.Add("CreatedByFlattening", typeof(bool));

                    // The bulk path does no existence check, so a repeated id in ClientIDs is
                    // written twice unless the table rejects it.
                    foreach (Guid g in ClientIDs)
                    {
                        DataRow newRow = clientGroupsTable.NewRow();
                        newRow["ClientID"] = g;
                        newRow["ClientGroupingID"] = GroupID;
                        newRow["CreatedByFlattening"] = DBNull.Value;
                        clientGroupsTable.Rows.Add(newRow);
                    }

                    using SqlBulkCopy bulkCopy = new(conn, SqlBulkCopyOptions.Default, null);
                    // The DataTable's name doubles as the destination table name, so the two must
                    // stay in step.
                    bulkCopy.DestinationTableName = clientGroupsTable.TableName;
                    // All rows go to the server in one bulk operation. The delete above has
                    // already run on its own, so a bulk failure leaves the grouping emptied.
                    bulkCopy.WriteToServer(clientGroupsTable);
                }
                else
                {
                    // Each id gets its own guarded insert. The CreatedByFlattening column is
                    // written as null, which the read in GetClientsToClientGroupings counts as a
                    // direct assignment.
                    foreach (Guid g in ClientIDs)
                    {
                        using SqlCommand command = new("If Not Exists (Select 1 From ClientsToClientGroupings Where ClientID = @ClientID And ClientGroupingID = @GroupID) Insert Into ClientsToClientGroupings(ClientID,ClientGroupingID,CreatedByFlattening) Values (@ClientID,@GroupID,Null)", conn);
                        //parameters
                        command.Parameters.AddWithValue("@GroupID", GroupID);
                        command.Parameters.AddWithValue("@ClientID", g);
                        command.ExecuteNonQuery();
                    }
                }
            }
        }

        /// <summary>
        /// Assigns clients to a client group
        /// </summary>
        /// <param name="ClientIDs">list of client ids you want to assign to the client group</param>
        /// <param name="GroupID">the client group you want to assign the clients to</param>
        public override void AddClientToCustomGroup(List<Guid> ClientIDs, Guid GroupID, int VersionID)
        {
            // Has the same two-branch rule as the overload without a version. It also writes one
            // ClientGroupVersionClients row per client id under VersionID.
            using (SqlConnection conn = GetSqlConnection())
            {
                // The threshold is the same 50 as the other overload. Above it, existing
                // memberships are replaced, and at or below it they are kept.
                if (ClientIDs.Count > 50)
                {
                    // this may take too long via transaction, so clear the table and do a bulk insert

                    using (SqlCommand command = new("Delete From ClientsToClientGroupings Where ClientGroupingID = @GroupID", conn))
                    {
                        command.Parameters.AddWithValue("@GroupID", GroupID);
                        command.ExecuteNonQuery();
                    }

                    // Column order must match ClientsToClientGroupings, because the bulk copy
                    // below maps columns by ordinal.
                    DataTable clientGroupsTable = new("ClientsToClientGroupings");
                    clientGroupsTable.Columns.Add("ClientID", typeof(Guid));
                    clientGroupsTable.Columns.Add("ClientGroupingID", typeof(Guid));
                    clientGroupsTable.Columns.Add("CreatedByFlattening", typeof(bool));

                    // Each id gets a row in this table alongside its membership row, so both bulk
                    // copies carry the same set of clients.
                    DataTable versionTable = new("ClientGroupVersionClients");
                    // This untyped first column is never filled, so it stays null. It keeps
                    // ClientID and ClientGroupVersionID at their ordinal positions. Without
                    // SqlBulkCopyOptions.KeepIdentity, the server ignores source values for an
                    // identity column.
                    versionTable.Columns.Add("ClientGroupVersionClientID");
                    versionTable.Columns.Add("ClientID", typeof(Guid));
                    versionTable.Columns.Add("ClientGroupVersionID", typeof(int));

                    foreach (Guid g in ClientIDs)
                    {
                        DataRow newRow = clientGroupsTable.NewRow();
                        newRow["ClientID"] = g;
                        newRow["ClientGroupingID"] = GroupID;
                        newRow["CreatedByFlattening"] = DBNull.Value;
                        clientGroupsTable.Rows.Add(newRow);

                        newRow = versionTable.NewRow();
                        newRow["ClientID"] = g;
                        newRow["ClientGroupVersionID"] = VersionID;
                        versionTable.Rows.Add(newRow);
                    }

                    // Memberships are copied first and version rows second, each in a separate
                    // bulk operation. A failure in the second leaves the memberships written
                    // without their version rows.
                    using (SqlBulkCopy bulkCopy = new(conn, SqlBulkCopyOptions.Default, null))
                    {
                        bulkCopy.DestinationTableName = clientGroupsTable.TableName;
                        bulkCopy.WriteToServer(clientGroupsTable);
                    }

                    // A fresh SqlBulkCopy is used because the destination table differs from the
                    // first copy.
                    using (SqlBulkCopy bulkCopy = new(conn, SqlBulkCopyOptions.Default, null))
                    {
                        bulkCopy.DestinationTableName = versionTable.TableName;
                        bulkCopy.WriteToServer(versionTable);
                    }
                }
                else
                {
                    foreach (Guid g in ClientIDs)
                    {
                        // Existing memberships are kept, and only missing ones are inserted.
                        using (SqlCommand command = new("If Not Exists (Select 1 From ClientsToClientGroupings Where ClientID = @ClientID And ClientGroupingID = @GroupID) Insert Into ClientsToClientGroupings(ClientID,ClientGroupingID,CreatedByFlattening) Values (@ClientID,@GroupID,Null)", conn))
                        {
                            //parameters
                            command.Parameters.AddWithValue("@GroupID", GroupID);
                            command.Parameters.AddWithValue("@ClientID", g);
                            command.ExecuteNonQuery();
                        }

                        using SqlCommand command2 = new("Insert Into [ClientGroupVersionClients](ClientID, ClientGroupVersionID) values (@ClientID, @VersionID)", conn);
                        //parameters
                        command2.Parameters.AddWithValue("@VersionID", VersionID);
                        command2.Parameters.AddWithValue("@ClientID", g);
                        // The version row is written for every id, whether or not the membership
                        // insert above added anything.
                        command2.ExecuteNonQuery();
                    }
                }
            }
        }

        /// <summary>
        /// Inserts a new custom group into ClientGroupings and assigns it a GroupType and ClientGroupingID
        /// </summary>
        public override bool AddCustomGroupToClientGroupings(Guid GroupID, string GroupBackendName, string GroupType, bool ExcludeFromVendorExport, int GroupHierarchyID, string IntegrationID, string IntegrationID2)
        {
            // The result is true only when this call actually inserted the grouping row.
            bool groupCreated = false;
            using (SqlConnection conn = GetSqlConnection())
            {
                using SqlCommand command = new("If Not Exists (Select 1 From ClientGroupings Where ClientGroupingID = @GroupID) Insert Into ClientGroupings (ClientGroupingID,GroupBackendName,GroupType,ExcludeFromVendorExport,GroupHierarchyID,IntegrationID,IntegrationID2) Output inserted.ClientGroupingID Values (@GroupID,@BackendName,@GroupType,@ExcludeFromVendor,@GroupHierarchyID,@IntegrationID,@IntegrationID2)", conn);
                // The bool is sent as 1 or 0.
                int exclude = ExcludeFromVendorExport ? 1 : 0;
                //parameters
                command.Parameters.AddWithValue("@GroupID", GroupID);
                command.Parameters.AddWithValue("@BackendName", GroupBackendName);
                command.Parameters.AddWithValue("@GroupType", GroupType);
                command.Parameters.AddWithValue("@ExcludeFromVendor", exclude);
                command.Parameters.AddWithValue("@IntegrationID", IntegrationID);
                command.Parameters.AddWithValue("@IntegrationID2", IntegrationID2);
                // Any value of 0 or below is stored as NULL, meaning the grouping has no
                // hierarchy. For example, passing 0 or -1 both clear it.
                if (GroupHierarchyID > 0)
                    command.Parameters.AddWithValue("@GroupHierarchyID", GroupHierarchyID);
                else
                    command.Parameters.AddWithValue("@GroupHierarchyID", DBNull.Value);

                // The OUTPUT clause returns the inserted id only when the insert runs. When the id
                // already exists, the batch returns no rows and ExecuteScalar gives null, so the
                // method returns false and the existing row is left unchanged.
                object result = command.ExecuteScalar();
                // If the result is null, then there was already a group there.
                if (result != null && result != DBNull.Value)
                    groupCreated = true;
            }
            // A false result means another grouping already uses this id. The other values passed
            // in were not applied.
            return groupCreated;
        }

        /// <summary>
        /// Overwrites every editable column of the grouping identified by GroupID. An unknown id
        /// updates zero rows and raises no error. Deleted groupings are not excluded, so their
        /// values change too.
        /// </summary>
        public override void UpdateClientGroupValues(Guid GroupID, string GroupBackendName, string GroupType, bool ExcludeFromVendorExport,
                                                     int GroupHierarchyID, string IntegrationID, string IntegrationID2)
        {
            using SqlConnection conn = GetSqlConnection();
            using SqlCommand command = new("Update ClientGroupings Set GroupBackendName = @BackenName, GroupType = @GroupType, ExcludeFromVendorExport = @ExcludeFromVendor, GroupHierarchyID = @GroupHierarchyID, IntegrationID = @IntegrationID, IntegrationID2 = @IntegrationID2 Where ClientGroupingID = @GroupID", conn);
            // Uses the same bool-to-1/0 conversion as the insert, so both paths store the flag
            // alike.
            int exclude = ExcludeFromVendorExport ? 1 : 0;
            //parameters
            command.Parameters.AddWithValue("@GroupID", GroupID);
            command.Parameters.AddWithValue("@BackenName", GroupBackendName);
            command.Parameters.AddWithValue("@GroupType", GroupType);
            command.Parameters.AddWithValue("@ExcludeFromVendor", exclude);
            command.Parameters.AddWithValue("@IntegrationID", IntegrationID);
            command.Parameters.AddWithValue("@IntegrationID2", IntegrationID2);
            // Uses the same rule as the insert: 0 or below becomes NULL. Calling this with 0
            // therefore clears an existing hierarchy id.
            if (GroupHierarchyID > 0)
                command.Parameters.AddWithValue("@GroupHierarchyID", GroupHierarchyID);
            else
                command.Parameters.AddWithValue("@GroupHierarchyID", DBNull.Value);
            //executes the functionality.
            command.ExecuteNonQuery();
        }

        /// <summary>
        /// Delete a client grouping from the database
        /// </summary>
        /// <param name="GroupID">The groupd id to delete</param>
        public override void DeleteCustomClientGroup(Guid GroupID)
        {
            using SqlConnection conn = GetSqlConnection();
            using SqlCommand command = new("Update ClientGroupings Set Deleted = 1 Where ClientGroupingID = @GroupID", conn);
            //parameters
            command.Parameters.AddWithValue("@GroupID", GroupID);
            //executes the functionality.
            command.ExecuteNonQuery();
        }

        /// <summary>
        /// Check to see if there are any active client groupings in the system.
        /// </summary>
        /// <returns>Was there any client groupings found</returns>
        public override bool HasActiveClientGroupings()
        {
            using SqlConnection conn = GetSqlConnection();
            using SqlCommand command = new("select top 1 1 from ClientGroupings where [Deleted] is null or [Deleted] = 0", conn);

            // The query returns the constant 1 for at least one non-deleted grouping, or no rows
            // at all. An empty result gives null from ExecuteScalar.
            object result = command.ExecuteScalar();
            // The DBNull check covers a null first column. This query only returns a constant, so
            // null is the case that actually occurs.
            return result != null && result != DBNull.Value;
        }

        /// <summary>
        /// Determine the PriceLock duration for a client.
        /// </summary>
        /// <param name="ClientID">The client to be checked</param>
        /// <param name="DefaultValue">Value to return if there was no Price Lock for the client</param>
        /// <returns>Value to be added to the Quote.Creation Date</returns>
        public override int? GetLockPricesForXDaysFromQuoteCreation(Guid ClientID, int? DefaultValue)
        {
            using SqlConnection conn = GetSqlConnection();
            using SqlCommand cmd = new(
              "SELECT MAX(cg.LockPricesForXDaysFromQuoteCreation) " +
              "FROM ClientsToClientGroupings c2cg " +
              "INNER JOIN ClientGroupings cg ON cg.ClientGroupingID = c2cg.ClientGroupingID " +
              "WHERE c2cg.ClientID = @ClientID", conn);
            // Only groupings the client is linked to count. Flattened links are included, because
            // the join does not filter CreatedByFlattening.
            cmd.Parameters.AddWithValue("@ClientID", ClientID);

            var result = cmd.ExecuteScalar(); // Could be null or DBNull
            // MAX without GROUP BY always returns one row, so a client with no groupings, or only
            // null values, yields DBNull and gets DefaultValue. Otherwise the largest day count
            // across the client's groupings wins. For example, groupings with 30 and 45 give 45.
            return (result == DBNull.Value) ? DefaultValue : Convert.ToInt32(result);
        }

        /// <summary>
        /// Determine quote expiration date for a priced-locked client.
        /// </summary>
        /// <param name="ClientID">The client to be checked</param>
        /// <param name="DefaultValue">Value to return if there was no Price Lock for the client</param>
        /// <returns>Value to be used as the Quote's ExpirationDate</returns>
        public override DateTime GetPriceLockClearDate(Guid ClientID, DateTime DefaultValue)
        {
            using SqlConnection conn = GetSqlConnection();
            using SqlCommand cmd = new(
              "SELECT MAX(cg.PriceLockClearDate) " +
              "FROM ClientsToClientGroupings c2cg " +
              "INNER JOIN ClientGroupings cg ON cg.ClientGroupingID = c2cg.ClientGroupingID " +
              "WHERE c2cg.ClientID = @ClientID", conn);
            // Uses the same membership join as the day-count lookup, so both see the same set of
            // groupings.
            cmd.Parameters.AddWithValue("@ClientID", ClientID);

            var result = cmd.ExecuteScalar(); // Could be null or DBNull
            // The latest clear date across the client's groupings is returned. DBNull, meaning no
            // linked groupings or all dates null, falls back to DefaultValue.
            return (result == DBNull.Value) ? DefaultValue : Convert.ToDateTime(result);
        }

        /// <summary>
        /// Returns the stored error text for a quote, or an empty string when the procedure returns
        /// no rows or only nulls.
        /// </summary>
        public override string GetQuoteErrorMessage(Guid QuoteID)
        {
            string errorMessage = "";
            // Builds its own connection from sDataBaseLocation rather than calling
            // GetSqlConnection, and opens it explicitly before use.
            using (SqlConnection conn = new())
            {
                conn.ConnectionString = sDataBaseLocation;
                conn.Open();
                using (SqlCommand cmd = new("dbo.GetQuoteErrorMessage", conn))
                {
                    cmd.CommandType = CommandType.StoredProcedure;
                    _ = cmd.Parameters.AddWithValue("@QuoteID", QuoteID);
                    cmd.CommandTimeout = CommandTimeOut;

                    using SqlDataReader reader = cmd.ExecuteReader();
                    // Every row is read, so if the procedure returns several rows, the last
                    // non-null first column wins.
                    while (reader.Read())
                    {
                        if (reader[0] != DBNull.Value)
                        {
                            // GetString requires the first column to be a string type. Null rows
                            // are skipped by the check above.
                            errorMessage = reader.GetString(0);
                        }
                    }
                    reader.Close();
                    conn.Close();
                }
            }
            return errorMessage;
        }

        /// <summary>
        /// Loads schema version 2 line item masters in two phases. All master rows are read and the
        /// reader is disposed first. Then each master's drawing, functions and line items are
        /// loaded on the same connection. A connection normally allows only one open reader, so the
        /// per-master loads cannot run while the first reader is still open.
        /// </summary>
        private LineItemMasterList GetAllLineItemMastersV2(Guid QuoteID, IDataAccess.LineLoadingOptions loadingOptions)
        {
            LineItemMasterList retVal = new();
            // Each master is paired with the flag FillLineItemMasterObject set for it. The flag is
            // held here until the reader is closed.
            List<Tuple<clsLineItemMaster, bool>> lineItemMasters = [];

            // One connection is shared by the master query and every per-master load below.
            using (var conn = GetSqlConnection())
            {
                // First, get all of the line item masters
                using (SqlCommand command = new("LoadAllLineItemMasterV2", conn))
                {
                    command.CommandType = CommandType.StoredProcedure;
                    command.CommandTimeout = CommandTimeOut;

                    _ = command.Parameters.AddWithValue("@QuoteID", QuoteID);

                    // This reader must be fully consumed and disposed before the loop below issues
                    // more commands on the same connection.
                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            bool shouldLoadAssociatedUnitDrawingObject = false;
                            clsLineItemMaster lineItemMaster = new();
                            lineItemMaster.LineItemMasterID = (Guid)reader["LineItemMasterID"];
                            // FillLineItemMasterObject reports through the ref argument whether
                            // this master's unit drawing should be fetched later.
                            FillLineItemMasterObject(lineItemMaster, reader, ref shouldLoadAssociatedUnitDrawingObject);

                            lineItemMasters.Add(new Tuple<clsLineItemMaster, bool>(lineItemMaster, shouldLoadAssociatedUnitDrawingObject));
                        }
                    }
                }

                // Masters are processed and added in the order the procedure returned them.
                foreach (var tuple in lineItemMasters)
                {
                    var lineItemMaster = tuple.Item1;
                    var shouldLoadAssociatedUnitDrawingObject = tuple.Item2;

                    // A drawing is fetched only when all three conditions hold: the caller has not
                    // asked to skip drawings, the master's flag is set, and a non-empty hash code
                    // exists. Otherwise SerializedDrawingPrimesNative keeps whatever the fill step
                    // left there.
                    if (!loadingOptions.SkipLoadingUnitDrawings && shouldLoadAssociatedUnitDrawingObject &&
                        lineItemMaster.UnitDrawingHashCode != null && lineItemMaster.UnitDrawingHashCode.Length > 0)
                    {
                        lineItemMaster.SerializedDrawingPrimesNative =
                          RemoteDataAccessSQLStatic.LoadUnitDrawingHash(lineItemMaster.UnitDrawingHashCode, lineItemMaster.UnitDrawingHashCheckDigit, conn,
                                                                        CommandTimeOut);
                    }


                    // These loads run in sequence on the shared connection, after the reader is
                    // closed.
                    LoadLineItemMasterSchemaIndependentFunctions(lineItemMaster, conn);

                    LoadAllLineItemsForMaster(
                        lineItemMaster.LineItemMasterID,
                        lineItemMaster,
                        QuoteRowSchemaVersions.Version2,
                        loadingOptions,
                        conn);

                    // The extra-field prices are copied only when the config is present, has this
                    // option enabled, and the master sits on a two-step quote. The copy runs after
                    // the line items are loaded, because it walks them.
                    if (AppConfig is not null && AppConfig.TwoStepStoresCustomerPricingInExtraFields)
                    {
                        if (IsLIMOnATwoStepQuote(lineItemMaster.LineItemMasterID, conn) == true)
                            TwoStepCopyExtraFieldsToCustomerPrices(new TormeVex.Quotation.LineItemMasterList { lineItemMaster });
                    }

                    // The master's stop type is pushed down to its items as the last step, after
                    // all items are present.
                    lineItemMaster.SetStopTypeForAll(lineItemMaster.StopType);
                    retVal.Add(lineItemMaster);
                }
            }

            return retVal;
        }

        /// <summary>
        /// Unit drawings are skipped only when Context is SelectDoc, and every other option keeps
        /// its default.
        /// </summary>
        public override LineItemMasterList GetAllLineItemMasters(Guid QuoteID)
        {
            // Building the options and delegating here keeps one loading path for both overloads.
            return GetAllLineItemMasters(QuoteID, new IDataAccess.LineLoadingOptions
            {
                SkipLoadingUnitDrawings = Context == RemoteDataAccessSQLContext.SelectDoc
            });
        }

        /// <summary>
        /// Dispatches on the quote's row schema version. Version 2 goes to GetAllLineItemMastersV2,
        /// and every other version uses dbo.GetAllLineItemMasters plus LoadLineItemMaster per id.
        /// Unit configurations are then loaded for both paths when requested.
        /// </summary>
        public override LineItemMasterList GetAllLineItemMasters(Guid quoteID, IDataAccess.LineLoadingOptions loadingOptions)
        {
            LineItemMasterList retVal = new();
            // A null argument is replaced by default options, so the checks below never see null.
            loadingOptions ??= new();

            // This lookup runs before any master is read and decides which path loads the masters.
            QuoteRowSchemaVersions quoteVersion = GetQuoteSchemaVersion(quoteID);
            if (quoteVersion == QuoteRowSchemaVersions.Version2)
            {
                retVal = GetAllLineItemMastersV2(quoteID, loadingOptions);
            }
            else
            {
                using SqlConnection conn = new(sDataBaseLocation);
                conn.Open();
                using SqlCommand command = new("dbo.GetAllLineItemMasters", conn);
                command.CommandTimeout = CommandTimeOut;
                command.CommandType = CommandType.StoredProcedure;
                _ = command.Parameters.AddWithValue("@QuoteID", quoteID);
                using SqlDataReader reader = command.ExecuteReader();
                while (reader.Read())
                {
                    // Only the id is filled from the reader. LoadLineItemMaster fills the rest of
                    // the master, by ref, while the reader is still open.
                    clsLineItemMaster lineItemMaster = new(0);
                    lineItemMaster.LineItemMasterID = reader.GetGuid(0);
                    LoadLineItemMaster(ref lineItemMaster, loadingOptions, quoteVersion);

                    retVal.Add(lineItemMaster);
                }
                reader.Close();
            }

            // This step runs for both schema paths, after all masters are loaded.
            if (loadingOptions.LoadUnitConfigurations)
            {
                foreach (clsLineItemMaster master in retVal)
                {
                    // With raiseExceptionOnFailure set, a failure on any master throws and no list
                    // is returned.
                    master.EnsureUnitConfigurationLoaded(raiseExceptionOnFailure: true);
                }
            }

            return retVal;
        }

        /// <summary>
        /// Copies the customer price and mark up stored in the extra fields back to the
        /// proper fields of every line item of the given line item masters.
        /// </summary>
        /// <param name="lineItemMasterList"></param>
        private static void TwoStepCopyExtraFieldsToCustomerPrices(LineItemMasterList lineItemMasterList)
        {
            // Walks each master's line item tree iteratively with a stack, visiting every item at
            // every depth. Each item is handled on its own, so the visit order does not matter.
            foreach (clsLineItemMaster lineItemMaster in lineItemMasterList)
            {
                // A fresh stack per master starts from that master's top-level items.
                Stack<clsLineItem> stack = new Stack<clsLineItem>();
                foreach (clsLineItem lineItem in lineItemMaster.LineItems)
                {
                    stack.Push(lineItem);
                }

                // Popping an item and then pushing its children visits the whole tree without
                // recursion.
                while (stack.Count > 0)
                {
                    clsLineItem currNode = stack.Pop();

                    // Set Customer Price = extrafield[10]
                    if (!string.IsNullOrEmpty((string)currNode.ExtraFields[10]))
                    {
                        currNode.CustomerPrice = Convert.ToDouble(currNode.ExtraFields[10]);
                        currNode.CustomerExtendedPrice = currNode.CustomerPrice * currNode.Quantity;
                    }

                    // Set Mark Up % = Extra Fields[11]
                    if (!string.IsNullOrEmpty((string)currNode.ExtraFields[11]))
                    {
                        // An empty or null extra field leaves the existing markup as it is. The
                        // same rule applies to the customer price above.
                        currNode.MarkupPct = Convert.ToDouble(currNode.ExtraFields[11]);
                    }

                    // Children are pushed after the parent has been updated, so each item is
                    // handled exactly once.
                    foreach (clsLineItem childLineItem in currNode.LineItems)
                    {
                        stack.Push(childLineItem);
                    }
                }
            }
        }

        /// <summary>
        /// Copies the fields from the TwoStep fields to the copy them to to the proper fields.  Also, takes the current fields and backs
        /// them up to the extra fields. 
        /// </summary>
        /// <param name="lineItemMaster"></param>
        /// <remarks>This is the reverse of the TwoStepCopyToExtraFields</remarks>
        private void TwoStepCopyCustomerPricesToExtraFields(clsLineItemMaster lineItemMaster)
        {
            // Does the reverse of TwoStepCopyExtraFieldsToCustomerPrices for one master. For every
            // item at every depth, it saves the current price and markup into extra fields 10 and
            // 11, then loads the two-step values into the customer fields.
            System.Collections.Generic.Stack<clsLineItem> LineItemMasterStack = new System.Collections.Generic.Stack<clsLineItem>();
            // Build out the stack
            foreach (clsLineItem lineItem in lineItemMaster.LineItems)
            {
                LineItemMasterStack.Push(lineItem);
            }

            while (LineItemMasterStack.Count > 0)
            {
                clsLineItem currLI = LineItemMasterStack.Pop();

                // Store the current customer price and mark ups into the extra fields
                currLI.ExtraFields[10] = currLI.CustomerPrice.ToString();
                // The saved strings are written with the current culture, which matches the
                // culture-dependent parse in the copy back. Running this twice overwrites the
                // saved originals with the two-step values.
                currLI.ExtraFields[11] = currLI.MarkupPct.ToString();

                // Move the Two Step Price from the extra fields to the price
                currLI.CustomerPrice = currLI.TwoStepPrice;
                // The extended price is copied directly from the stored two-step value, not
                // recomputed from quantity.
                currLI.CustomerExtendedPrice = currLI.TwoStepExtendedPrice;
                currLI.MarkupPct = Convert.ToDouble(currLI.TwoStepMarkupPct.ToString());

                foreach (clsLineItem childItems in currLI.LineItems)
                {
                    LineItemMasterStack.Push(childItems);
                }
            }
        }

        /// <summary>
        /// Runs on the caller's connection, which it neither opens nor closes.
        /// </summary>
        private bool IsQuoteTwoStep(Guid quoteID, SqlConnection pplusConn)
        {
            bool retVal = false;

            using (SqlCommand cmd = new("SELECT QuoteType FROM Quotes WITH(NOLOCK) WHERE QuoteID=@QuoteID", pplusConn))
            {
                cmd.CommandTimeout = CommandTimeOut;
                cmd.CommandType = System.Data.CommandType.Text;
                cmd.Parameters.AddWithValue("@QuoteID", quoteID);

                System.Object result = cmd.ExecuteScalar();
                // The result is true only when the quote exists and its QuoteType equals
                // QuoteTypes.TwoStep. A missing quote gives null, and a null type gives DBNull,
                // and both return false.
                retVal = (result != null) && (result != DBNull.Value) && (Convert.ToInt32(result) == (int)QuoteTypes.TwoStep);
            }

            return retVal;
        }
    }
}
