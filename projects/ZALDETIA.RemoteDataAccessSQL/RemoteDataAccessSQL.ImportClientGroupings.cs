/*
 * Imports client groupings in three passes over one SQL connection and returns, for each input
 * record, the grouping ID that the ImportClientGrouping procedure reported, or Guid.Empty. The
 * first pass runs the procedure for every record and builds a change log from the previous values
 * it returns. The second pass handles only records selected for export: it compares their store
 * and child lists with the stored links, then rewrites those links and flattens the grouping. The
 * third pass saves the logs that recorded a change, either for the grouping itself or against its
 * parent groupings. The passes must run in this order, because rebuilding child links relies on
 * IDs that the first pass collects for the whole batch.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows.Forms;


using System.Data;
using System.Data.SqlClient;
using System.Data.Sql;

using System.Security.Principal;
using System.Transactions;
using System.Security.Cryptography;
using System.Runtime.Caching;

using TormeVex;
using ZALDETIA.IDataAccess;
using ZALDETIA.StockUnitDataAccess;


using System.Data.OleDb;

using ZALDETIA.ApplicationConfiguration;

using ZALDETIA.UpdatePKBusinessLogic;
using Newtonsoft.Json;
using System.Net.Http;
using System.Web;
using System.Net.Http.Headers;


namespace ZALDETIA.RemoteDataAccessSQL
{
    public partial class RemoteDataAccessSQL : ARemoteDataAccessSQL
    {
        /// <summary>
        /// The returned array runs parallel to recordsToImport, so retIds[i] belongs to
        /// recordsToImport[i]. GroupBackendName and GroupType are truncated on the caller's own
        /// records. A distributorID above zero is passed to the procedure; zero or below is passed
        /// as NULL. A negative distributorID saves each log for the grouping itself, while zero and
        /// above save it against the grouping's parents. When updateTimestamps is true, each
        /// exported grouping is touched before and after its links are rewritten. The same user
        /// details object is attached to every log.
        /// </summary>
        public override System.Guid[] ImportClientGroupings(ClientGroupingForAdminList recordsToImport, int distributorID, bool updateTimestamps, ClientGroupingChangeUserDetails oClientGroupingChangeUserDetails)
        {
            // Holds one log per record for which the procedure returned an ID. The second pass
            // finds these logs by GroupID and extends them, and the third pass saves them.
            List<ClientGroupingChangeLog> clientGroupingChangeLogs = new List<ClientGroupingChangeLog>();
            // Collects the parent groupings that one log is saved against, keyed by ID. It is
            // cleared and refilled for each log in the third pass.
            Dictionary<Guid, String> unsignedClientGroupings = new Dictionary<Guid, string>();

            // Slot i stays Guid.Empty when the procedure returns NULL for record i, and the second
            // pass skips such slots.
            Guid[] retIds = new Guid[recordsToImport.Count];
            // Maps each record's incoming ClientGroupingID to the ID the procedure returned, so
            // that child references within the batch can be translated to stored IDs when links
            // are rebuilt. Records with an empty incoming ID all share the Guid.Empty key, so the
            // last of them wins.
            Dictionary<Guid, Guid> newGroupings = new Dictionary<Guid, Guid>(recordsToImport.Count);

            // Every command in this method shares this one connection, as do the helpers that
            // receive conn. Each reader is disposed before the next command runs on it, which a
            // connection without multiple active result sets requires.
            using (SqlConnection conn = GetSqlConnection())
            {
                using (SqlCommand cmd = new SqlCommand("ImportClientGrouping", conn))
                {
                    cmd.CommandType = CommandType.StoredProcedure;

                    // Values are assigned by position later, so this order fixes indexes 0 to 11.
                    // Inserting or reordering a parameter here shifts every cmd.Parameters[n]
                    // below.
                    cmd.Parameters.Add("@SuggestedGroupingID", SqlDbType.UniqueIdentifier);
                    cmd.Parameters.Add("@IntegrationID", SqlDbType.NVarChar);
                    cmd.Parameters.Add("@IntegrationID2", SqlDbType.NVarChar);
                    cmd.Parameters.Add("@GroupBackendName", SqlDbType.NVarChar);
                    cmd.Parameters.Add("@GroupType", SqlDbType.NVarChar);
                    cmd.Parameters.Add("@Deleted", SqlDbType.Bit);
                    cmd.Parameters.Add("@HierarchyID", SqlDbType.Int);
                    cmd.Parameters.Add("@HierarchyLevel", SqlDbType.TinyInt);
                    cmd.Parameters.Add("@ExcludeFromVendorExport", SqlDbType.Bit);
                    cmd.Parameters.Add("@DistributorID", SqlDbType.Int);
                    cmd.Parameters.Add("@SearchOnly", SqlDbType.Bit);
                    cmd.Parameters.Add("@GroupHierarchyID", SqlDbType.Int);

                    // Index 9 is set once for the whole batch, and it is the only parameter the
                    // loop never assigns.
                    if (distributorID > 0)
                        cmd.Parameters["@DistributorID"].Value = distributorID;
                    else
                        cmd.Parameters["@DistributorID"].Value = System.DBNull.Value;

                    for (int i = 0; i < recordsToImport.Count; i++)
                    {
                        ClientGroupingForAdmin rec = recordsToImport[i];
                        if (rec.GroupBackendName != null)
                        {
                            // Names are cut to 100 characters and types to 50 on the record
                            // itself. The caller's objects, the log text and the comparisons with
                            // previous values all see the shortened text.
                            if (rec.GroupBackendName.Length > 100)
                                rec.GroupBackendName = rec.GroupBackendName.Substring(0, 100);
                        }
                        if (rec.GroupType != null)
                        {
                            if (rec.GroupType.Length > 50)
                                rec.GroupType = rec.GroupType.Substring(0, 50);
                        }

                        // An empty ID is sent as NULL. The rest of the method uses the ID the
                        // procedure returns, not this one, as the grouping's identity.
                        if (rec.ClientGroupingID != System.Guid.Empty)
                            cmd.Parameters[0].Value = rec.ClientGroupingID;
                        else
                            cmd.Parameters[0].Value = System.DBNull.Value;

                        // An empty string and null are treated alike and both are sent as NULL,
                        // here and for the other string parameters.
                        if (!String.IsNullOrEmpty(rec.IntegrationID))
                            cmd.Parameters[1].Value = rec.IntegrationID;
                        else
                            cmd.Parameters[1].Value = System.DBNull.Value;

                        if (!String.IsNullOrEmpty(rec.IntegrationID2))
                            cmd.Parameters[2].Value = rec.IntegrationID2;
                        else
                            cmd.Parameters[2].Value = System.DBNull.Value;

                        if (!String.IsNullOrEmpty(rec.GroupBackendName))
                            cmd.Parameters[3].Value = rec.GroupBackendName;
                        else
                            cmd.Parameters[3].Value = System.DBNull.Value;

                        if (!String.IsNullOrEmpty(rec.GroupType))
                            cmd.Parameters[4].Value = rec.GroupType;
                        else
                            cmd.Parameters[4].Value = System.DBNull.Value;

                        // A false Deleted flag is sent as NULL rather than 0, which matches
                        // reading a NULL previous value as false further down.
                        if (rec.Deleted == true)
                            cmd.Parameters[5].Value = rec.Deleted;
                        else
                            cmd.Parameters[5].Value = System.DBNull.Value;

                        if (rec.HierarchyID != 0)
                            cmd.Parameters[6].Value = rec.HierarchyID;
                        else
                            cmd.Parameters[6].Value = System.DBNull.Value;

                        // HierarchyLevel is sent only when HierarchyID is non-zero. With
                        // HierarchyID 0, both go as NULL whatever the level holds.
                        if (rec.HierarchyID != 0)
                            cmd.Parameters[7].Value = rec.HierarchyLevel;
                        else
                            cmd.Parameters[7].Value = System.DBNull.Value;

                        // Like Deleted, a false exclude flag goes as NULL, so only a true value is
                        // ever written through this parameter.
                        if (rec.ExcludeFromVendorExport)
                            cmd.Parameters[8].Value = rec.ExcludeFromVendorExport;
                        else
                            cmd.Parameters[8].Value = System.DBNull.Value;

                        // @SearchOnly is the inverse of SelectedForExport and is always sent as a
                        // bit, never NULL. The same flag later decides whether this record's links
                        // are rewritten.
                        cmd.Parameters[10].Value = !rec.SelectedForExport;

                        // A GroupHierarchyID of 0 is sent as NULL, so 0 cannot be stored as a real
                        // value through this import.
                        if (rec.GroupHierarchyID != 0)
                            cmd.Parameters[11].Value = rec.GroupHierarchyID;
                        else
                            cmd.Parameters[11].Value = System.DBNull.Value;

                        // Only the first row is used. Column 0 holds the resulting ID, and columns
                        // 2 to 5 hold the grouping's previous name, type, exclude flag and deleted
                        // flag, which are compared with the record below; column 1 is not read.
                        using (SqlDataReader reader = cmd.ExecuteReader())
                        {
                            reader.Read();
                            if (reader.IsDBNull(0))
                            {
                                // No log is created for this record, and the second pass skips its
                                // slot.
                                retIds[i] = System.Guid.Empty;

                            }
                            else
                            {
                                retIds[i] = reader.GetGuid(0);
                                // The key is the incoming ID exactly as the record had it, even
                                // when that ID is Guid.Empty.
                                newGroupings[rec.ClientGroupingID] = retIds[i];

                                // Add Log Entry for each inserted Record 
                                ClientGroupingChangeLog clientGroupingChangeLog = new ClientGroupingChangeLog();
                                clientGroupingChangeLog.GroupID = retIds[i];
                                clientGroupingChangeLog.GroupName = rec.GroupBackendName;
                                // The type starts as the import marker. Every change below follows
                                // the same rule: while the type still holds all of the marker's
                                // bits, the change replaces it; once it has been replaced, later
                                // changes are ORed in. For example, a new name gives
                                // GroupNameUpdated, and a new type on top of that gives
                                // GroupNameUpdated | GroupTypeUpdated. A log still equal to the
                                // marker at the end recorded no change and is not saved.
                                clientGroupingChangeLog.ClientGroupChangeActionType = ClientGroupingChangeActionType.ClientGroupImportLog;
                                clientGroupingChangeLog.User = oClientGroupingChangeUserDetails;
                                // An empty previous name is not treated as a change, so no rename
                                // entry is made. The comparison is ordinal, so a difference in
                                // letter case alone counts as a rename.
                                if (string.IsNullOrEmpty(reader[2].ToString()) == false && reader[2].ToString().Equals(rec.GroupBackendName) == false)    // checking old group name is equal to the updated group name
                                {
                                    // Builds two lines of text, for example "New Group Name: B", a
                                    // newline, then "Old Group Name: A", while GroupName keeps the
                                    // new name.
                                    clientGroupingChangeLog.PreviousGroupName = string.Format("New Group Name: {0}{1}Old Group Name: {2}"
                                                                                            , clientGroupingChangeLog.GroupName, Environment.NewLine, reader[2].ToString());
                                    if ((clientGroupingChangeLog.ClientGroupChangeActionType & ClientGroupingChangeActionType.ClientGroupImportLog) != ClientGroupingChangeActionType.ClientGroupImportLog)
                                        clientGroupingChangeLog.ClientGroupChangeActionType |= ClientGroupingChangeActionType.GroupNameUpdated;
                                    else
                                        clientGroupingChangeLog.ClientGroupChangeActionType = ClientGroupingChangeActionType.GroupNameUpdated;
                                }
                                // As with the name, an empty previous type counts as no change,
                                // and the ordinal comparison treats a change in letter case alone
                                // as a type change.
                                if (string.IsNullOrEmpty(reader[3].ToString()) == false && reader[3].ToString().Equals(rec.GroupType) == false)    // checking old group type is equal to the updated group type
                                {
                                    clientGroupingChangeLog.NewType = rec.GroupType;
                                    clientGroupingChangeLog.OldType = reader[3].ToString();
                                    if ((clientGroupingChangeLog.ClientGroupChangeActionType & ClientGroupingChangeActionType.ClientGroupImportLog) != ClientGroupingChangeActionType.ClientGroupImportLog)
                                        clientGroupingChangeLog.ClientGroupChangeActionType |= ClientGroupingChangeActionType.GroupTypeUpdated;
                                    else
                                        clientGroupingChangeLog.ClientGroupChangeActionType = ClientGroupingChangeActionType.GroupTypeUpdated;
                                }
                                // If the previous value is neither NULL nor text that
                                // Boolean.TryParse accepts, the else branch records NoChange and
                                // no action bit is added.
                                bool bOldExcludeFromVendorExport = false;
                                // A NULL previous flag is read as false, because false is stored
                                // as NULL. A flag that did not change leaves the type untouched.
                                if (reader.IsDBNull(4) || Boolean.TryParse(reader[4].ToString(), out bOldExcludeFromVendorExport) == true)
                                {
                                    // Example: a stored NULL with a record value of true takes
                                    // this branch, giving IsFlaggedForExcludeFromVendorExport and
                                    // the ExcludeFromVendorExportChanged bit.
                                    if (rec.ExcludeFromVendorExport == true && bOldExcludeFromVendorExport == false)    // checking old VendorExport value is false and the new value is true 
                                    {
                                        clientGroupingChangeLog.ExcludeFromVendorExportChangedType = ExcludeFromVendorExportChangedType.IsFlaggedForExcludeFromVendorExport;
                                        if ((clientGroupingChangeLog.ClientGroupChangeActionType & ClientGroupingChangeActionType.ClientGroupImportLog) != ClientGroupingChangeActionType.ClientGroupImportLog)
                                            clientGroupingChangeLog.ClientGroupChangeActionType |= ClientGroupingChangeActionType.ExcludeFromVendorExportChanged;
                                        else
                                            clientGroupingChangeLog.ClientGroupChangeActionType = ClientGroupingChangeActionType.ExcludeFromVendorExportChanged;
                                    }
                                    else if (rec.ExcludeFromVendorExport == false && bOldExcludeFromVendorExport == true)  // checking old VendorExport value is true and the new value is false
                                    {
                                        // A stored true with a record value of false is the only
                                        // way to reach IsRemovedFromExcludeFromVendorExport.
                                        clientGroupingChangeLog.ExcludeFromVendorExportChangedType = ExcludeFromVendorExportChangedType.IsRemovedFromExcludeFromVendorExport;
                                        if ((clientGroupingChangeLog.ClientGroupChangeActionType & ClientGroupingChangeActionType.ClientGroupImportLog) != ClientGroupingChangeActionType.ClientGroupImportLog)
                                            clientGroupingChangeLog.ClientGroupChangeActionType |= ClientGroupingChangeActionType.ExcludeFromVendorExportChanged;
                                        else
                                            clientGroupingChangeLog.ClientGroupChangeActionType = ClientGroupingChangeActionType.ExcludeFromVendorExportChanged;
                                    }
                                }
                                else
                                    clientGroupingChangeLog.ExcludeFromVendorExportChangedType = ExcludeFromVendorExportChangedType.NoChange;

                                // If the previous Deleted value cannot be parsed, nothing about
                                // deletion is recorded for this record.
                                bool bOlddeleted = false;
                                // As with the exclude flag, a NULL previous Deleted value is read
                                // as false, because false is stored as NULL.
                                if (reader.IsDBNull(5) || Boolean.TryParse(reader[5].ToString(), out bOlddeleted) == true)            // checking old delete value
                                {
                                    if (bOlddeleted == true && rec.Deleted == false)    // checking old delete value is true and the new value is false
                                    {
                                        if ((clientGroupingChangeLog.ClientGroupChangeActionType & ClientGroupingChangeActionType.ClientGroupImportLog) != ClientGroupingChangeActionType.ClientGroupImportLog)
                                        {
                                            clientGroupingChangeLog.ClientGroupChangeActionType |= ClientGroupingChangeActionType.GroupRestoredForm;
                                            // GroupAddedBack takes the group name after
                                            // truncation, in both branches.
                                            clientGroupingChangeLog.GroupAddedBack = clientGroupingChangeLog.GroupName;
                                        }
                                        else
                                        {
                                            clientGroupingChangeLog.ClientGroupChangeActionType = ClientGroupingChangeActionType.GroupRestoredForm;
                                            clientGroupingChangeLog.GroupAddedBack = clientGroupingChangeLog.GroupName;
                                        }
                                    }
                                    else if (bOlddeleted == false && rec.Deleted == true)      // checking old delete value is false and the new value is true
                                    {
                                        // A stored NULL or false followed by a record marked
                                        // Deleted counts as a deletion.
                                        if ((clientGroupingChangeLog.ClientGroupChangeActionType & ClientGroupingChangeActionType.ClientGroupImportLog) != ClientGroupingChangeActionType.ClientGroupImportLog)
                                            clientGroupingChangeLog.ClientGroupChangeActionType |= ClientGroupingChangeActionType.GroupDeleted;
                                        else
                                            clientGroupingChangeLog.ClientGroupChangeActionType = ClientGroupingChangeActionType.GroupDeleted;
                                    }
                                }
                                // Logs are created only here, so the later lookup by GroupID finds
                                // none for records whose ID came back NULL.
                                clientGroupingChangeLogs.Add(clientGroupingChangeLog);
                            }
                        }

                    }
                }

                // The second pass prepares its commands once and reuses them for every record by
                // resetting parameter values. It starts only after every record has been imported,
                // so newGroupings already holds IDs for children that appear later in the batch.
                using (SqlCommand groupingQuery = new SqlCommand("Select ClientName from Clients where ClientId = @ClientID", conn))
                {
                    using (SqlCommand existingChildGroupings = new SqlCommand("Select CG.ClientGroupingID,CG.GroupBackendName from ClientGroupingsToClientGroupings CGCG "
                            + "Inner Join ClientGroupings CG on CG.ClientGroupingID=CGCG.ChildID where CGCG.ParentID=@ClientGroupingID", conn))
                    {
                        // Rows created by flattening are excluded, so this snapshot of the
                        // previous stores holds only direct memberships, the same kind of row the
                        // inserts below write.
                        using (SqlCommand existingClientGroupings = new SqlCommand("Select CL.ClientID,CL.ClientName from ClientsToClientGroupings CCG "
                            + "Inner Join Clients CL on CL.ClientID=CCG.ClientID where CCG.ClientGroupingID=@ClientGroupingID and CCG.CreatedByFlattening is null", conn))
                        {
                            using (SqlCommand cmdClientsClientGroupDelete = new SqlCommand("delete from ClientsToClientGroupings where ClientGroupingID = @ClientGroupingID ; "
                                + "delete from ClientGroupingsToClientGroupings where ParentID = @ClientGroupingID", conn))
                            {
                                using (SqlCommand cmdClientsClientGroupInsert = new SqlCommand("insert into ClientsToClientGroupings (ClientID, ClientGroupingID) values (@ClientID, @ClientGroupingID)", conn))
                                {
                                    using (SqlCommand cmd2 = new SqlCommand("insert into ClientGroupingsToClientGroupings (ParentID, ChildID) values (@ParentID, @ChildID)", conn))
                                    {
                                        using (SqlCommand cmd3 = new SqlCommand("FlattenClientGrouping", conn))
                                        {
                                            cmdClientsClientGroupDelete.Parameters.Add("@ClientGroupingID", SqlDbType.UniqueIdentifier);
                                            cmdClientsClientGroupInsert.Parameters.Add("@ClientGroupingID", SqlDbType.UniqueIdentifier);
                                            cmdClientsClientGroupInsert.Parameters.Add("@ClientID", SqlDbType.UniqueIdentifier);
                                            cmd2.Parameters.Add("@ParentID", SqlDbType.UniqueIdentifier);
                                            cmd2.Parameters.Add("@ChildID", SqlDbType.UniqueIdentifier);
                                            cmd3.Parameters.Add("@ClientGroupingID", SqlDbType.UniqueIdentifier);
                                            existingChildGroupings.Parameters.Add("@ClientGroupingID", SqlDbType.UniqueIdentifier);
                                            existingClientGroupings.Parameters.Add("@ClientGroupingID", SqlDbType.UniqueIdentifier);
                                            // groupingQuery runs once for each added or removed
                                            // store, to fetch that store's ClientName for the log.
                                            groupingQuery.Parameters.Add("ClientID", SqlDbType.UniqueIdentifier);

                                            existingChildGroupings.CommandType = CommandType.Text;
                                            existingClientGroupings.CommandType = CommandType.Text;
                                            groupingQuery.CommandType = CommandType.Text;
                                            cmd3.CommandType = CommandType.StoredProcedure;

                                            for (int i = 0; i < recordsToImport.Count; i++)
                                            {
                                                ClientGroupingForAdmin oRecord = recordsToImport[i];
                                                // Records with SelectedForExport false went through
                                                // the procedure in search-only mode, and their
                                                // stored links are left as they were.
                                                if (oRecord.SelectedForExport)
                                                {
                                                    Guid clientGroupingID = retIds[i];
                                                    if (clientGroupingID != System.Guid.Empty)
                                                    {
                                                        cmdClientsClientGroupDelete.Parameters[0].Value = clientGroupingID;
                                                        cmdClientsClientGroupInsert.Parameters[0].Value = clientGroupingID;
                                                        cmd2.Parameters[0].Value = clientGroupingID;
                                                        cmd3.Parameters[0].Value = clientGroupingID;
                                                        existingClientGroupings.Parameters[0].Value = clientGroupingID;
                                                        existingChildGroupings.Parameters[0].Value = clientGroupingID;
                                                        // This is called here, before the links change, and
                                                        // again after the rewrite at the end of this block.
                                                        if (updateTimestamps)
                                                            UpdateUserLastUpdatedForClientGrouping(clientGroupingID, conn);

                                                        // Takes a snapshot of the current child groupings,
                                                        // keyed by ID; if a child appears in two rows, the
                                                        // first name is kept.
                                                        Dictionary<Guid, String> oldChildGroupings = new Dictionary<Guid, string>();
                                                        using (SqlDataReader rdrChildGroupings = existingChildGroupings.ExecuteReader())
                                                        {
                                                            while (rdrChildGroupings.Read())
                                                            {
                                                                // GetGuid and GetString expect non-NULL values in
                                                                // both columns.
                                                                Guid childGroupingID = rdrChildGroupings.GetGuid(0);
                                                                if (!oldChildGroupings.ContainsKey(childGroupingID))
                                                                    oldChildGroupings.Add(childGroupingID, rdrChildGroupings.GetString(1));
                                                            }
                                                        }
                                                        Dictionary<Guid, String> oldClients = new Dictionary<Guid, string>();
                                                        using (SqlDataReader rdrClients = existingClientGroupings.ExecuteReader())
                                                        {
                                                            while (rdrClients.Read())
                                                            {
                                                                // The client snapshot uses the same first-row-wins
                                                                // rule for duplicate client IDs.
                                                                Guid clientId = rdrClients.GetGuid(0);
                                                                if (!oldClients.ContainsKey(clientId))
                                                                    oldClients.Add(clientId, rdrClients.GetString(1));
                                                            }
                                                        }

                                                        // The log is looked up by the ID returned by the
                                                        // procedure, which is what GroupID holds.
                                                        ClientGroupingChangeLog clientGroupingChangeLog = clientGroupingChangeLogs.Where(obj => obj.GroupID.Equals(clientGroupingID)).FirstOrDefault();
                                                        // When no log exists for this ID, the comparisons
                                                        // are skipped, but the links are still rewritten
                                                        // below.
                                                        if (clientGroupingChangeLog != null)
                                                        {
                                                            #region For Child Group
                                                            // The record's ChildGroupingIDs are compared, as
                                                            // given, with the stored child IDs, without
                                                            // translation through newGroupings. Except also
                                                            // removes duplicates, so a child listed twice counts
                                                            // once.
                                                            var gAddedChildGroupIDs = oRecord.ChildGroupingIDs.Except(oldChildGroupings.Select(obj => obj.Key));
                                                            // Except is evaluated lazily, so Count() here and
                                                            // the foreach below each recompute the set
                                                            // difference from the unchanged snapshot.
                                                            if (gAddedChildGroupIDs.Count() > 0)
                                                            {
                                                                if ((clientGroupingChangeLog.ClientGroupChangeActionType & ClientGroupingChangeActionType.ClientGroupImportLog) != ClientGroupingChangeActionType.ClientGroupImportLog)
                                                                    clientGroupingChangeLog.ClientGroupChangeActionType |= ClientGroupingChangeActionType.ChildGroupCreated;
                                                                else
                                                                    clientGroupingChangeLog.ClientGroupChangeActionType = ClientGroupingChangeActionType.ChildGroupCreated;
                                                            }

                                                            ClientGroupingVersionList clientGroupingVersionList;

                                                            foreach (Guid gAddedGroupID in gAddedChildGroupIDs)
                                                            {
                                                                // The child's name comes from the batch record whose
                                                                // incoming ID matches. A child that is not in this
                                                                // batch, or has no name, still sets the action bit
                                                                // but is left out of AddedHierarchyDetails.
                                                                string groupName = recordsToImport.Where(rec => rec.ClientGroupingID.Equals(gAddedGroupID)).Select(obj => obj.GroupBackendName).FirstOrDefault();
                                                                if (!string.IsNullOrEmpty(groupName))
                                                                {
                                                                    if (clientGroupingChangeLog.AddedHierarchyDetails == null)
                                                                        clientGroupingChangeLog.AddedHierarchyDetails = new ClientGroupingChangeHierarchyDetailsList();
                                                                    clientGroupingChangeLog.AddedHierarchyDetails.Add(new ClientGroupingChangeHierarchyDetails()
                                                                    {
                                                                        HierarchyID = gAddedGroupID,
                                                                        HierarchyName = groupName
                                                                    });
                                                                }
                                                            }

                                                            // These are child links stored now that the record
                                                            // no longer lists; the delete below removes them.
                                                            var gDeletedChildGroupIDs = oldChildGroupings.Select(obj => obj.Key).Except(oRecord.ChildGroupingIDs);
                                                            if (gDeletedChildGroupIDs.Count() > 0)
                                                            {
                                                                if ((clientGroupingChangeLog.ClientGroupChangeActionType & ClientGroupingChangeActionType.ClientGroupImportLog) != ClientGroupingChangeActionType.ClientGroupImportLog)
                                                                    clientGroupingChangeLog.ClientGroupChangeActionType |= ClientGroupingChangeActionType.ChildGroupRemoved;
                                                                else
                                                                    clientGroupingChangeLog.ClientGroupChangeActionType = ClientGroupingChangeActionType.ChildGroupRemoved;
                                                            }
                                                            foreach (Guid gDeletedGroupID in gDeletedChildGroupIDs)
                                                            {
                                                                string groupName = string.Empty;
                                                                // These IDs come from oldChildGroupings itself, so
                                                                // the lookup always finds the stored name.
                                                                oldChildGroupings.TryGetValue(gDeletedGroupID, out groupName);
                                                                if (clientGroupingChangeLog.DeletedHierarchyDetails == null)
                                                                    clientGroupingChangeLog.DeletedHierarchyDetails = new ClientGroupingChangeHierarchyDetailsList();
                                                                clientGroupingChangeLog.DeletedHierarchyDetails.Add(new ClientGroupingChangeHierarchyDetails()
                                                                {
                                                                    HierarchyID = gDeletedGroupID,
                                                                    HierarchyName = groupName
                                                                });
                                                            }
                                                            #endregion For Child Group


                                                            #region For Store Log entry
                                                            // Stores follow the same pattern: the record's
                                                            // ClientIDs minus the direct memberships give
                                                            // StoreAdded entries, and the reverse gives
                                                            // StoreRemoved entries.
                                                            var gAddedStoreIDs = oRecord.ClientIDs.Except(oldClients.Select(obj => obj.Key));
                                                            if (gAddedStoreIDs.Count() > 0)
                                                            {
                                                                if ((clientGroupingChangeLog.ClientGroupChangeActionType & ClientGroupingChangeActionType.ClientGroupImportLog) != ClientGroupingChangeActionType.ClientGroupImportLog)
                                                                    clientGroupingChangeLog.ClientGroupChangeActionType |= ClientGroupingChangeActionType.StoreAdded;
                                                                else
                                                                    clientGroupingChangeLog.ClientGroupChangeActionType = ClientGroupingChangeActionType.StoreAdded;
                                                            }

                                                            foreach (Guid gAddedGroupStoreID in gAddedStoreIDs)
                                                            {
                                                                string storeName = string.Empty;

                                                                if (clientGroupingChangeLog.AddedStores == null)
                                                                    clientGroupingChangeLog.AddedStores = new ClientGroupingChangeStoreDetailsList();

                                                                // If several rows come back, the last ClientName
                                                                // wins; if none does, the store is logged with an
                                                                // empty name.
                                                                groupingQuery.Parameters[0].Value = gAddedGroupStoreID;
                                                                using (SqlDataReader rdrClientName = groupingQuery.ExecuteReader())
                                                                {
                                                                    while (rdrClientName.Read())
                                                                    {
                                                                        storeName = rdrClientName.GetString(0);
                                                                    }
                                                                }
                                                                clientGroupingChangeLog.AddedStores.Add(new ClientGroupingChangeStoreDetails()
                                                                                                {
                                                                                                    StoreID = gAddedGroupStoreID,
                                                                                                    StoreName = storeName
                                                                                                });
                                                            }


                                                            // A store that exists only through a flattened row
                                                            // is not in oldClients, so it never appears here as
                                                            // removed.
                                                            var gDeletedStoreIDs = oldClients.Select(obj => obj.Key).Except(oRecord.ClientIDs);
                                                            if (gDeletedStoreIDs.Count() > 0)
                                                            {
                                                                if ((clientGroupingChangeLog.ClientGroupChangeActionType & ClientGroupingChangeActionType.ClientGroupImportLog) != ClientGroupingChangeActionType.ClientGroupImportLog)
                                                                    clientGroupingChangeLog.ClientGroupChangeActionType |= ClientGroupingChangeActionType.StoreRemoved;
                                                                else
                                                                    clientGroupingChangeLog.ClientGroupChangeActionType = ClientGroupingChangeActionType.StoreRemoved;
                                                            }

                                                            foreach (Guid gDeletedGroupStoreID in gDeletedStoreIDs)
                                                            {
                                                                string storeName = string.Empty;

                                                                if (clientGroupingChangeLog.DeletedStores == null)
                                                                    clientGroupingChangeLog.DeletedStores = new ClientGroupingChangeStoreDetailsList();

                                                                // The same name lookup as for added stores, with the
                                                                // same empty-name result when the client row is
                                                                // missing.
                                                                groupingQuery.Parameters[0].Value = gDeletedGroupStoreID;
                                                                using (SqlDataReader rdrClientName = groupingQuery.ExecuteReader())
                                                                {
                                                                    while (rdrClientName.Read())
                                                                    {
                                                                        storeName = rdrClientName.GetString(0);
                                                                    }
                                                                }
                                                                clientGroupingChangeLog.DeletedStores.Add(new ClientGroupingChangeStoreDetails()
                                                                {
                                                                    StoreID = gDeletedGroupStoreID,
                                                                    StoreName = storeName
                                                                });
                                                            }
                                                            #endregion For Store Log entry

                                                            #region For Version Log changed
                                                            // Existing version history flags VersionChanged only
                                                            // when the new version differs from the old one. The
                                                            // first entry in the list is taken as the old
                                                            // version.
                                                            clientGroupingVersionList = GetAllClientVersions(clientGroupingChangeLog.GroupID);
                                                            // With no stored versions, OldVersion and NewVersion
                                                            // are left unchanged and no version change is
                                                            // flagged.
                                                            if (clientGroupingVersionList.Count() > 0)
                                                            {
                                                                clientGroupingChangeLog.OldVersion = clientGroupingVersionList[0].ToString();
                                                                // When the record has no Version, NewVersion is not
                                                                // assigned here, and the comparison uses whatever
                                                                // value it already holds.
                                                                if (oRecord.Version != null)
                                                                    clientGroupingChangeLog.NewVersion = oRecord.Version.ToString();

                                                                // string.Equals is ordinal and handles null, so null
                                                                // equals only null and a version text against null
                                                                // counts as a change.
                                                                if (!string.Equals(clientGroupingChangeLog.OldVersion, clientGroupingChangeLog.NewVersion))
                                                                {
                                                                    if ((clientGroupingChangeLog.ClientGroupChangeActionType & ClientGroupingChangeActionType.ClientGroupImportLog) != ClientGroupingChangeActionType.ClientGroupImportLog)
                                                                        clientGroupingChangeLog.ClientGroupChangeActionType |= ClientGroupingChangeActionType.VersionChanged;
                                                                    else
                                                                        clientGroupingChangeLog.ClientGroupChangeActionType = ClientGroupingChangeActionType.VersionChanged;
                                                                }
                                                            }
                                                            #endregion For Version Log changed
                                                        }

                                                        // This must run after both snapshots are read,
                                                        // because it erases the rows they describe. It
                                                        // removes every store row of the grouping, flattened
                                                        // rows included, and every link to its children;
                                                        // after the inserts, the stored links match the
                                                        // record's lists.
                                                        cmdClientsClientGroupDelete.ExecuteNonQuery();

                                                        // Each child ID is translated through newGroupings.
                                                        // Children not imported in this batch, or whose
                                                        // import returned NULL, have no entry and get no
                                                        // link. For example, with children A and B where
                                                        // only A is in the batch, one link is written, to
                                                        // A's returned ID.
                                                        foreach (Guid childGroupingId in oRecord.ChildGroupingIDs)
                                                        {
                                                            Guid newChildGroupingID;
                                                            if (newGroupings.TryGetValue(childGroupingId, out newChildGroupingID))
                                                            {

                                                                // The parent ID in index 0 was set once above, so
                                                                // only the child changes on each call.
                                                                cmd2.Parameters[1].Value = newChildGroupingID;
                                                                cmd2.ExecuteNonQuery();
                                                            }
                                                        }

                                                        foreach (Guid clientId in oRecord.ClientIDs)
                                                        {
                                                            // Store IDs are inserted as given, with no check
                                                            // against Clients and no removal of duplicates.
                                                            cmdClientsClientGroupInsert.Parameters[1].Value = clientId;
                                                            cmdClientsClientGroupInsert.ExecuteNonQuery();
                                                        }

                                                        // FlattenClientGrouping runs only when the record
                                                        // lists children. A grouping without children keeps
                                                        // only the direct store rows just inserted.
                                                        if (oRecord.ChildGroupingIDs.Count != 0)
                                                            cmd3.ExecuteNonQuery();

                                                        // This second call sees the links as they stand
                                                        // after the rewrite and the flattening.
                                                        if (updateTimestamps)
                                                            UpdateUserLastUpdatedForClientGrouping(clientGroupingID, conn);

                                                    }
                                                }
                                            }
                                        }

                                    }

                                }
                            }
                        }
                    }
                }

                // The third pass skips any log whose type still holds the import marker's bits,
                // because that log recorded no change.
                foreach (ClientGroupingChangeLog clientGroupingChangeLog in clientGroupingChangeLogs)
                {
                    if ((clientGroupingChangeLog.ClientGroupChangeActionType & ClientGroupingChangeActionType.ClientGroupImportLog) != ClientGroupingChangeActionType.ClientGroupImportLog)
                    {
                        // A negative distributor ID saves the log once for the grouping itself.
                        // Zero and positive IDs save it only against parents, so a grouping with
                        // no qualifying parents saves nothing.
                        if (distributorID < 0)
                            SaveClientGroupingChangeLog(clientGroupingChangeLog, ChangeActionBy.Import);
                        else
                        {
                            #region  Populate The New Logs
                            // The dictionary is shared across logs, so it is cleared first;
                            // otherwise the parents of an earlier log would receive this log too.
                            unsignedClientGroupings.Clear();
                            // For store changes, the groupings found by passing this grouping's ID
                            // to the client search are added as well.
                            if ((clientGroupingChangeLog.ClientGroupChangeActionType & ClientGroupingChangeActionType.StoreAdded) == ClientGroupingChangeActionType.StoreAdded)
                            {
                                var parentCustomClientGroupings = FindParentCustomGroups(clientGroupingChangeLog.GroupID, conn, true);
                                foreach (KeyValuePair<Guid, string> parentGroup in parentCustomClientGroupings)
                                {
                                    unsignedClientGroupings[parentGroup.Key] = parentGroup.Value;
                                }

                            }
                            // This is the same search as above. When both StoreAdded and
                            // StoreRemoved are set it runs twice, and assigning through the
                            // indexer keeps one entry per ID.
                            if ((clientGroupingChangeLog.ClientGroupChangeActionType & ClientGroupingChangeActionType.StoreRemoved) == ClientGroupingChangeActionType.StoreRemoved)
                            {
                                var parentCustomGroupSearches = FindParentCustomGroups(clientGroupingChangeLog.GroupID, conn, true);
                                foreach (KeyValuePair<Guid, string> parentGroup in parentCustomGroupSearches)
                                {
                                    unsignedClientGroupings[parentGroup.Key] = parentGroup.Value;
                                }
                            }
                            // Every ancestor reached through grouping-to-grouping links is added,
                            // whatever kind of change was recorded.
                            var parentClientGroupings = FindParentCustomGroups(clientGroupingChangeLog.GroupID, conn, false);
                            foreach (KeyValuePair<Guid, string> parentGroup in parentClientGroupings)
                            {
                                unsignedClientGroupings[parentGroup.Key] = parentGroup.Value;
                            }
                            #endregion

                            #region  For Log the Changes for Top Parents
                            // With no parents collected, nothing is saved for this log when the
                            // distributor ID is zero or above.
                            if (unsignedClientGroupings.Count() > 0)
                            {
                                foreach (KeyValuePair<Guid, string> unsignedParent in unsignedClientGroupings)
                                {
                                    // The same log object is retargeted and saved once per parent.
                                    // After the loop, its GroupID and GroupName describe the last
                                    // parent in dictionary order, not the imported grouping.
                                    clientGroupingChangeLog.GroupID = unsignedParent.Key;
                                    clientGroupingChangeLog.GroupName = unsignedParent.Value;
                                    SaveClientGroupingChangeLog(clientGroupingChangeLog, ChangeActionBy.Import);
                                }
                            }
                            #endregion
                        }
                    }
                }
            }
            // Slots holding Guid.Empty mark records for which the procedure returned no ID.
            return retIds;
        }

        /// <summary>
        /// Returns groupings related to gID whose Deleted value is NULL, keyed by ID with their
        /// GroupBackendName. When bSearchForClients is true, it finds groupings whose client rows,
        /// direct or flattened, list gID as the ClientID. When it is false, it walks up
        /// ClientGroupingsToClientGroupings from gID through every level of parents. It runs on the
        /// caller's open connection.
        /// </summary>
        private Dictionary<Guid, String> FindParentCustomGroups(Guid gID, SqlConnection oConn, Boolean bSearchForClients)
        {
            Dictionary<Guid, String> parentCustomGroups = new Dictionary<Guid, string>();
            string strQuery = string.Empty;

            if (bSearchForClients)
            {
                strQuery = @"Select CG.ClientGroupingID, CG.GroupBackendName from ClientGroupings CG 
                    WHERE ClientGroupingID in  
                    (SELECT ClientGroupingID from ClientsToClientGroupings where ClientID=@ID)
                    /*and HierarchyID is null*/ and Deleted is null";
            }
            else
            {
                // The anchor selects gID's direct parents, and each recursion step adds the
                // parents of the previous level; for C under B under A, the result is B and A. A
                // cycle in the links keeps recursing until SQL Server stops it at its default
                // limit of 100 levels with an error. Deleted groupings are filtered only in the
                // final select, so a deleted grouping in the middle still leads to its own
                // parents.
                strQuery = @";WITH parents (ParentID, ChildID) AS 
                    (
                        SELECT CGCG.parentid, CGCG.ChildID 
                        FROM ClientGroupingsToClientGroupings CGCG 
                        WHERE CGCG.ChildID = @ID
                        
                        UNION ALL
                        
                        SELECT CGCG.parentid, CGCG.[ChildID] 
                        FROM parents p
                        INNER JOIN ClientGroupingsToClientGroupings CGCG  ON CGCG.[ChildID] = p.ParentID
                    )
                    Select CG.ClientGroupingID, CG.GroupBackendName from Parents p inner join ClientGroupings CG 
                    on p.ParentID=CG.ClientGroupingID
                    where /*HierarchyID is null and*/ Deleted is null";
            }
            using (SqlCommand cmdFindParentGroups = new SqlCommand(strQuery, oConn))
            {
                // The same parameter serves both queries, so gID is read as a client ID in the
                // first and as a child grouping ID in the second.
                cmdFindParentGroups.Parameters.AddWithValue("ID", gID);
                using (SqlDataReader rdrParentCustom = cmdFindParentGroups.ExecuteReader())
                {
                    while (rdrParentCustom.Read())
                    {
                        // An ancestor reachable along two paths comes back twice from UNION ALL,
                        // and the ContainsKey check keeps only its first row.
                        if (!parentCustomGroups.ContainsKey(rdrParentCustom.GetGuid(0)))
                            parentCustomGroups.Add(rdrParentCustom.GetGuid(0), rdrParentCustom.GetString(1));
                    }
                }
            }
            return parentCustomGroups;
        }

        /// <summary>
        /// Opens its own connection for the call and hands the work to the private overload.
        /// </summary>
        public override void UpdateUserLastUpdatedForClients(Guid[] clientIDs)
        {
            using (System.Data.SqlClient.SqlConnection conn = GetSqlConnection())
            {
                UpdateUserLastUpdatedForClients(clientIDs, conn);
            }
        }

        /// <summary>
        /// For each client ID, runs two updates in one batch: LastUpdated on every user linked to
        /// the client through UsersToClients, which is read WITH (NOLOCK), and the client's
        /// FENMEROExternalClientSearchUpdate. Both are set to the server's GetDate(). An empty
        /// array runs nothing, and the connection must already be open, as ExecuteNonQuery
        /// requires.
        /// </summary>
        private void UpdateUserLastUpdatedForClients(Guid[] clientIDs, SqlConnection conn)
        {
            using (SqlCommand cmd = new SqlCommand("update Users set LastUpdated = GetDate() where UserID in (select UsersToClients.UserID from UsersToClients WITH (NOLOCK) where UsersToClients.ClientID = @ClientID); update Clients set FENMEROExternalClientSearchUpdate = GetDate() where ClientID = @ClientID", conn))
            {
                cmd.Parameters.Add("@ClientID", System.Data.SqlDbType.UniqueIdentifier);
                // Makes one round trip per ID, reusing the same command and parameter each time.
                foreach (Guid id in clientIDs)
                {
                    cmd.Parameters[0].Value = id;
                    cmd.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Opens a connection for a single grouping and passes it to the overload that takes conn.
        /// The import calls that same overload directly with its own connection.
        /// </summary>
        public override void UpdateUserLastUpdatedForClientGrouping(Guid clientGroupingID)
        {
            using (System.Data.SqlClient.SqlConnection conn = GetSqlConnection())
            {
                UpdateUserLastUpdatedForClientGrouping(clientGroupingID, conn);
            }
        }
    }
}
