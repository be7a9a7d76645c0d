/*
 * Saves and reads client link tables, fax queue entries and a few lookup values in SQL Server,
 * most public methods opening their own connection from sDataBaseLocation. The link savers call
 * the matching Delete method, fill an adapter to get the table's columns and key, add one row per
 * list entry, let a SqlCommandBuilder generate the INSERTs, and finish with
 * UpdateUsersLastServerUpdate. The sales rep and pay term savers first collect the IDs being
 * dropped and, when ERP sync is configured, pass them with the new list to the sync methods. Fax
 * queue entries are inserted or updated by ID with their secondary targets rewritten afterwards,
 * and read back singly or as a filtered list, each with its secondary list loaded. The user-group,
 * group-name and PK type lookups take m_oLockObject and return a default when no row matches.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;

using ZALDETIA.IDataAccess;
using ZALDETIA.ApplicationConfiguration;
using TormeVex;
using TormeVex.NameValue;
using TormeVex.Quotation;

using ZALDETIA.StockUnitDataAccess;

namespace ZALDETIA.RemoteDataAccessSQL
{
    public partial class RemoteDataAccessSQL : ARemoteDataAccessSQL
    {
        #region Save Methods

        #region SaveClientToSalesRep
        /// <summary>
        /// Replaces the sales reps linked to ClientID with the IDs in alData and, when ERP sync is
        /// on, reports the new list and the removed reps. The steps run in a fixed order: removed
        /// IDs are collected while the old rows still exist, the old links are deleted, the new
        /// rows are inserted, and then the sync and UpdateUsersLastServerUpdate run. No transaction
        /// wraps these steps, so an exception during the insert leaves the client as it was after
        /// the delete and skips the sync and the timestamp update.
        /// </summary>
        public override void SaveClientToSalesRep(Guid ClientID, NameGUIDList alData)
        {

            // IDs that were linked before this save but are absent from alData. Example: with
            // links A and B and an alData of B and C, the list becomes [A]; C is new and B is
            // kept, so neither is listed.
            List<Guid> lDeleteIDs = new List<Guid>();

            SqlDataAdapter oClientsToSalesRepAdapter = null;
            DataSet ods = null;
            DataRow dr;

            using (var oConn = new System.Data.SqlClient.SqlConnection())
            {
                oConn.ConnectionString = sDataBaseLocation;
                oConn.Open();

                // Reps linked before the save and absent from the new list are read before the
                // links are removed, for the ERP removal message.
                using (var oExistingCmd = new SqlCommand("SELECT SalesRepID FROM ClientsToSalesRep where ClientID = @ClientID", oConn))
                {
                    oExistingCmd.Parameters.AddWithValue("@ClientID", ClientID);
                    using (SqlDataReader oReader = oExistingCmd.ExecuteReader())
                    {
                        while (oReader.Read())
                        {
                            // The column value is turned into text and parsed back to a Guid so it
                            // can be compared with the IDs in alData; a value that is not valid
                            // Guid text throws FormatException here.
                            if (!alData.Contains(System.Guid.Parse(oReader["SalesRepID"].ToString())))
                            {
                                lDeleteIDs.Add(System.Guid.Parse(oReader["SalesRepID"].ToString()));
                            }
                        }
                    }
                }

                // Called before the inserts and even when alData is empty; the rows inserted
                // afterwards are the whole of alData.
                DeleteClientToSalesRep(oConn, ClientID);

                // With an empty list the adapter work is skipped, but the ERP sync below still
                // runs, sending an empty list plus every previously linked rep as removed.
                if (alData.Count > 0)
                {
                    #region Saving Insert the new data

                    // The SELECT is filtered to this client, so Fill loads only that client's
                    // rows; the fill mainly gives the DataTable the columns and key that NewRow
                    // and the command builder need.
                    using (var oClientsToSalesRepCmd = new SqlCommand("SELECT * FROM ClientsToSalesRep where ClientID = @ClientID", oConn))
                    {
                        oClientsToSalesRepCmd.Parameters.AddWithValue("@ClientID", ClientID);

                        #region Save client to salesrep

                        oClientsToSalesRepCmd.CommandType = CommandType.Text;
                        oClientsToSalesRepCmd.CommandTimeout = CommandTimeOut;
                        oClientsToSalesRepAdapter = new SqlDataAdapter(oClientsToSalesRepCmd);

                        // The builder attaches itself to the adapter and generates the INSERT that
                        // Update uses from the SELECT's schema; the variable is not read again,
                        // but the builder must exist before Update runs.
                        SqlCommandBuilder cmdBuilder = new SqlCommandBuilder(oClientsToSalesRepAdapter);

                        // AddWithKey loads the table's primary key along with its columns, and the
                        // command builder uses that when generating its commands.
                        oClientsToSalesRepAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey;
                        ods = new DataSet();


                        oClientsToSalesRepAdapter.Fill(ods, "ClientsToSalesRep");

                        // One row per list entry, holding only ClientID and the entry's ID; the
                        // entry's name is not stored. Duplicate IDs in alData produce two
                        // identical rows to insert.
                        foreach (NameGUID of in alData)
                        {
                            dr = ods.Tables[0].NewRow();
                            dr["ClientID"] = ClientID;
                            dr["SalesRepID"] = of.ID;
                            ods.Tables[0].Rows.Add(dr);
                        }
                        // Update sends one INSERT for each row in the Added state; any other
                        // columns in the table take their database defaults.
                        oClientsToSalesRepAdapter.Update(ods, "ClientsToSalesRep");
                        #endregion
                    }

                    #endregion
                }

                #region Integration Stuff

                // Sync runs only when a configuration object exists and its ERP flag is set, and
                // it runs after the inserts, so the new links are already stored.
                if (AppConfig != null && AppConfig.DataSyncConfiguration.SyncClientDataToERP)
                {
                    SendClientToSalesRepUpdate(ClientID, alData, lDeleteIDs);
                }

                #endregion

                // Called last on the same connection, after the sync; it is not reached if an
                // earlier step throws.
                UpdateUsersLastServerUpdate(oConn);
                oConn.Close();
            }
        }
        #endregion

        #region SaveClientAddrToShipMethods

        /// <summary>
        /// Replaces the shipping methods linked to one client shipping address with the entries in
        /// alData, storing each entry's FOB as DefaultFOB. It follows the same delete-then-insert
        /// pattern as SaveClientToSalesRep, but it has no ERP sync and collects no removed IDs.
        /// </summary>
        public override void SaveClientAddrToShipMethods(Guid ShipID, NameGUIDList alData)
        {
            using (var oConn = new System.Data.SqlClient.SqlConnection())
            {
                oConn.ConnectionString = sDataBaseLocation;
                oConn.Open();

                // The old links are handled first; with an empty alData nothing is inserted
                // afterwards.
                DeleteClientShipToShipMethods(oConn, ShipID);

                if (alData.Count > 0)
                {
                    #region Insert the new data
                    using (var oClientsToSalesRepCmd = new SqlCommand("SELECT * FROM ClientShippingAddrToShipMethod WHERE ClientShipAddrID = @ClientShipID", oConn))
                    {
                        oClientsToSalesRepCmd.Parameters.AddWithValue("@ClientShipID", ShipID);
                        oClientsToSalesRepCmd.CommandType = CommandType.Text;
                        oClientsToSalesRepCmd.CommandTimeout = CommandTimeOut;

                        var pa = new SqlDataAdapter(oClientsToSalesRepCmd);
                        var pcb = new SqlCommandBuilder(pa);
                        pa.MissingSchemaAction = MissingSchemaAction.AddWithKey;

                        var pds = new DataSet();
                        // Filling against the address ID supplies the table schema and key for
                        // NewRow and for the INSERT the builder generates.
                        pa.Fill(pds, "ClientShippingAddrToShipMethod");

                        foreach (NameGUID nameGuid in alData)
                        {
                            var dr = pds.Tables[0].NewRow();
                            dr["ClientShipAddrID"] = ShipID;
                            dr["ShippingMethodID"] = nameGuid.ID;
                            dr["DefaultFOB"] = nameGuid.FOB;
                            pds.Tables[0].Rows.Add(dr);
                        }
                        // Inserts one row per entry; two entries with the same method ID give two
                        // rows.
                        pa.Update(pds, "ClientShippingAddrToShipMethod");
                    }
                    #endregion
                }

                UpdateUsersLastServerUpdate(oConn);
                oConn.Close();
            }
        }
        #endregion

        #region GetClientReportType
        /// <summary>
        /// Reads the client's OrderAckType integer and casts it to OrderAcknowledgementTypes,
        /// returning None when the client has no row or the column is null. An integer with no
        /// matching enum member is still returned as that raw value.
        /// </summary>
        public override OrderAcknowledgementTypes GetClientReportType(Guid ClientID)
        {
            OrderAcknowledgementTypes oatssData = OrderAcknowledgementTypes.None;

            using (SqlConnection oConn = new SqlConnection())
            {
                oConn.ConnectionString = sDataBaseLocation;
                oConn.Open();

                using (SqlCommand oCmd = new SqlCommand("select OrderAckType from clients where clientid = @ClientID", oConn))
                {
                    oCmd.Parameters.AddWithValue("@ClientID", ClientID);
                    using (SqlDataReader dr = oCmd.ExecuteReader())
                    {
                        // Only the first row is read; the query matches on clientid, so a second
                        // row could only come from a repeated client ID.
                        if (dr.Read() && !dr.IsDBNull(0))
                            oatssData = (OrderAcknowledgementTypes)dr.GetInt32(0);
                        // Closing the reader before the connection follows the same order the
                        // using blocks give; the explicit calls only make it happen earlier.
                        dr.Close();


                        oConn.Close();
                    }
                }
            }
            return oatssData;
        }
        #endregion

        #region GetFaxDataType
        /// <summary>
        /// Returns the fax data type held in the first row that FaxQueueDataType returns, or
        /// Unknown when the table is empty or the value is null. The query has no WHERE or ORDER
        /// BY, so when there are several rows the database decides which one comes first.
        /// </summary>
        public override FaxDataTypes GetFaxDataType()
        {
            var oData = FaxDataTypes.Unknown;

            using (var oConn = new SqlConnection())
            {
                oConn.ConnectionString = sDataBaseLocation;
                oConn.Open();

                using (var oCmd = new SqlCommand("select DataType from FaxQueueDataType", oConn))
                {                    
                    oCmd.CommandTimeout = CommandTimeOut;
                    oCmd.CommandType = CommandType.Text;
                    using (var dr = oCmd.ExecuteReader())
                    {
                        if (dr.Read() && !dr.IsDBNull(0))
                            oData = (FaxDataTypes)dr.GetInt32(0);
                        dr.Close();

                        oConn.Close();
                    }
                }
            }
            return oData;
        }
        #endregion

        #region SaveFaxDataToDatabase
        /// <summary>
        /// Reads SaveToDataBase from the first row of FaxQueueDataType and returns it as a bool,
        /// defaulting to true when there is no row or the value is null.
        /// </summary>
        public override Boolean SaveFaxDataToDatabase()
        {
            bool bData = true;

            using (SqlConnection oConn = new SqlConnection())
            {
                oConn.ConnectionString = sDataBaseLocation;
                oConn.Open();

                using (var oCmd = new SqlCommand("select SaveToDataBase from FaxQueueDataType", oConn))
                {
                    oCmd.CommandTimeout = CommandTimeOut;
                    oCmd.CommandType = CommandType.Text;
                    using (SqlDataReader dr = oCmd.ExecuteReader())
                    {
                        if (dr.Read() && !dr.IsDBNull(0))
                            bData = Convert.ToBoolean(dr.GetInt32(0));

                        dr.Close();

                        oConn.Close();
                    }
                }
            }
            return bData;
        }
        #endregion

        #region SaveClientRecordsToProcess
        
        /// <summary>
        /// Records a charge change for one client by calling the SaveClientRecordsToProcess stored
        /// procedure; nothing is read back.
        /// </summary>
        public override void SaveClientRecordsToProcess(Guid clientID, double dNewManufacturerCharge, double dNewDealerCharge, double dNewCustomerCharge, InstallationLineType installerType)
        {
            using (SqlConnection conn = new SqlConnection(sDataBaseLocation))
            {
                conn.Open();

                using (SqlCommand cmd = new SqlCommand("SaveClientRecordsToProcess", conn))
                {
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.AddWithValue("@ClientId", clientID);
                    cmd.Parameters.AddWithValue("@NewDealerCharge", dNewDealerCharge);
                    // The customer charge argument is the value sent as @NewInstallationCharge;
                    // the parameter names the procedure sees differ from the method's argument
                    // names.
                    cmd.Parameters.AddWithValue("@NewInstallationCharge", dNewCustomerCharge);
                    cmd.Parameters.AddWithValue("@NewManufacturerCharge", dNewManufacturerCharge);
                    // The record is written with an empty error message and Processed set to 0;
                    // both are fixed here and do not come from the caller.
                    cmd.Parameters.AddWithValue("@ErrorMessage", "");
                    cmd.Parameters.AddWithValue("@Processed", 0);
                    // The installer type is sent as its integer value.
                    cmd.Parameters.AddWithValue("@InstallerType", (int)installerType);
                    cmd.ExecuteNonQuery();
                }
            }
        }
        
        #endregion
        
        #region SaveFaxQueueData
        /// <summary>
        /// Inserts or updates one FaxQueue row keyed by data.ID, then rewrites that entry's
        /// FaxQueueSecondary rows. The main row goes through a DataSet and command builder, so the
        /// same code handles both cases: a loaded row is edited in place and produces an UPDATE,
        /// while a new row is added and produces an INSERT. The secondary delete and save run after
        /// the main Update on the same connection with no transaction, so a failure there leaves
        /// the main row already saved.
        /// </summary>
        public override void SaveFaxQueueData(FaxQueueData data)
        {
            using (SqlConnection oConn = new SqlConnection())
            {
                oConn.ConnectionString = sDataBaseLocation;
                oConn.Open();

                using (SqlCommand oQueueCommand = new SqlCommand("SELECT * FROM FaxQueue where ID = @ID", oConn))
                {
                    oQueueCommand.Parameters.AddWithValue("@ID", data.ID);
                    oQueueCommand.CommandType = CommandType.Text;
                    oQueueCommand.CommandTimeout = CommandTimeOut;

                    SqlDataAdapter pa = new SqlDataAdapter(oQueueCommand);
                    SqlCommandBuilder cmdBuilder = new SqlCommandBuilder(pa);
                    pa.MissingSchemaAction = MissingSchemaAction.AddWithKey;

                    DataSet ds = new DataSet();
                    pa.Fill(ds, "FaxQueue");
                    DataRow dr;

                    Boolean bUpdate = false;
                    // Exactly one loaded row means that row is updated; any other count leads to a
                    // new row and an INSERT.
                    if (ds.Tables[0].Rows.Count == 1)
                    {
                        dr = ds.Tables[0].Rows[0];
                        bUpdate = true;
                    }
                    else
                        dr = ds.Tables[0].NewRow();

                    // On an existing row this writes the same key value back.
                    dr["ID"] = data.ID;

                    // data.FaxData must not be null, because Length is read directly. An empty
                    // array leaves the column untouched: an update keeps the stored data, and an
                    // insert leaves the column at its default.
                    if (data.FaxData.Length > 0)
                    {
                        // Data the caller has already compressed is stored as it is; anything else
                        // is compressed with Zip.ZipData first. The column therefore always holds
                        // compressed bytes, which is what GetFaxQueueData's UnZipDataByte expects.
                        if (data.FaxDataIsZipped == true)
                            dr["FaxData"] = data.FaxData;
                        else
                            dr["FaxData"] = Zip.ZipData(data.FaxData);
                    }

                    // A null or empty path leaves FileName unchanged on update instead of clearing
                    // it, unlike the text fields below, which are set to null when empty.
                    if (data.FileAndPath != null && data.FileAndPath.Length > 0)
                        dr["FileName"] = data.FileAndPath;

                    // The enum fields are stored as their integer values, and GetFaxQueueData
                    // casts them back.
                    dr["FaxDataType"] = Convert.ToInt32(data.FaxDataType);
                    dr["FaxSource"] = Convert.ToInt32(data.FaxDataSource);
                    dr["FaxStatus"] = Convert.ToInt32(data.FaxStatus);
                    dr["QueueDate"] = data.QueueDate;
                    dr["SubmitterUserID"] = data.SubmitterUserID;
                    dr["TryCount"] = data.TryCount;
                    // Guid.Empty stands for no parent and is stored as null; GetFaxQueueData skips
                    // a null ParentID, so the property keeps its default.
                    if (data.ParentID != System.Guid.Empty)
                        dr["ParentID"] = data.ParentID;
                    else
                        dr["ParentID"] = DBNull.Value;

                    // A ParentIntID of 0 is not written, so an update keeps any earlier value and
                    // an insert leaves the column at its default.
                    if (data.ParentIntID != 0)
                        dr["ParentIntID"] = data.ParentIntID;

                    dr["ParentIDType"] = Convert.ToInt32(data.FaxDataParentIDType);

                    // DateTime.MinValue marks a fax as not sent and is stored as null; HoldDate
                    // below follows the same rule.
                    if (data.SentDate != DateTime.MinValue)
                        dr["SentDate"] = data.SentDate;
                    else
                        dr["SentDate"] = DBNull.Value;

                    // Each optional text field follows one rule: null or empty becomes DBNull, so
                    // an empty string is never stored in these columns.
                    if (data.ErrorMessage != null && data.ErrorMessage.Length > 0)
                        dr["ErrorMessage"] = data.ErrorMessage;
                    else
                        dr["ErrorMessage"] = DBNull.Value;

                    if (data.IntegrationID != null && data.IntegrationID.Length > 0)
                        dr["IntegrationID"] = data.IntegrationID;
                    else
                        dr["IntegrationID"] = DBNull.Value;

                    if (data.FaxNumber != null && data.FaxNumber.Length > 0)
                        dr["FaxNumber"] = data.FaxNumber;
                    else
                        dr["FaxNumber"] = DBNull.Value;

                    if (data.FaxNumberFrom != null && data.FaxNumberFrom.Length > 0)
                        dr["FaxNumberFrom"] = data.FaxNumberFrom;
                    else
                        dr["FaxNumberFrom"] = DBNull.Value;

                    if (data.EmailAddressFrom != null && data.EmailAddressFrom.Length > 0)
                        dr["EmailAddressFrom"] = data.EmailAddressFrom;
                    else
                        dr["EmailAddressFrom"] = DBNull.Value;

                    if (data.Email != null && data.Email.Length > 0)
                        dr["EmailAddress"] = data.Email;
                    else
                        dr["EmailAddress"] = DBNull.Value;

                    if (data.Header != null && data.Header.Length > 0)
                        dr["Header"] = data.Header;
                    else
                        dr["Header"] = DBNull.Value;

                    if (data.HoldDate != DateTime.MinValue)
                        dr["HoldDate"] = data.HoldDate;
                    else
                        dr["HoldDate"] = DBNull.Value;

                    if (data.EmailBody != null && data.EmailBody.Length > 0)
                        dr["EmailBody"] = data.EmailBody;
                    else
                        dr["EmailBody"] = DBNull.Value;

                    // Only a new row is added to the table; an edited loaded row is already there,
                    // and Update sends an UPDATE for it.
                    if (bUpdate == false)
                        ds.Tables[0].Rows.Add(dr);
                    pa.Update(ds, "FaxQueue");
                }

                // The delete comes first and the save second, so the list passed in is what is
                // written once the old rows have been handled.
                DeleteFaxQueueSecondary(data.ID, oConn);
                SaveFaxQueueSecondary(data.ID, data.FaxQueueSecondaryList, oConn);

                oConn.Close();
            }
        }

        /// <summary>
        /// Inserts one FaxQueueSecondary row per item in alList, linking it through the FaxQueueID
        /// column and storing its Secondary text as Target. A new adapter, builder and DataSet are
        /// built for every item on the caller's open connection. An empty list writes nothing.
        /// </summary>
        private void SaveFaxQueueSecondary(Guid FaxQueueID, FaxQueueSecondaryList alList, SqlConnection pplusConn)
        {
            foreach (FaxQueueSecondary faxQueueSecondary in alList)
            {
                // WHERE 1=0 returns no rows, so the Fill loads only the column schema and key.
                // Rows.Count below is therefore zero, and every item goes in as a new row.
                SqlDataAdapter pa = new SqlDataAdapter(new SqlCommand("SELECT * FROM FaxQueueSecondary where 1=0", pplusConn)
                {
                    CommandType = CommandType.Text,
                    CommandTimeout = CommandTimeOut
                });
                SqlCommandBuilder pcb = new SqlCommandBuilder(pa);
                pa.MissingSchemaAction = MissingSchemaAction.AddWithKey;

                DataSet pds = new DataSet();
                pa.Fill(pds, "FaxQueueSecondary");
                DataRow pdr;

                Boolean bUpdate = false;
                if (pds.Tables[0].Rows.Count == 1)
                {
                    pdr = pds.Tables[0].Rows[0];
                    bUpdate = true;
                }
                else
                    pdr = pds.Tables[0].NewRow();

                pdr["ID"] = faxQueueSecondary.ID;
                pdr["FaxQueueID"] = FaxQueueID;
                pdr["Target"] = faxQueueSecondary.Secondary;
                if (bUpdate == false)
                    pds.Tables[0].Rows.Add(pdr);
                // Update is called inside the loop, so each item is written before the next is
                // prepared, and a failure stops the remaining items while earlier ones stay saved.
                pa.Update(pds, "FaxQueueSecondary");
            }

        }
        #endregion

        #region GetFaxQueueData
        /// <summary>
        /// Loads one fax queue entry by ID, with its secondary targets, decompressing the fax bytes
        /// only when IncludeFaxData is true. When no row matches, the result is a fresh
        /// FaxQueueData whose fields keep their defaults, and the secondary lookup runs with that
        /// default ID.
        /// </summary>
        public override FaxQueueData GetFaxQueueData(Guid ID, Boolean IncludeFaxData)
        {
            FaxQueueData oFaxQueueData = new FaxQueueData();

            using (SqlConnection oConn = new SqlConnection())
            {
                oConn.ConnectionString = sDataBaseLocation;
                oConn.Open();

                #region Saving

                System.Text.StringBuilder oBuilder = new System.Text.StringBuilder();
                oBuilder.Append("SELECT ID,ParentID,ParentIDType,");
                // The FaxData column is left out of the SELECT when it is not wanted, so the blob
                // is not transferred. The read below is guarded by the same flag because that
                // column is then absent from the reader.
                if (IncludeFaxData)
                {
                    oBuilder.Append("FaxData,");
                }
                oBuilder.Append("FaxDataType,FaxSource,FaxStatus,QueueDate,SentDate,ErrorMessage,SubmitterUserID,IntegrationID,FaxNumber,EmailAddress,TryCount,Locked,Header,FileName,EmailAddressFrom,FaxNumberFrom,HoldDate FROM FaxQueue WHERE ID=@ID");

                using (var oCmd = new SqlCommand(oBuilder.ToString(), oConn))
                {
                    oCmd.Parameters.AddWithValue("@ID", ID);

                    oCmd.CommandTimeout = CommandTimeOut;
                    oCmd.CommandType = CommandType.Text;
                    using (SqlDataReader dr = oCmd.ExecuteReader())
                    {
                        // If several rows matched, each later row would overwrite the fields of
                        // the one before, and the last row read would win.
                        while (dr.Read())
                        {
                            if (IncludeFaxData)
                            {
                                // The direct cast needs a non-null FaxData value; a null column
                                // throws InvalidCastException.
                                oFaxQueueData.FaxData = Zip.UnZipDataByte((Byte[])dr["FaxData"]);
                            }
                            oFaxQueueData.ID = (Guid)dr["ID"];
                            if (dr["ParentID"] != System.DBNull.Value)
                            {
                                oFaxQueueData.ParentID = (Guid)dr["ParentID"];
                            }
                            if (dr["ParentIDType"] != System.DBNull.Value)
                            {
                                oFaxQueueData.FaxDataParentIDType = (FaxDataParentIDTypes)(Int32)dr["ParentIDType"];
                            }
                            // These columns are cast without a null check, so a null in
                            // FaxDataType, FaxSource, FaxStatus, QueueDate, SubmitterUserID or
                            // TryCount throws InvalidCastException.
                            oFaxQueueData.FaxDataType = (FaxDataTypes)(Int32)dr["FaxDataType"];
                            oFaxQueueData.FaxDataSource = (FaxDataSources)(Int32)dr["FaxSource"];
                            oFaxQueueData.FaxStatus = (FaxStatuses)(Int32)dr["FaxStatus"];
                            oFaxQueueData.QueueDate = (DateTime)dr["QueueDate"];
                            oFaxQueueData.SubmitterUserID = (Guid)dr["SubmitterUserID"];
                            oFaxQueueData.TryCount = (Int32)dr["TryCount"];
                            if (dr["Header"] != System.DBNull.Value)
                            {
                                oFaxQueueData.Header = (String)dr["Header"];
                            }
                            if (dr["SentDate"] != System.DBNull.Value)
                            {
                                oFaxQueueData.SentDate = (DateTime)dr["SentDate"];
                            }
                            if (dr["ErrorMessage"] != System.DBNull.Value)
                            {
                                oFaxQueueData.ErrorMessage = (String)dr["ErrorMessage"];
                            }
                            if (dr["IntegrationID"] != System.DBNull.Value)
                            {
                                // IntegrationID goes through Convert.ToString instead of a cast,
                                // so a column of another type is accepted too.
                                oFaxQueueData.IntegrationID = Convert.ToString(dr["IntegrationID"]);
                            }
                            if (dr["FaxNumber"] != System.DBNull.Value)
                            {
                                oFaxQueueData.FaxNumber = (String)dr["FaxNumber"];
                            }
                            if (dr["EmailAddress"] != System.DBNull.Value)
                            {
                                oFaxQueueData.Email = (String)dr["EmailAddress"];
                            }
                            if (dr["EmailAddressFrom"] != System.DBNull.Value)
                            {
                                oFaxQueueData.EmailAddressFrom = (String)dr["EmailAddressFrom"];
                            }
                            if (dr["FaxNumberFrom"] != System.DBNull.Value)
                            {
                                oFaxQueueData.FaxNumberFrom = (String)dr["FaxNumberFrom"];
                            }
                        }
                        dr.Close();
                    }
                }

                // The secondary lookup can reuse oConn because the reader above has already been
                // disposed.
                oFaxQueueData.FaxQueueSecondaryList = GetFaxQueueSecondary(oFaxQueueData.ID, oConn);
                oConn.Close();

                #endregion
            }

            return oFaxQueueData;
        }

        /// <summary>
        /// Opens a connection of its own and passes it to the two-argument overload;
        /// GetFaxQueueForDisplay calls it because that method's connection is busy with an open
        /// reader.
        /// </summary>
        private FaxQueueSecondaryList GetFaxQueueSecondary(Guid ID)
        {
            FaxQueueSecondaryList alList = new FaxQueueSecondaryList();

            using (SqlConnection oConn = new SqlConnection(sDataBaseLocation))
            {
                oConn.Open();
                alList = GetFaxQueueSecondary(ID, oConn);
                oConn.Close();
            }

            return alList;
        }

        /// <summary>
        /// Reads the FaxQueueSecondary rows whose ID column equals the given ID on the caller's
        /// open connection and turns each row's ID and Target into a FaxQueueSecondary. When no row
        /// matches, the list is empty.
        /// </summary>
        private FaxQueueSecondaryList GetFaxQueueSecondary(Guid ID, SqlConnection pplusConn)
        {
            FaxQueueSecondaryList alList = new FaxQueueSecondaryList();

            SqlCommand pCmd = new SqlCommand("Select * from FaxQueueSecondary where ID = @ID", pplusConn)
            {
                CommandTimeout = CommandTimeOut,
                CommandType = CommandType.Text
            };
            pCmd.Parameters.AddWithValue("@ID", ID);

            using (SqlDataReader pdr = pCmd.ExecuteReader())
            {
                while (pdr.Read())
                {
                    FaxQueueSecondary pData = new FaxQueueSecondary();

                    pData.ID = (Guid)pdr["ID"];
                    // The direct cast throws if Target is null.
                    pData.Secondary = (String)pdr["Target"];
                    alList.Add(pData);
                }

                pdr.Close();
            }

            return alList;
        }
        #endregion

        #region GetFaxQueueForDisplay
        public override FaxQueueDataList GetFaxQueueForDisplay(Guid ParentID, FaxStatuses status)
        {
            FaxQueueDataList alData = new FaxQueueDataList();
            using (SqlConnection oConn = new SqlConnection())
            {
                oConn.ConnectionString = sDataBaseLocation;
                oConn.Open();

                #region Saving 7
                string sCmd;
                // There are two query texts because the ParentID filter and its parameter are
                // added only when a parent is given. The same condition decides the parameter
                // below, and the two must agree, or the query that uses @ParentID runs without it
                // and fails.
                if (ParentID != System.Guid.Empty)
                {
                    sCmd = "Select ID, ParentID, ParentIDType, FaxDataType, FaxSource, FaxStatus, QueueDate, SentDate, ErrorMessage, SubmitterUserID, IntegrationID, FaxNumber, EmailAddress, TryCount, Locked, header, FaxNumberFrom, EmailAddressFrom from FaxQueue where ParentID = @ParentID and FaxSource = @FaxSource and FaxStatus = @FaxStatus";
                }
                else
                {
                    sCmd = "Select ID, ParentID, ParentIDType, FaxDataType, FaxSource, FaxStatus, QueueDate, SentDate, ErrorMessage, SubmitterUserID, IntegrationID, FaxNumber, EmailAddress, TryCount, Locked, header, FaxNumberFrom, EmailAddressFrom from FaxQueue where FaxSource = @FaxSource and FaxStatus = @FaxStatus";
                }

                using (SqlCommand oCmd = new SqlCommand(sCmd, oConn))
                {
                    if (ParentID != System.Guid.Empty)
                        oCmd.Parameters.AddWithValue("@ParentID", ParentID);
                    oCmd.Parameters.AddWithValue("@FaxSource", Convert.ToInt32(FaxDataSources.AutoGenerated));
                    oCmd.Parameters.AddWithValue("@FaxStatus", Convert.ToInt32(status));

                    oCmd.CommandTimeout = CommandTimeOut;
                    oCmd.CommandType = CommandType.Text;
                    using (SqlDataReader dr = oCmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            FaxQueueData oData = new FaxQueueData();
                            oData.ID = (Guid)dr["ID"];
                            if (dr["ParentID"] != System.DBNull.Value)
                            {
                                oData.ParentID = (Guid)dr["ParentID"];
                            }
                            if (dr["ParentIDType"] != System.DBNull.Value)
                            {
                                oData.FaxDataParentIDType = (FaxDataParentIDTypes)(Int32)dr["ParentIDType"];
                            }
                            oData.FaxDataType = (FaxDataTypes)(Int32)dr["FaxDataType"];
                            oData.FaxDataSource = (FaxDataSources)(Int32)dr["FaxSource"];
                            oData.FaxStatus = (FaxStatuses)(Int32)dr["FaxStatus"];
                            oData.QueueDate = (DateTime)dr["QueueDate"];
                            oData.SubmitterUserID = (Guid)dr["SubmitterUserID"];
                            oData.TryCount = (Int32)dr["TryCount"];
                            if (dr["Header"] != System.DBNull.Value)
                            {
                                oData.Header = (String)dr["Header"];
                            }
                            if (dr["SentDate"] != System.DBNull.Value)
                            {
                                oData.SentDate = (DateTime)dr["SentDate"];
                            }
                            if (dr["ErrorMessage"] != System.DBNull.Value)
                            {
                                oData.ErrorMessage = (String)dr["ErrorMessage"];
                            }
                            if (dr["IntegrationID"] != System.DBNull.Value)
                            {
                                oData.IntegrationID = Convert.ToString(dr["IntegrationID"]);
                            }
                            if (dr["FaxNumber"] != System.DBNull.Value)
                            {
                                oData.FaxNumber = (String)dr["FaxNumber"];
                            }
                            if (dr["EmailAddress"] != System.DBNull.Value)
                            {
                                oData.Email = (String)dr["EmailAddress"];
                            }
                            if (dr["FaxNumberFrom"] != System.DBNull.Value)
                            {
                                oData.FaxNumberFrom = (String)dr["FaxNumberFrom"];
                            }
                            if (dr["EmailAddressFrom"] != System.DBNull.Value)
                            {
                                oData.EmailAddressFrom = (String)dr["EmailAddressFrom"];
                            }

                            // Uses the overload that opens its own connection, because oConn still
                            // has this reader open; this costs one extra connection and query per
                            // listed entry.
                            oData.FaxQueueSecondaryList = GetFaxQueueSecondary(oData.ID);

                            alData.Add(oData);
                        }
                        dr.Close();
                    }
                }

                oConn.Close();
                #endregion
            }

            return alData;
        }
        #endregion

        #region SaveClientToPayTerms

        /// <summary>
        /// Replaces the pay terms linked to ClientID with the IDs in alData, in the same order of
        /// steps as SaveClientToSalesRep. It collects the removed IDs, deletes the old links,
        /// inserts one ClientsToPayTerms row per entry, syncs to the ERP when configured and then
        /// updates the user's last server update.
        /// </summary>
        public override void SaveClientToPayTerms(Guid ClientID, NameGUIDList alData)
        {
            List<Guid> lDeleteIDs = new List<Guid>();

            SqlDataAdapter oClientsToSalesRepAdapter = null;
            DataSet ods = null;
            DataRow dr;

            using (var oConn = new System.Data.SqlClient.SqlConnection())
            {
                oConn.ConnectionString = sDataBaseLocation;
                oConn.Open();

                // Pay terms linked before the save and absent from the new list are read before
                // the links are removed, for the ERP removal message.
                using (var oExistingCmd = new SqlCommand("SELECT PayTermsID FROM ClientsToPayTerms where ClientID = @ClientID", oConn))
                {
                    oExistingCmd.Parameters.AddWithValue("@ClientID", ClientID);
                    using (SqlDataReader oReader = oExistingCmd.ExecuteReader())
                    {
                        while (oReader.Read())
                        {
                            // Parsing the column text back to a Guid lets it be compared with
                            // alData's IDs; a link that is still in alData is not reported as
                            // removed.
                            if (!alData.Contains(System.Guid.Parse(oReader["PayTermsID"].ToString())))
                            {
                                lDeleteIDs.Add(System.Guid.Parse(oReader["PayTermsID"].ToString()));
                            }
                        }
                    }
                }

                // Runs for an empty list too; in that case nothing is inserted, and when sync is
                // on every earlier pay term is reported as removed.
                DeleteClientToPayTerms(oConn, ClientID);

                if (alData.Count > 0)
                {
                    #region Saving Insert the new data

                    using (var oClientsToSalesRepCmd = new SqlCommand("SELECT * FROM ClientsToPayTerms where ClientID = @ClientID", oConn))
                    {
                        oClientsToSalesRepCmd.Parameters.AddWithValue("@ClientID", ClientID);

                        #region Save client to pay terms

                        oClientsToSalesRepCmd.CommandType = CommandType.Text;
                        oClientsToSalesRepCmd.CommandTimeout = CommandTimeOut;
                        oClientsToSalesRepAdapter = new SqlDataAdapter(oClientsToSalesRepCmd);

                        SqlCommandBuilder cmdBuilder = new SqlCommandBuilder(oClientsToSalesRepAdapter);

                        oClientsToSalesRepAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey;
                        ods = new DataSet();


                        // The Fill provides the schema and key for NewRow and for the INSERT the
                        // command builder generates.
                        oClientsToSalesRepAdapter.Fill(ods, "ClientsToPayTerms");


                        foreach (NameGUID of in alData)
                        {
                            dr = ods.Tables[0].NewRow();
                            dr["ClientID"] = ClientID;
                            dr["PayTermsID"] = of.ID;
                            ods.Tables[0].Rows.Add(dr);
                        }

                        // Sends one INSERT per entry in alData.
                        oClientsToSalesRepAdapter.Update(ods, "ClientsToPayTerms");



                        #endregion
                    }

                    #endregion
                }

                #region Integration Stuff

                // The sync receives the full new list and the removed IDs after the inserts have
                // been stored.
                if (AppConfig.DataSyncConfiguration.SyncClientDataToERP)
                {
                    SendClientsToPayTermsUpdate(ClientID, alData, lDeleteIDs);
                }

                #endregion

                // Reached only when every earlier step has succeeded.
                UpdateUsersLastServerUpdate(oConn);
                oConn.Close();
            }
        }
        #endregion

        #endregion

        #region Get Methods

        #region GetGroupName
        /// <summary>
        /// Returns the name of the user's group through a join of Users and Groups, or an empty
        /// string when the user is missing or the name is null. The lock on m_oLockObject makes a
        /// call on this instance wait for any other method holding the same lock.
        /// </summary>
        public override string GetGroupNameForUser(System.Guid UserID)
        {
            lock (m_oLockObject)
            {
                string sData = string.Empty;
                // Unlike the other methods, this one gets its connection from GetSqlConnection and
                // calls no Open here before running the command.
                using (var oConn = GetSqlConnection())
                {
                    using (var oCmd = new SqlCommand("Select Groups.GroupName from Users INNER JOIN Groups ON Users.GroupID = Groups.GroupID where userid = @UserID", oConn))
                    {
                        // The parameter is typed explicitly as uniqueidentifier instead of being
                        // inferred by AddWithValue.
                        var oParamUserID = new SqlParameter("@UserID", SqlDbType.UniqueIdentifier);
                        oParamUserID.Value = UserID;
                        oCmd.Parameters.Add(oParamUserID);

                        oCmd.CommandType = CommandType.Text;
                        // ExecuteScalar gives the first column of the first row, or null when
                        // there are no rows; if the join produced several rows, only one name
                        // would be returned.
                        object oResult = oCmd.ExecuteScalar();
                        if (oResult != null && oResult != System.DBNull.Value)
                        {
                            sData = oResult.ToString();
                        }
                    }
                }
                return sData;
                
            }
        }
        #endregion

        #region GetPKType
        /// <summary>
        /// Looks up the PK type for one version number within a configurator. It returns ProdLine
        /// when no version matches or pktype is null, and casts any stored integer to PKTypes
        /// without checking that it is a defined member.
        /// </summary>
        public override PKTypes GetPKType(Int32 PKVersion, System.Guid ConfiguratorID)
        {
            lock (m_oLockObject)
            {
                PKTypes iData = PKTypes.ProdLine;
                using (SqlConnection oConn = new SqlConnection())
                {
                    oConn.ConnectionString = sDataBaseLocation;
                    oConn.Open();
                    using (SqlCommand oCmd = new SqlCommand("Select pktype from versions where PKVersion = @PKVersion and ConfiguratorID = @ConfiguratorID", oConn))
                    {
                        oCmd.Parameters.AddWithValue("@PKVersion", PKVersion);
                        oCmd.Parameters.AddWithValue("@ConfiguratorID", ConfiguratorID);
                        oCmd.CommandType = CommandType.Text;
                        using (SqlDataReader dr = oCmd.ExecuteReader())
                        {
                            if (dr.Read() && dr.IsDBNull(0) == false)
                                iData = (PKTypes)dr.GetInt32(0);
                            dr.Close();

                            oConn.Close();
                        }
                    }
                }
                return iData;
            }
        }
        #endregion

        #region GetPKType
        /// <summary>
        /// The same lookup as the other overload, keyed by version ID instead, with the same
        /// ProdLine default.
        /// </summary>
        public override PKTypes GetPKType(System.Guid VersionID)
        {
            lock (m_oLockObject)
            {

                PKTypes iData = PKTypes.ProdLine;
                using (SqlConnection oConn = new SqlConnection())
                {
                    oConn.ConnectionString = sDataBaseLocation;
                    oConn.Open();
                    using (SqlCommand oCmd = new SqlCommand("Select pktype from versions where versionid = @VersionID", oConn))
                    {
                        oCmd.Parameters.AddWithValue("@VersionID", VersionID);
                        oCmd.CommandType = CommandType.Text;
                        using (SqlDataReader dr = oCmd.ExecuteReader())
                        {
                            if (dr.Read() && dr.IsDBNull(0) == false)
                                iData = (PKTypes)dr.GetInt32(0);
                            dr.Close();

                            oConn.Close();
                        }
                    }
                }
                return iData;
            }
        }
        #endregion

        #region Group Name
        /// <summary>
        /// This method will get the groupname for a passed GroupID
        /// </summary>
        /// <param name="GroupID"></param>
        /// <returns></returns>
        public override string GetGroupName(Guid GroupID)
        {

            // The lock makes a call on this instance wait for other methods holding m_oLockObject,
            // such as GetPKType and GetGroupNameForUser.
            lock (m_oLockObject)
            {
                string strGroupName = "";

                using (SqlConnection oConn = new SqlConnection())
                {
                    oConn.ConnectionString = sDataBaseLocation;
                    oConn.Open();
                    using (SqlCommand oCmd = new SqlCommand("Select groupname from groups where groupid = @GroupID", oConn))
                    {
                        SqlParameter GroupIDParam = new SqlParameter("@GroupID", System.Data.SqlDbType.UniqueIdentifier);
                        GroupIDParam.Value = GroupID;
                        oCmd.Parameters.Add(GroupIDParam);
                        oCmd.CommandType = CommandType.Text;
                        using (SqlDataReader dr = oCmd.ExecuteReader())
                        {
                            // A missing group gives an empty string; a group whose name is null
                            // makes GetString throw SqlNullValueException.
                            if (dr.Read())
                            {
                                strGroupName = dr.GetString(0);
                            }
                            dr.Close();

                            oConn.Close();
                        }
                    }
                }
                return strGroupName;

            }

        }

        #endregion

        #endregion
    }
}
