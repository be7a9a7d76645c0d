/*
 * Imports a batch of client groupings within one retried connection and transaction, then records
 * change logs for them. ImportClientGroupings first upserts every record through the
 * ImportClientGrouping procedure. It collects the returned ids and builds a log per record by
 * comparing the record with the values the procedure hands back. Then, for each record selected
 * for export, it snapshots the grouping's current child and client links, diffs them into that
 * record's log, replaces the links and reflattens when children exist. Finally it saves the logs,
 * fanning each one out to parent groupings found by FindParentCustomGroups unless the distributor
 * id is negative. UpdateUserLastUpdatedForClients touches user and client timestamps for each
 * client id.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Data;
using System.Text;
using System.Runtime.Caching;

using TormeVex;
using ZALDETIA.IDataAccess;
using FENMERO.ParadigmSqlRetry.SqlServer;
using System.Linq;



namespace ZALDETIA.RemoteDataAccessSQL
{
    public partial class RemoteDataAccessSQL : ARemoteDataAccessSQL
    {
        #region People Importing

        /// <summary>
        /// Returns one id per input record, in input order, with Guid.Empty where the procedure
        /// returned NULL; such records get no links and no log. A distributorID above zero is sent
        /// to the procedure and anything else sends NULL. A negative value also makes logs save
        /// under their own group, while zero or more expands them to parent groupings.
        /// updateTimestamps controls the per-grouping timestamp updates around link replacement.
        /// </summary>
        public override Guid[] ImportClientGroupings(ClientGroupingForAdminList recordsToImport, int distributorID, bool updateTimestamps, ClientGroupingChangeUserDetails oClientGroupingChangeUserDetails)
        {
            // All work runs through the retry wrapper on a shared connection and transaction;
            // because every collection below is created inside the delegate, each invocation of it
            // starts from empty state rather than reusing a previous attempt's results.
            return m_oRetry.ExecuteWithRetry(delegate(SqlConnection conn, SqlTransaction trans)
            {
                // Holds one log per record that received an id, added in record order; the link
                // pass later finds a record's log here by its returned id.
                List<ClientGroupingChangeLog> logCG = new List<ClientGroupingChangeLog>();
                // Shared across logs in the save loop and cleared for each one, so it only ever
                // holds the target groupings of the log being saved.
                Dictionary<Guid, string> dicHierarchyIDs = new Dictionary<Guid, string>();
                // Sized to the batch and filled by index, so the result lines up with
                // recordsToImport even when a slot stays Guid.Empty.
                Guid[] clientGroupingGuids = new Guid[recordsToImport.Count];
                // Maps each record's incoming ClientGroupingID to the id the procedure returned,
                // so child references can be translated before link rows are written; a child not
                // imported in this same batch has no entry here and is not linked.
                Dictionary<Guid, Guid> dicImportIdGuidMapping = new Dictionary<Guid, Guid>(recordsToImport.Count);

                //insert / update the grouping table
                using (SqlCommand groupingCmd = new SqlCommand("ImportClientGrouping", conn, trans))
                {
                    groupingCmd.CommandType = CommandType.StoredProcedure;

                    // Parameters are added once and addressed by position below, so indexes 0 to
                    // 11 follow this Add order: 9 is @DistributorID and 10 is @SearchOnly.
                    // Inserting or reordering an Add shifts every index used in the loop.
                    groupingCmd.Parameters.Add("@SuggestedGroupingID", SqlDbType.UniqueIdentifier);
                    groupingCmd.Parameters.Add("@IntegrationID", SqlDbType.NVarChar);
                    groupingCmd.Parameters.Add("@IntegrationID2", SqlDbType.NVarChar);
                    groupingCmd.Parameters.Add("@GroupBackendName", SqlDbType.NVarChar);
                    groupingCmd.Parameters.Add("@GroupType", SqlDbType.NVarChar);
                    groupingCmd.Parameters.Add("@Deleted", SqlDbType.Bit);
                    groupingCmd.Parameters.Add("@HierarchyID", SqlDbType.Int);
                    groupingCmd.Parameters.Add("@HierarchyLevel", SqlDbType.TinyInt);
                    groupingCmd.Parameters.Add("@ExcludeFromVendorExport", SqlDbType.Bit);
                    groupingCmd.Parameters.Add("@DistributorID", SqlDbType.Int);
                    groupingCmd.Parameters.Add("@SearchOnly", SqlDbType.Bit);
                    groupingCmd.Parameters.Add("@GroupHierarchyID", SqlDbType.Int);
                    // Set once before the loop because @DistributorID is the only parameter the
                    // loop never reassigns; zero and negative values both send NULL.
                    if (distributorID > 0)
                    {
                        groupingCmd.Parameters["@DistributorID"].Value = distributorID;
                    }
                    else
                    {
                        groupingCmd.Parameters["@DistributorID"].Value = DBNull.Value;
                    }

                    // The command and its parameters are reused for every record, so each
                    // per-record parameter is overwritten on each pass to keep a previous record's
                    // value from reaching the next call.
                    for (int i = 0; i < recordsToImport.Count; i++)
                    {
                        // The truncation below changes the caller's record objects themselves, so
                        // the names written into logs and looked up for added children are the
                        // truncated ones; for example a 130-character name keeps only its first
                        // 100 characters.
                        ClientGroupingForAdmin record = recordsToImport[i];

                        // Bug#3107 - The group name wasn't being updated if the name was too long.   This will see if the name is
                        // too long and add the first x (whatever we want it to be) chars and pass in.   This doesn't seem to be impacting
                        // anything else negatively.
                        if (record.GroupBackendName != null && record.GroupBackendName.Length > 100) record.GroupBackendName = record.GroupBackendName.Substring(0, 100);

                        // WTP-2067 Some types were used improperly.  We should just never allow the value to get to SPROCs with this issue.
                        if (record.GroupType != null && record.GroupType.Length > 50) record.GroupType = record.GroupType.Substring(0, 50);
                        
                        //Passing suggested value
                        if (record.ClientGroupingID != Guid.Empty)
                        {
                            // An empty id sends NULL; otherwise the id is passed as a suggestion,
                            // and only the id read back from the procedure is used afterwards.
                            groupingCmd.Parameters[0].Value = record.ClientGroupingID;
                        }
                        else
                        {
                            groupingCmd.Parameters[0].Value = DBNull.Value;
                        }
                        // An empty string is sent as NULL, the same as null, here and for the next
                        // three text parameters.
                        if (!String.IsNullOrEmpty(record.IntegrationID))
                        {
                            groupingCmd.Parameters[1].Value = record.IntegrationID;
                        }
                        else
                        {
                            groupingCmd.Parameters[1].Value = DBNull.Value;
                        }
                        if (!String.IsNullOrEmpty(record.IntegrationID2))
                        {
                            groupingCmd.Parameters[2].Value = record.IntegrationID2;
                        }
                        else
                        {
                            groupingCmd.Parameters[2].Value = DBNull.Value;
                        }
                        if (!String.IsNullOrEmpty(record.GroupBackendName))
                        {
                            groupingCmd.Parameters[3].Value = record.GroupBackendName;
                        }
                        else
                        {
                            groupingCmd.Parameters[3].Value = DBNull.Value;
                        }
                        if (!String.IsNullOrEmpty(record.GroupType))
                        {
                            groupingCmd.Parameters[4].Value = record.GroupType;
                        }
                        else
                        {
                            groupingCmd.Parameters[4].Value = DBNull.Value;
                        }
                        // False is sent as NULL rather than 0, for Deleted here and for
                        // ExcludeFromVendorExport below.
                        if (record.Deleted)
                        {
                            groupingCmd.Parameters[5].Value = record.Deleted;
                        }
                        else
                        {
                            groupingCmd.Parameters[5].Value = DBNull.Value;
                        }
                        if (record.HierarchyID != 0)
                        {
                            groupingCmd.Parameters[6].Value = record.HierarchyID;
                        }
                        else
                        {
                            groupingCmd.Parameters[6].Value = DBNull.Value;
                        }
                        // HierarchyLevel is sent only when HierarchyID is nonzero, so a level
                        // supplied without a hierarchy id reaches the procedure as NULL.
                        if (record.HierarchyID != 0)
                        {
                            groupingCmd.Parameters[7].Value = record.HierarchyLevel;
                        }
                        else
                        {
                            groupingCmd.Parameters[7].Value = DBNull.Value;
                        }
                        if (record.ExcludeFromVendorExport)
                        {
                            groupingCmd.Parameters[8].Value = record.ExcludeFromVendorExport;
                        }
                        else
                        {
                            groupingCmd.Parameters[8].Value = DBNull.Value;
                        }
                        // Index 10 is @SearchOnly, always sent as a bit and true for records not
                        // selected for export; those same records are skipped by the link pass.
                        groupingCmd.Parameters[10].Value = !record.SelectedForExport;
                        if (record.GroupHierarchyID != 0)
                        {
                            groupingCmd.Parameters[11].Value = record.GroupHierarchyID;
                        }
                        else
                        {
                            groupingCmd.Parameters[11].Value = DBNull.Value;
                        }

                        // The procedure is expected to return a row. Column 0 is the resulting
                        // grouping id, and columns 2 to 5 are compared with the record as the
                        // grouping's existing name, type, vendor export flag and deleted flag.
                        using (SqlDataReader reader = groupingCmd.ExecuteReader())
                        {
                            reader.Read();
                            // A NULL id leaves Guid.Empty in the result, adds no mapping and no
                            // log, and makes the link pass skip this record.
                            if (reader.IsDBNull(0))
                            {
                                clientGroupingGuids[i] = Guid.Empty;
                            }
                            else
                            {
                                clientGroupingGuids[i] = reader.GetGuid(0);
                                // Keyed by the incoming id, so records that share an incoming id,
                                // including Guid.Empty, overwrite each other's entry and the last
                                // one wins.
                                dicImportIdGuidMapping[record.ClientGroupingID] = clientGroupingGuids[i];
                                ClientGroupingChangeLog log = new ClientGroupingChangeLog();
                                // code added as per issue WTP-1457 in order to flatten detailed info and not only ids and codes. It will be more helpful to understand  
                                // what exactly changes have happened to any custom group
                                log.GroupID = clientGroupingGuids[i];
                                log.GroupName = record.GroupBackendName;
                                // Every log starts as Insert. The first detected change replaces
                                // Insert with its own flag, and later changes are ORed in, so a
                                // rename plus a type change ends as Renamed | TypeChanged. A log
                                // left at Insert is never saved.
                                log.ClientGroupChangeActionType = ClientGroupingChangeActionType.Insert;
                                log.User = oClientGroupingChangeUserDetails;
                                //all below checks to ensure whether any property value has been changed or not
                                //it compares the existing value with the new parameter value
                                if (!String.IsNullOrEmpty(reader[2].ToString()) && !(reader[2].ToString().Equals(record.GroupBackendName)))
                                {
                                    // PreviousGroupName holds both the new and the old name on two
                                    // lines, not only the old name.
                                    log.PreviousGroupName = String.Format("New Group Name: {0}{1}Old Group Name: {2}", log.GroupName, Environment.NewLine, reader[2].ToString());
                                    if ((log.ClientGroupChangeActionType & ClientGroupingChangeActionType.Insert) != ClientGroupingChangeActionType.Insert)
                                        log.ClientGroupChangeActionType |= ClientGroupingChangeActionType.Renamed;
                                    else
                                        log.ClientGroupChangeActionType = ClientGroupingChangeActionType.Renamed;
                                }
                                // Same rule as the name: a type change needs a nonempty stored
                                // type that differs, compared case-sensitively.
                                if (!String.IsNullOrEmpty(reader[3].ToString()) && !(reader[3].ToString().Equals(record.GroupType)))
                                {
                                    log.NewType = record.GroupType;
                                    log.OldType = reader[3].ToString();
                                    if ((log.ClientGroupChangeActionType & ClientGroupingChangeActionType.Insert) != ClientGroupingChangeActionType.Insert)
                                        log.ClientGroupChangeActionType |= ClientGroupingChangeActionType.TypeChanged;
                                    else
                                        log.ClientGroupChangeActionType = ClientGroupingChangeActionType.TypeChanged;
                                }
                                bool excludeFromVendorExportFromDB = false;
                                // A bit value converts to "True" or "False", which TryParse
                                // accepts; a NULL becomes an empty string, fails the parse and
                                // marks the vendor export change as None. Yes is recorded when the
                                // flag is being turned on and No when it is turned off.
                                if (Boolean.TryParse(reader[4].ToString(), out excludeFromVendorExportFromDB))
                                {
                                    if (record.ExcludeFromVendorExport && !excludeFromVendorExportFromDB)
                                    {
                                        log.ExcludeFromVendorExportChangedType = ExcludeFromVendorExportChangedType.Yes;
                                        if ((log.ClientGroupChangeActionType & ClientGroupingChangeActionType.Insert) != ClientGroupingChangeActionType.Insert)
                                            log.ClientGroupChangeActionType |= ClientGroupingChangeActionType.ExcludeFromVendorExportChanged;
                                        else
                                            log.ClientGroupChangeActionType = ClientGroupingChangeActionType.ExcludeFromVendorExportChanged;

                                    }
                                    else if (!record.ExcludeFromVendorExport && excludeFromVendorExportFromDB)
                                    {
                                        log.ExcludeFromVendorExportChangedType = ExcludeFromVendorExportChangedType.No;
                                        if ((log.ClientGroupChangeActionType & ClientGroupingChangeActionType.Insert) != ClientGroupingChangeActionType.Insert)
                                            log.ClientGroupChangeActionType |= ClientGroupingChangeActionType.ExcludeFromVendorExportChanged;
                                        else
                                            log.ClientGroupChangeActionType = ClientGroupingChangeActionType.ExcludeFromVendorExportChanged;
                                    }
                                }
                                else
                                {
                                    log.ExcludeFromVendorExportChangedType = ExcludeFromVendorExportChangedType.None;
                                }
                                bool wasDeleted = false;
                                // As with the vendor flag, a NULL stored value fails the parse and
                                // nothing is recorded; only a difference between the stored and
                                // incoming Deleted values sets RestoredGroup or Deleted.
                                if (Boolean.TryParse(reader[5].ToString(), out wasDeleted))
                                {

                                    //Ifa previously deleted group is added back
                                    if (wasDeleted && !record.Deleted)
                                    {
                                        if ((log.ClientGroupChangeActionType & ClientGroupingChangeActionType.Insert) != ClientGroupingChangeActionType.Insert)
                                            log.ClientGroupChangeActionType |= ClientGroupingChangeActionType.RestoredGroup;
                                        else
                                            log.ClientGroupChangeActionType = ClientGroupingChangeActionType.RestoredGroup;
                                        log.GroupAddedBack = log.GroupName;
                                    }
                                    else if (!wasDeleted && record.Deleted)
                                    {
                                        if ((log.ClientGroupChangeActionType & ClientGroupingChangeActionType.Insert) != ClientGroupingChangeActionType.Insert)
                                            log.ClientGroupChangeActionType |= ClientGroupingChangeActionType.Deleted;
                                        else
                                            log.ClientGroupChangeActionType = ClientGroupingChangeActionType.Deleted;
                                    }
                                }
                                //add change log entry to List object
                                logCG.Add(log);
                            }
                        }
                    }
                }

                //Get Client Name
                using (SqlCommand clientNameCmd = new SqlCommand("Select ClientName from Clients where ClientId = @ClientID", conn, trans))
                {
                    // Code updated as per issue WTP-1457
                    // now we need to get all child level groups so that we can record log for all of them
                    // we already have hierarchy list but that might not be very useful or cover all child level
                    // that's why need to read all child levels using this command
                    using (SqlCommand childGroupChangesLogCmd = new SqlCommand("Select CG.ClientGroupingID,CG.GroupBackendName from ClientGroupingsToClientGroupings CGCG " +
                            "Inner Join ClientGroupings CG on CG.ClientGroupingID=CGCG.ChildID where CGCG.ParentID=@ClientGroupingID", conn, trans))
                    {
                        using (SqlCommand clientNameChangesLogCmd = new SqlCommand("Select CL.ClientID,CL.ClientName from ClientsToClientGroupings CCG " +
                            "Inner Join Clients CL on CL.ClientID=CCG.ClientID where CCG.ClientGroupingID=@ClientGroupingID and CCG.CreatedByFlattening is null", conn, trans))
                        {
                            //We need to remove clients because recplicaction is causing extra records
                            using (SqlCommand deleteCmd = new SqlCommand("delete from ClientsToClientGroupings where ClientGroupingID = @ClientGroupingID ; "
                                + "delete from ClientGroupingsToClientGroupings where ParentID = @ClientGroupingID", conn, trans)) // Delete clients and child groupings
                            {
                                using (SqlCommand clientCmd = new SqlCommand("insert into ClientsToClientGroupings (ClientID, ClientGroupingID) values (@ClientID, @ClientGroupingID)", conn, trans))
                                {
                                    using (SqlCommand childCmd = new SqlCommand("insert into ClientGroupingsToClientGroupings (ParentID, ChildID) values (@ParentID, @ChildID)", conn, trans))
                                    {
                                        using (SqlCommand flattenCmdCG = new SqlCommand("FlattenClientGrouping", conn, trans))
                                        {
                                            // Each command gets its grouping id parameter first,
                                            // so index 0 is the grouping id in every command that
                                            // has one and the loop fills it once per grouping; the
                                            // insert commands take their member id at index 1, and
                                            // clientNameCmd's only parameter is the client id.
                                            deleteCmd.Parameters.Add("@ClientGroupingID", SqlDbType.UniqueIdentifier);
                                            clientCmd.Parameters.Add("@ClientGroupingID", SqlDbType.UniqueIdentifier);
                                            clientCmd.Parameters.Add("@ClientID", SqlDbType.UniqueIdentifier);
                                            childCmd.Parameters.Add("@ParentID", SqlDbType.UniqueIdentifier);
                                            childCmd.Parameters.Add("@ChildID", SqlDbType.UniqueIdentifier);
                                            flattenCmdCG.Parameters.Add("@ClientGroupingID", SqlDbType.UniqueIdentifier);
                                            childGroupChangesLogCmd.Parameters.Add("@ClientGroupingID", SqlDbType.UniqueIdentifier);
                                            clientNameChangesLogCmd.Parameters.Add("@ClientGroupingID", SqlDbType.UniqueIdentifier);
                                            clientNameCmd.Parameters.Add("ClientID", SqlDbType.UniqueIdentifier);
                                            childGroupChangesLogCmd.CommandType = CommandType.Text;
                                            clientNameChangesLogCmd.CommandType = CommandType.Text;
                                            clientNameCmd.CommandType = CommandType.Text;
                                            flattenCmdCG.CommandType = CommandType.StoredProcedure;

                                            //Loop through each record from the paramter table
                                            for (int i = 0; i < recordsToImport.Count; i++)
                                            {
                                                ClientGroupingForAdmin oRecord = recordsToImport[i];
                                                // Only records selected for export that received an
                                                // id get their links replaced; the others keep their
                                                // stored links, and their logs reach the save loop
                                                // without hierarchy, store or version details.
                                                if (oRecord.SelectedForExport)
                                                {
                                                    // Indexes clientGroupingGuids with the same i as the
                                                    // first loop, which is why that array must stay
                                                    // aligned with recordsToImport.
                                                    Guid ClientGroupingID = clientGroupingGuids[i];
                                                    if (ClientGroupingID != Guid.Empty)
                                                    {
                                                        deleteCmd.Parameters[0].Value = ClientGroupingID;
                                                        clientCmd.Parameters[0].Value = ClientGroupingID;
                                                        childCmd.Parameters[0].Value = ClientGroupingID;
                                                        flattenCmdCG.Parameters[0].Value = ClientGroupingID;
                                                        clientNameChangesLogCmd.Parameters[0].Value = ClientGroupingID;
                                                        childGroupChangesLogCmd.Parameters[0].Value = ClientGroupingID;
                                                        if (updateTimestamps)
                                                        {
                                                            // Called before the links are replaced and again
                                                            // after, with the same grouping id and transaction,
                                                            // so the two calls see the grouping's stored links
                                                            // before and after the change.
                                                            this.UpdateUserLastUpdatedForClientGrouping(ClientGroupingID, conn, trans);
                                                        }
                                                        // Both before-snapshots must be read before
                                                        // deleteCmd runs, since the delete removes the very
                                                        // rows they capture; the ContainsKey guards keep
                                                        // only the first row for each id.
                                                        Dictionary<Guid, string> dicChildGroupsBeforeChange = new Dictionary<Guid, string>();
                                                        // get all child groups that are being updated
                                                        using (SqlDataReader rdr = childGroupChangesLogCmd.ExecuteReader())
                                                        {
                                                            while (rdr.Read())
                                                            {
                                                                Guid cID = rdr.GetGuid(0);
                                                                if (!dicChildGroupsBeforeChange.ContainsKey(cID))
                                                                {
                                                                    dicChildGroupsBeforeChange.Add(cID, rdr.GetString(1));
                                                                }
                                                            }
                                                        }

                                                        // Only direct client links are captured, because
                                                        // rows with CreatedByFlattening set are excluded by
                                                        // the query, so the client diff compares the
                                                        // caller's list with directly linked clients only.
                                                        Dictionary<Guid, string> dicClientsBeforeChange = new Dictionary<Guid, string>();
                                                        // get before all client that are beingupdated
                                                        using (SqlDataReader rdrCLB = clientNameChangesLogCmd.ExecuteReader())
                                                        {
                                                            while (rdrCLB.Read())
                                                            {
                                                                Guid cID = rdrCLB.GetGuid(0);
                                                                if (!dicClientsBeforeChange.ContainsKey(cID))
                                                                {
                                                                    dicClientsBeforeChange.Add(cID, rdrCLB.GetString(1));
                                                                }
                                                            }
                                                        }
                                                        // try to take parent custom groups details from before added/removed changes in childs
                                                        // because childs may have changes too prior.
                                                        ClientGroupingChangeLog cgChangeLog = logCG.Where(obj => obj.GroupID.Equals(ClientGroupingID)).FirstOrDefault();
                                                        // A log exists for every id the procedure returned,
                                                        // so this is found here; when two records returned
                                                        // the same id, FirstOrDefault picks the earlier
                                                        // record's log.
                                                        if (cgChangeLog != null)
                                                        {
                                                            // Except yields distinct ids and compares the
                                                            // record's incoming child ids directly with the
                                                            // stored child ids. For example, stored children {A,
                                                            // B} and incoming {B, C} log C as added here and A
                                                            // as deleted below; a child listed twice counts
                                                            // once.
                                                            IEnumerable<Guid> addedGrpIDsLogs = oRecord.ChildGroupingIDs.Except(dicChildGroupsBeforeChange.Select(obj => obj.Key));
                                                            if (addedGrpIDsLogs.Count() > 0)
                                                            {
                                                                if ((cgChangeLog.ClientGroupChangeActionType & ClientGroupingChangeActionType.Insert) != ClientGroupingChangeActionType.Insert)
                                                                    cgChangeLog.ClientGroupChangeActionType |= ClientGroupingChangeActionType.AddedHiearchy;
                                                                else
                                                                    cgChangeLog.ClientGroupChangeActionType = ClientGroupingChangeActionType.AddedHiearchy;
                                                            }
                                                            foreach (Guid gAddedGroupID in addedGrpIDsLogs)
                                                            {
                                                                // The added child's name is taken from the batch by
                                                                // incoming id; a child not in this batch, or with an
                                                                // empty name, still counts toward AddedHiearchy but
                                                                // gets no detail entry.
                                                                string addedGroupName = recordsToImport.Where(rec => rec.ClientGroupingID.Equals(gAddedGroupID)).Select(obj => obj.GroupBackendName).FirstOrDefault();
                                                                // NOT sure we should check this or not but added for safty
                                                                if (!String.IsNullOrEmpty(addedGroupName))
                                                                {
                                                                    // Detail lists are created on first use, so they
                                                                    // stay null on the log when nothing was added or
                                                                    // deleted.
                                                                    if (cgChangeLog.AddedHierarchyDetails == null)
                                                                        cgChangeLog.AddedHierarchyDetails = new ClientGroupingChangeHierarchyDetailsList();
                                                                    cgChangeLog.AddedHierarchyDetails.Add(new ClientGroupingChangeHierarchyDetails() { HierarchyID = gAddedGroupID, HierarchyName = addedGroupName });
                                                                }
                                                            }
                                                            //added logic to get hier;archy which are deleted from the group and send logs

                                                            IEnumerable<Guid> deleteGrpIDsLogs = dicChildGroupsBeforeChange.Select(obj => obj.Key).Except(oRecord.ChildGroupingIDs);
                                                            if (deleteGrpIDsLogs.Count() > 0)
                                                            {
                                                                if ((cgChangeLog.ClientGroupChangeActionType & ClientGroupingChangeActionType.Insert) != ClientGroupingChangeActionType.Insert)
                                                                    cgChangeLog.ClientGroupChangeActionType |= ClientGroupingChangeActionType.DeletedHiearchy;
                                                                else
                                                                    cgChangeLog.ClientGroupChangeActionType = ClientGroupingChangeActionType.DeletedHiearchy;
                                                            }
                                                            foreach (Guid gdeletedGroupID in deleteGrpIDsLogs)
                                                            {
                                                                string deletedGroupName = string.Empty;
                                                                // The id comes from the snapshot's own keys, so this
                                                                // lookup always finds the stored name.
                                                                dicChildGroupsBeforeChange.TryGetValue(gdeletedGroupID, out deletedGroupName);
                                                                if (cgChangeLog.DeletedHierarchyDetails == null)
                                                                    cgChangeLog.DeletedHierarchyDetails = new ClientGroupingChangeHierarchyDetailsList();
                                                                cgChangeLog.DeletedHierarchyDetails.Add(new ClientGroupingChangeHierarchyDetails() { HierarchyID = gdeletedGroupID, HierarchyName = deletedGroupName });
                                                            }
                                                            // Same diff for clients: ids in the record but not
                                                            // directly linked before are added stores, and ids
                                                            // linked before but absent from the record are
                                                            // deleted stores below.
                                                            IEnumerable<Guid> addedClientLogs = oRecord.ClientIDs.Except(dicClientsBeforeChange.Select(obj => obj.Key));
                                                            if (addedClientLogs.Count() > 0)
                                                            {
                                                                if ((cgChangeLog.ClientGroupChangeActionType & ClientGroupingChangeActionType.Insert) != ClientGroupingChangeActionType.Insert)
                                                                    cgChangeLog.ClientGroupChangeActionType |= ClientGroupingChangeActionType.AddedStore;
                                                                else
                                                                    cgChangeLog.ClientGroupChangeActionType = ClientGroupingChangeActionType.AddedStore;
                                                            }
                                                            foreach (Guid gAddedClientID in addedClientLogs)
                                                            {
                                                                string addedClientName = string.Empty;
                                                                if (cgChangeLog.AddedStores == null)
                                                                    cgChangeLog.AddedStores = new ClientGroupingChangeStoreDetailsList();
                                                                // One name query per added client; if the Clients
                                                                // row is missing the name stays empty, and if
                                                                // several rows came back the last would win.
                                                                clientNameCmd.Parameters[0].Value = gAddedClientID;
                                                                using (SqlDataReader rdr = clientNameCmd.ExecuteReader())
                                                                {
                                                                    while (rdr.Read())
                                                                    {
                                                                        addedClientName = rdr.GetString(0);
                                                                    }
                                                                }
                                                                cgChangeLog.AddedStores.Add(new ClientGroupingChangeStoreDetails() { StoreID = gAddedClientID, StoreName = addedClientName });
                                                            }

                                                            //added logic to get details of deleted stores and logging it
                                                            IEnumerable<Guid> deletedClientLogs = dicClientsBeforeChange.Select(obj => obj.Key).Except(oRecord.ClientIDs);
                                                            if (deletedClientLogs.Count() > 0)
                                                            {
                                                                if ((cgChangeLog.ClientGroupChangeActionType & ClientGroupingChangeActionType.Insert) != ClientGroupingChangeActionType.Insert)
                                                                    cgChangeLog.ClientGroupChangeActionType |= ClientGroupingChangeActionType.DeletedStore;
                                                                else
                                                                    cgChangeLog.ClientGroupChangeActionType = ClientGroupingChangeActionType.DeletedStore;
                                                            }
                                                            foreach (Guid gDeletedClientID in deletedClientLogs)
                                                            {
                                                                string deletedClientName = string.Empty;
                                                                if (cgChangeLog.DeletedStores == null)
                                                                    cgChangeLog.DeletedStores = new ClientGroupingChangeStoreDetailsList();
                                                                clientNameCmd.Parameters[0].Value = gDeletedClientID;
                                                                using (SqlDataReader rdr = clientNameCmd.ExecuteReader())
                                                                {
                                                                    while (rdr.Read())
                                                                    {
                                                                        deletedClientName = rdr.GetString(0);
                                                                    }
                                                                }
                                                                cgChangeLog.DeletedStores.Add(new ClientGroupingChangeStoreDetails() { StoreID = gDeletedClientID, StoreName = deletedClientName });
                                                            }
                                                          
                                                            // Any nonempty version list sets OldVersion from its
                                                            // first entry and flags VersionChanged without
                                                            // comparing old and new; NewVersion stays unset when
                                                            // the record carries no version.
                                                            ClientGroupingVersionList lstCGHR = GetAllClientVersions(cgChangeLog.GroupID);
                                                            if (lstCGHR.Count() > 0)
                                                            {
                                                                cgChangeLog.OldVersion = lstCGHR[0].ToString();
                                                                if (oRecord.Version != null)
                                                                    cgChangeLog.NewVersion = oRecord.Version.ToString();
                                                                if ((cgChangeLog.ClientGroupChangeActionType & ClientGroupingChangeActionType.Insert) != ClientGroupingChangeActionType.Insert)
                                                                    cgChangeLog.ClientGroupChangeActionType |= ClientGroupingChangeActionType.VersionChanged;
                                                                else
                                                                    cgChangeLog.ClientGroupChangeActionType = ClientGroupingChangeActionType.VersionChanged;
                                                            }
                                                        }
                                                        // Clears every client link of the grouping,
                                                        // flattened ones included, and all its child links;
                                                        // the loops below write the record's lists back, so
                                                        // each selected record's ChildGroupingIDs and
                                                        // ClientIDs replace its stored links rather than
                                                        // adding to them.
                                                        deleteCmd.ExecuteNonQuery();

                                                        //Add child groupings to the grouping
                                                        foreach (Guid iGroupingID in oRecord.ChildGroupingIDs)
                                                        {
                                                            Guid newGuid;
                                                            // Child ids are translated through the batch mapping
                                                            // to the ids the procedure returned; unmapped
                                                            // children are not linked, although they may still
                                                            // appear in the log's added hierarchy.
                                                            if (dicImportIdGuidMapping.TryGetValue(iGroupingID, out newGuid))
                                                            {
                                                                childCmd.Parameters[1].Value = newGuid;
                                                                childCmd.ExecuteNonQuery();
                                                            }
                                                        }

                                                        //Add client to the grouping
                                                        foreach (Guid iClientID in oRecord.ClientIDs)
                                                        {
                                                            // Client ids are written as given, one insert per
                                                            // entry, so a duplicate in ClientIDs produces a
                                                            // second insert for the same pair.
                                                            clientCmd.Parameters[1].Value = iClientID;
                                                            clientCmd.ExecuteNonQuery();
                                                        }
                                                        if (oRecord.ChildGroupingIDs.Count != 0) //do not need this check but optimizing calls to sp
                                                        {
                                                            flattenCmdCG.ExecuteNonQuery();
                                                        }
                                                        if (updateTimestamps)
                                                        {
                                                            // Second timestamp update, made after the new links
                                                            // and any flattening are in place.
                                                            this.UpdateUserLastUpdatedForClientGrouping(ClientGroupingID, conn, trans);
                                                        }
                                                    }
                                                }
                                            }// end of custom group loop
                                        }
                                    }
                                }
                            }
                        }
                    }
                } // end of using
                //loop to iterate all of the log entries and save them, also for the parent groups of distributor's groups
                foreach (ClientGroupingChangeLog oLog in logCG)
                {
                    // Logs still at their initial Insert value recorded no change and are not
                    // saved.
                    if ((oLog.ClientGroupChangeActionType & ClientGroupingChangeActionType.Insert) != ClientGroupingChangeActionType.Insert)
                    {
                        // A negative distributor id saves each log once under its own group. Zero
                        // or more instead saves it once per grouping found below, and not under
                        // its own group unless that group is among them.
                        if (distributorID < 0)
                        {
                            SaveClientGroupingChangeLog(oLog, ChangeActionBy.Sob2WebService);
                        }
                        else
                        {
                            dicHierarchyIDs.Clear();
                            // Both store checks run the same client-link search, so either flag or
                            // both add the same result; the dictionary indexer keeps one entry per
                            // id across all searches.
                            if ((oLog.ClientGroupChangeActionType & ClientGroupingChangeActionType.AddedStore) == ClientGroupingChangeActionType.AddedStore)
                            {
                                foreach (KeyValuePair<Guid, string> v in FindParentCustomGroups(oLog.GroupID, conn, true, trans))
                                {
                                    dicHierarchyIDs[v.Key] = v.Value;
                                }
                            }
                            if ((oLog.ClientGroupChangeActionType & ClientGroupingChangeActionType.DeletedStore) == ClientGroupingChangeActionType.DeletedStore)
                            {
                                foreach (KeyValuePair<Guid, string> v in FindParentCustomGroups(oLog.GroupID, conn, true, trans))
                                {
                                    dicHierarchyIDs[v.Key] = v.Value;
                                }
                            }
                            // The hierarchy search runs for every log and adds all ancestor
                            // groupings of the log's group.
                            foreach (KeyValuePair<Guid, string> v in FindParentCustomGroups(oLog.GroupID, conn, false, trans))
                            {
                                dicHierarchyIDs[v.Key] = v.Value;
                            }
                            // When no target grouping is found, this log is not saved at all.
                            if (dicHierarchyIDs.Count != 0)
                            {
                                foreach (KeyValuePair<Guid, string> v in dicHierarchyIDs)
                                {
                                    // The same log object is rewritten and saved once per target,
                                    // so after the loop it carries the last target's id and name.
                                    oLog.GroupID = v.Key;
                                    oLog.GroupName = v.Value;
                                    SaveClientGroupingChangeLog(oLog, ChangeActionBy.Sob2WebService);
                                }
                            }
                        }
                    }
                }
                //return imported grouping guids
                return clientGroupingGuids;
            });
        }

        /// <summary>
        /// Finds the parent custom groups, either through the clients or through the grouping hierarchy.
        /// </summary>
        private Dictionary<Guid, string> FindParentCustomGroups(Guid gID, SqlConnection conn, bool bSearchForClients, SqlTransaction trans)
        {
            // Returns each matching grouping once, keyed by id with its backend name; an id
            // reached more than once, such as an ancestor shared through two paths, keeps its
            // first row.
            Dictionary<Guid, string> dicParentClientGroupings = new Dictionary<Guid, string>();
            // Both queries keep only groupings whose Deleted column is NULL, so a grouping stored
            // with Deleted = 0 is excluded just like one stored as 1.
            string strSearch = string.Empty;
            // The client search passes gID as the ClientID filter and returns the groupings that
            // have a link row for that id.
            if (bSearchForClients)
            {
                strSearch = @"Select CG.ClientGroupingID, CG.GroupBackendName from ClientGroupings CG 
                    WHERE ClientGroupingID in  
                    (SELECT ClientGroupingID from ClientsToClientGroupings where ClientID=@ID)
                    /*and HierarchyID is null*/ and Deleted is null";
            }
            else
            {
                // Starts from links where gID is the child and repeatedly follows each found
                // parent upward, so it returns all ancestors, not only immediate parents. It uses
                // UNION ALL with no stop condition, so a cycle in the links would run until SQL
                // Server's default recursion limit ends the statement with an error.
                strSearch = @";WITH parents (ParentID, ChildID) AS 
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
            // Runs inside the caller's transaction, so it sees the links and groupings written
            // earlier in the same import.
            using (SqlCommand cmd = new SqlCommand(strSearch, conn, trans))
            {
                // AddWithValue infers uniqueidentifier from the Guid value.
                cmd.Parameters.AddWithValue("ID", gID);
                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        if (!dicParentClientGroupings.ContainsKey(reader.GetGuid(0)))
                        {
                            dicParentClientGroupings.Add(reader.GetGuid(0), reader.GetString(1));
                        }
                    }
                }
            }
            return dicParentClientGroupings;
        }

        /// <summary>
        /// Runs the private overload inside one retry wrapper call, so all client ids share one
        /// connection and transaction.
        /// </summary>
        public override void UpdateUserLastUpdatedForClients(Guid[] clientIDs)
        {
            m_oRetry.ExecuteWithRetry(delegate(SqlConnection conn, SqlTransaction trans)
            {
                UpdateUserLastUpdatedForClients(clientIDs, conn, trans);
            });
        }

        private void UpdateUserLastUpdatedForClients(Guid[] clientIDs, SqlConnection conn, SqlTransaction trans)
        {
            // Runs two statements per client id. The first sets LastUpdated to server time for
            // every user linked to the client, reading the link table WITH (NOLOCK). The second
            // stamps the client's own search update column. A client with no linked users still
            // has its row updated.
            using (SqlCommand cmd = new SqlCommand("update Users set LastUpdated = GetDate() where UserID in (select UsersToClients.UserID from UsersToClients WITH (NOLOCK) where UsersToClients.ClientID = @ClientID); update Clients set FENMEROExternalClientSearchUpdate = GetDate() where ClientID = @ClientID", conn, trans))
            {
                cmd.Parameters.Add("@ClientID", SqlDbType.UniqueIdentifier);
                // The single command and parameter are reused, only the value changing per id; an
                // empty array executes nothing.
                foreach (Guid clientID in clientIDs)
                {
                    cmd.Parameters[0].Value = clientID;
                    cmd.ExecuteNonQuery();
                }
            }
        }

        #endregion

    }


}
