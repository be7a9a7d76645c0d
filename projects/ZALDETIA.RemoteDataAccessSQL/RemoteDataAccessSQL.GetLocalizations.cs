/*
 * Reads and writes assorted server records, mostly through stored procedures: localizations, quote
 * task appointments, sales reps, child quote numbers, terminal-server login flags, scan-complete
 * queue entries, deferred conversion flags, client-to-PK vendor client mappings and training
 * areas, groups and links. Most methods open their own connection from sDataBaseLocation or
 * GetSqlConnection and dispose it before returning. The private mapping helpers instead take the
 * caller's connection and open it only if it is closed. Deferred conversion data is loaded once
 * into m_lDeferredConversionData and reused by later calls. Training data comes either as a full
 * tree, queried level by level per parent, or one level at a time.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Data.SqlClient;
using System.Data;
using WeltaRia.WebCommon;
using TormeVex;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using TormeVex.Scheduling;


namespace ZALDETIA.RemoteDataAccessSQL
{
	public partial class RemoteDataAccessSQL : ZALDETIA.IDataAccess.ARemoteDataAccessSQL
	{
        #region Miscellaneous Methods

        /// <summary>
        /// Builds one FENMEROCulture per row of dbo.GetLocalizations. Column 0 is always read and must
        /// not be null. Columns 1 and 2 are optional.
        /// </summary>
        public override FENMEROCultureList GetLocalizations()
        {
            FENMEROCultureList lst = new FENMEROCultureList();

            // Get a connection, etc.
            using (SqlConnection connection = new SqlConnection(this.sDataBaseLocation))
            {
                connection.Open();
                using (SqlCommand command = new SqlCommand("dbo.GetLocalizations", connection))
                {
                    command.CommandType = CommandType.StoredProcedure;
                    command.CommandTimeout = CommandTimeOut;
                    // Execute command and Fill a dataSet
                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            // These defaults stand when the optional columns are NULL, so a row
                            // with only column 0 gives a non-Canadian culture with no company
                            // culture ID.
                            bool blnIsCanadian = false;
                            int? intCompanyCultureID = null;

                            if (!reader.IsDBNull(1))
                            {
                                // The column is read as an int and any nonzero value counts as
                                // true: 0 gives false, while 1 or 2 give true. GetInt32 does not
                                // convert, so a bit-typed column here would throw
                                // InvalidCastException.
                                blnIsCanadian = System.Convert.ToBoolean(reader.GetInt32(1));
                            }
                            if (!reader.IsDBNull(2))
                            {
                                intCompanyCultureID = reader.GetInt32(2);
                            }
                            // Column 0 is read with no null check, so a NULL there makes GetInt32
                            // throw and aborts the whole list.
                            lst.Add(new WeltaRia.WebCommon.FENMEROCulture(reader.GetInt32(0), blnIsCanadian, intCompanyCultureID));
                        }
                    }
                }
            }

            return lst;
        }

        /// <summary>
        /// Does the quote task have any scheduling appointments.
        /// </summary>
        /// <param name="taskID"></param>
        /// <returns></returns>
        public override bool QuoteTaskHasAppointments(int taskID)
        {
            // Stays false unless the procedure returns at least one row.
            bool retVal = false;

            // Get a connection, etc.
            using (SqlConnection connection = new SqlConnection(this.sDataBaseLocation))
            {
                connection.Open();
                SqlCommand cmd = new SqlCommand("dbo.QuoteTaskHasAppointments", connection)
                {
                    CommandType = CommandType.StoredProcedure,
                    CommandTimeout = CommandTimeOut,
                    Parameters =
                    {
                        { "@TaskID", SqlDbType.Int }
                    }
                };

                cmd.Parameters["@TaskID"].Value = taskID;

                // Execute command and Fill a dataSet
                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    // Only the presence of a row matters; its columns are never read, so an empty
                    // result means no appointments.
                    retVal = reader.Read();
                }
            }

            return retVal;
        }

        /// <summary>
        /// Retrieve the ID of the Sales Rep with the given code
        /// </summary>
        /// <param name="SalesRepCode"></param>
        /// <returns></returns>
        public override Guid GetSalesRepID(string SalesRepCode)
        {
            // Returned unchanged when no row comes back or SalesRepID is NULL, so callers must
            // treat Guid.Empty as "not found".
            Guid salesRepID = Guid.Empty;

            // Get a connection,command and Dataset
            using (SqlConnection connection = new SqlConnection())
            {
                connection.ConnectionString = this.sDataBaseLocation;
                // Open
                connection.Open();
                using (SqlCommand command = new SqlCommand("GetSalesRepID", connection))
                {
                    command.CommandType = CommandType.StoredProcedure;

                    // Properties
                    command.Parameters.AddWithValue("SalesRepCode", SalesRepCode);

                    using (SqlDataReader reader = command.ExecuteReader())
                    {

                        if (reader.Read())
                        {
                            if (reader["SalesRepID"] != DBNull.Value)
                            {
                                // Going through ToString lets this accept a uniqueidentifier
                                // column or text in Guid form. Any other text throws
                                // FormatException.
                                salesRepID = new Guid(reader["SalesRepID"].ToString());
                            }
                        }
                    }
                }
            }

            return salesRepID;
        }
    
        /// <summary>
        /// Looks up the sales rep linked to a user account with an inline parameterized query and
        /// reports the ID and name through out parameters.
        /// </summary>
        public void GetSalesRepInfoForUser(Guid UserID, out string SalesRepName, out Guid SalesRepID)
        {
            // The out values are set before the query so they hold Guid.Empty and an empty string
            // whenever no row matches or a column is NULL.
            SalesRepID = Guid.Empty;
            SalesRepName = string.Empty;

            using (SqlConnection conn = new SqlConnection(this.sDataBaseLocation))
            {
                using (SqlCommand cmd = new SqlCommand("SELECT SalesRepID, RepName FROM SalesRep WHERE UserID = @UserID", conn))
                {
                    cmd.Parameters.AddWithValue("@UserID", UserID);

                    conn.Open();
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        // Only the first matching row is used; any further reps tied to the same
                        // user are ignored.
                        if (reader.Read())
                        {
                            if (reader["SalesRepID"] != DBNull.Value)
                                SalesRepID = new Guid(reader["SalesRepID"].ToString());
                            if (reader["RepName"] != DBNull.Value)
                                SalesRepName = reader["RepName"].ToString();
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Collects the reader's column names as dictionary keys, so callers can test whether a
        /// column exists before indexing it. The bool value is always true.
        /// </summary>
        Dictionary<string, bool> GetColumnNamesFromDataReader(SqlDataReader reader)
        {
            Dictionary<string, bool> columns = new Dictionary<string, bool>();

            foreach (System.Data.DataRow col in reader.GetSchemaTable().Rows)
            {
                // The ContainsKey check keeps Add from throwing on a repeated name. For example, a
                // result with two columns named ID yields one key. Keys use the default comparer,
                // so "ID" and "Id" count as different names.
                if (col["ColumnName"] != null && col["ColumnName"] != DBNull.Value && !columns.ContainsKey((string)col["ColumnName"]))
                {
                    columns.Add((string)col["ColumnName"], true);
                }
            }

            return columns;
        }

        public override string GetNextChildQuoteNumber(Guid gQuoteID)
        {
            string sNewQuoteNumber = string.Empty;
            using (SqlConnection oConn = GetSqlConnection())  //establish the connection to the database
            {
                using (SqlCommand oCommand = new SqlCommand("dbo.GetNextChildQuoteNumber", oConn))  //initialize command object
                {
                    oCommand.CommandType = CommandType.StoredProcedure;
                    oCommand.Parameters.AddWithValue("@QuoteID", gQuoteID);
                    // ExecuteScalar returns the first column of the first row. Convert.ToString
                    // turns both a null (no rows) and DBNull into an empty string, so an empty
                    // return means no number was produced.
                    sNewQuoteNumber = System.Convert.ToString(oCommand.ExecuteScalar());
                }
            }
            return sNewQuoteNumber;
        }

		public override void UpdateTerminalServerLoginFlag(Guid userID, bool terminalLogin)
		{
            using (var oConn = GetSqlConnection())
            {
                // The flag is written into the SQL as the literal 1 or 0, which are the only two
                // values the expression can yield. Only UserID goes in as a parameter.
                string SQLUpdate = "UPDATE Users SET LastLoginTerminalServer = " + (terminalLogin ? 1 : 0).ToString() + " WHERE UserID = @UserID";

                SqlCommand oCommand = new SqlCommand(SQLUpdate, oConn);
                oCommand.CommandType = CommandType.Text;
                oCommand.Parameters.AddWithValue("@UserID", userID);
                oCommand.ExecuteNonQuery();
            }
		}
        public override DeferredConversionDataList GetDeferredConversionData()
        {
            // The cached list is returned as is, with no connection opened, once any earlier call
            // has loaded it.
            if (m_lDeferredConversionData != null)
            {
                return m_lDeferredConversionData;
            }
            else
            {
                using (var oConn = GetSqlConnection())
                { 
                    return GetDeferredConversionData(oConn); 
                }
            }
        }

        /// <summary>
        /// Takes an existing connection so the load can run on one the caller already has open. It
        /// fills the same cache field as the public overload.
        /// </summary>
        internal DeferredConversionDataList GetDeferredConversionData(SqlConnection oConnection)
        {
            if (m_lDeferredConversionData == null)
            {
                DeferredConversionDataList lstList = new DeferredConversionDataList();
                using (SqlCommand oCommand = new SqlCommand("GetDeferredConversionData", oConnection))
                {
                    oCommand.CommandType = CommandType.StoredProcedure;
                    using (SqlDataReader oReader = oCommand.ExecuteReader())
                    {
                        while (oReader.Read())
                        {
                            lstList.Add(new DeferredConversionData
                            {
                                ID = System.Convert.ToInt32(oReader["ID"]),
                                Name = oReader["Name"].ToString(),
                                Completed = System.Convert.ToBoolean(oReader["Completed"])
                            });
                        }
                    }
                }
                // The cache is set only after every row is read. If reading fails partway, the
                // field stays null and the next call queries again.
                m_lDeferredConversionData = lstList;
            }
            return m_lDeferredConversionData;
        }

        /// <summary>
        /// Returns a new list holding the cached entries. Adding to or removing from the result
        /// leaves the cached list unchanged.
        /// </summary>
        public DeferredConversionDataList GetDeferredConversionDataList()
        {
            DeferredConversionDataList lstList = new DeferredConversionDataList();
            foreach (DeferredConversionData data in GetDeferredConversionData())
            {
                lstList.Add(data);
            }
            return lstList;
        }

        public override void ScanQuoteAsComplete(
            Guid quoteID,
            Guid machineID,
            Guid userID,
            ScheduledStatus manufacturingStatus
        )
        {
            using (var oConn = GetSqlConnection())
            {
                using (SqlCommand oCommand = new SqlCommand("AddScanCompleteToQueue", oConn))
                {
                    oCommand.CommandTimeout = CommandTimeOut;
                    oCommand.CommandType = CommandType.StoredProcedure;
                    oCommand.Parameters.AddWithValue("@UserID", userID);
                    oCommand.Parameters.AddWithValue("@MachineID", machineID);
                    // The enum is converted to a byte. A status value below 0 or above 255 makes
                    // Convert.ToByte throw OverflowException before anything is sent.
                    oCommand.Parameters.AddWithValue("@ManufacturingStatus", Convert.ToByte(manufacturingStatus));
                    oCommand.Parameters.AddWithValue("@QuoteID", quoteID);
                    // Work order number and shipment ID are sent as SQL NULL, and child assemblies
                    // are always flagged for update with 1.
                    oCommand.Parameters.AddWithValue("@WorkOrderNumber", DBNull.Value);
                    oCommand.Parameters.AddWithValue("@UpdateChildAssemblies", 1);
                    oCommand.Parameters.AddWithValue("@ShipmentID", DBNull.Value);
                    oCommand.ExecuteNonQuery();
                }
            }
        }

        public override bool ActivePKVendorsExist(bool OnlyUsingClientDB)
        {
            // A null list and an empty list both count as no active vendors.
            PKVendorList lstVendors = GetActivePKVendors(OnlyUsingClientDB);
            return (lstVendors != null && lstVendors.Count > 0);
        }

        /// <summary>
        /// For each stored mapping of this client to a PK vendor client, it fetches the vendor-side
        /// client name from that vendor's data access and the ship address mappings. Each entry
        /// that comes back is added to a list keyed by ClientID.
        /// </summary>
        public override ClientToPKVendorClientDataList GetClientToPKVendorClientData(Guid ClientID)
        {
            RemoteDataAccessSQL remSql = null;
            ClientToPKVendorClientData o = null;
            ClientToPKVendorClientDataList lstReturn = new ClientToPKVendorClientDataList(ClientID);
            using (SqlConnection oConn = new SqlConnection(this.sDataBaseLocation))
            {
                oConn.Open();
                // A second connection is opened because oConn is busy with the open reader below.
                // The per-row address query can't run on a connection with an active reader unless
                // multiple active result sets are enabled.
                using (SqlConnection oConn1 = new SqlConnection(this.sDataBaseLocation))
                {
                    oConn1.Open();
                    using (SqlCommand oCommand = new SqlCommand("GetClientToPKVendorClients", oConn))
                    {
                        oCommand.CommandType = CommandType.StoredProcedure;
                        oCommand.Parameters.AddWithValue("@ClientID", ClientID);
                        using (SqlDataReader oReader = oCommand.ExecuteReader())
                        {
                            while (oReader.Read())
                            {
                                o = new ClientToPKVendorClientData();
                                // The direct cast throws if PKVendorID is NULL or not an int
                                // column, and the Guid parse throws on a NULL or malformed vendor
                                // client ID.
                                o.PKVendorID = (int)oReader["PKVendorID"];
                                o.PKVendorClientID = new Guid(oReader["PKVendorClientID"].ToString());

                                // When no data access exists for the vendor, the name stays unset
                                // and falls through to the placeholder below.
                                remSql = (RemoteDataAccessSQL)GetPKVendorDataAccess(o.PKVendorID);
                                if (remSql != null)
                                {
                                    o.PKVendorClientName = remSql.GetClientName(o.PKVendorClientID);
                                }
                                if (string.IsNullOrEmpty(o.PKVendorClientName))
                                {
                                    // An empty or missing vendor-side name is shown with this
                                    // placeholder, since the mapping may point at a client the
                                    // vendor no longer has.
                                    o.PKVendorClientName = "*** Deleted ***";
                                }
                                // Runs on oConn1 while oReader still holds oConn.
                                o.ClientAddressToPKVendorClientAddresses = GetClientAddressToPKVendorClientAddress(oConn1, ClientID, o.PKVendorID, o.PKVendorClientID);
                                lstReturn.Add(o);
                            }
                        }
                    }
                }
            }
            return lstReturn;
        }
        
        /// <summary>
        /// Joins the client's local ship address mappings for one vendor with the address names
        /// held in that vendor's own database. A mapping whose vendor address isn't found is
        /// labelled as deleted.
        /// </summary>
        private ClientAddressToPKVendorClientAddressList GetClientAddressToPKVendorClientAddress(SqlConnection oConn, Guid ClientID, int PKVendorID, Guid PKVendorClientID)
        {
            SqlCommand oCommand = null;
            RemoteDataAccessSQL remotePrmDbAccess = null;
            ClientAddressToPKVendorClientAddress o = null;
            ClientAddressToPKVendorClientAddressList lstReturn = new ClientAddressToPKVendorClientAddressList();
            DataSet dsAddresses = null;
            Dictionary<Guid, string> dictNames = new Dictionary<Guid, string>();

            // If the vendor has no data access, dictNames stays empty and every mapping below gets
            // the deleted label.
            remotePrmDbAccess = (RemoteDataAccessSQL)GetPKVendorDataAccess(PKVendorID);
            if (remotePrmDbAccess != null)
            {
                dsAddresses = remotePrmDbAccess.GetClientAddressList(PKVendorClientID);
                if (dsAddresses.Tables != null && dsAddresses.Tables.Count > 0)
                {
                    foreach (DataRow drAddress in dsAddresses.Tables[0].Rows)
                    {
                        // Add throws ArgumentException if the vendor's address list holds the same
                        // ID twice. A NULL Name is stored as an empty string.
                        dictNames.Add((Guid)drAddress["ID"], (drAddress.IsNull("Name") ? string.Empty : drAddress["Name"].ToString()));
                    }
                }
            }
            try
            {
                // The connection is opened only when closed, so a caller's already open connection
                // is reused as is.
                if (oConn.State == ConnectionState.Closed)
                {
                    oConn.Open();
                }

                oCommand = new SqlCommand("GetClientsShipAddressesToPKVendorClientsShipAddresses", oConn);
                oCommand.CommandType = CommandType.StoredProcedure;
                oCommand.Parameters.AddWithValue("@ClientID", ClientID);
                oCommand.Parameters.AddWithValue("@PKVendorID", PKVendorID);
                using (SqlDataReader oDataReader = oCommand.ExecuteReader())
                {
                    while (oDataReader.Read())
                    {
                        o = new ClientAddressToPKVendorClientAddress();
                        o.ShipAddressID = (Guid)oDataReader["ClientShipAddressID"];
                        o.ShipAddressName = oDataReader["Name"].ToString();
                        o.PKVendorShipAddressID = (Guid)oDataReader["PKVendorClientShipAddressID"];

                        // Looks the name up by vendor ship address ID. For example, if the vendor
                        // list has addresses A and B, a mapping to C is labelled "*** DELETED
                        // ***".
                        if (dictNames.ContainsKey(o.PKVendorShipAddressID))
                        {
                            o.PKVendorShipAddressName = dictNames[o.PKVendorShipAddressID];
                        }
                        else
                        {
                            // This placeholder is upper case, unlike the "*** Deleted ***" used
                            // for client names.
                            o.PKVendorShipAddressName = "*** DELETED ***";
                        }
                        lstReturn.Add(o);
                    }
                }
            }
            finally
            {
                // Runs even if the query throws, so the command is disposed on every path. The
                // reader is already closed by its using block.
                DisposeCommand(oCommand);
            }
            return lstReturn;
        }

        /// <summary>
        /// Replaces every stored mapping for list.ClientID with the contents of the list. A null
        /// list leaves the database untouched.
        /// </summary>
        public override void SaveClientToPKVendorClientDataList(ClientToPKVendorClientDataList list)
        {
            if (list == null)
            {
                return;
            }

            using (SqlConnection oConn = new SqlConnection(this.sDataBaseLocation))
            {
                oConn.Open();
                // Both delete calls run before any insert, so mappings left out of the list are
                // removed. Each command commits on its own, so an exception during the inserts
                // leaves the deletes and the earlier inserts in place.
                DeleteClientsToPKVendorClients(oConn, list.ClientID);
                DeleteClientsShipAddressesToPKVendorClientsShipAddresses(oConn, list.ClientID);

                foreach (ClientToPKVendorClientData data in list)
                {
                    // Ship address mappings are written only for a client mapping that was
                    // actually inserted. A null entry or one with empty IDs is skipped along with
                    // its addresses.
                    if (AddClientsToPKVendorClients(oConn, data, list.ClientID))
                    {
                        foreach (ClientAddressToPKVendorClientAddress data2 in data.ClientAddressToPKVendorClientAddresses)
                        {
                            AddClientsShipAddressesToPKVendorClientsShipAddresses(oConn, data2, data.PKVendorID);
                        }
                    }
                }
            }
        }

        private bool AddClientsToPKVendorClients(SqlConnection oConn, ClientToPKVendorClientData oRecord, Guid ClientID)
        {
            // Returning false here is the only way the caller learns the row was skipped. Database
            // errors propagate as exceptions instead.
            if (oRecord == null || oRecord.HasEmptyIDs())
            {
                return false;
            }

            SqlCommand oCommand = null;
            try
            {
                if (oConn.State == ConnectionState.Closed)
                {
                    oConn.Open();
                }
                oCommand = new SqlCommand("AddClientsToPKVendorClients", oConn);
                oCommand.CommandType = CommandType.StoredProcedure;
                oCommand.Parameters.AddWithValue("@ClientID", ClientID);
                oCommand.Parameters.AddWithValue("@PKVendorID", oRecord.PKVendorID);
                oCommand.Parameters.AddWithValue("@PKVendorClientID", oRecord.PKVendorClientID);
                oCommand.ExecuteNonQuery();
            }
            finally
            {
                DisposeCommand(oCommand);
            }
            return true;
        }

        /// <summary>
        /// Returns true in every case that completes; a failure surfaces only as an exception.
        /// </summary>
        private bool DeleteClientsToPKVendorClients(SqlConnection oConn, Guid ClientID)
        {
            SqlCommand oCommand = null;
            try
            {
                if (oConn.State == ConnectionState.Closed)
                {
                    oConn.Open();
                }
                oCommand = new SqlCommand("DeleteClientsToPKVendorClients", oConn);
                oCommand.CommandType = CommandType.StoredProcedure;
                oCommand.Parameters.AddWithValue("@ClientID", ClientID);
                oCommand.ExecuteNonQuery();
            }
            finally
            {
                DisposeCommand(oCommand);
            }
            return true;
        }

        private bool AddClientsShipAddressesToPKVendorClientsShipAddresses(SqlConnection oConn, ClientAddressToPKVendorClientAddress oRecord, int PKVendorID)
        {
            // A null address entry is skipped without error.
            if (oRecord == null)
            {
                return false;
            }

            SqlCommand oCommand = null;
            try
            {
                if (oConn.State == ConnectionState.Closed)
                {
                    oConn.Open();
                }
                oCommand = new SqlCommand("AddClientsShipAddressesToPKVendorClientsShipAddresses", oConn);
                oCommand.CommandType = CommandType.StoredProcedure;
                oCommand.Parameters.AddWithValue("@ClientShipAddressID", oRecord.ShipAddressID);
                oCommand.Parameters.AddWithValue("@PKVendorID", PKVendorID);
                oCommand.Parameters.AddWithValue("@PKVendorClientShipAddressID", oRecord.PKVendorShipAddressID);
                oCommand.ExecuteNonQuery();
            }
            finally
            {
                DisposeCommand(oCommand);
            }
            return true;
        }

        private bool DeleteClientsShipAddressesToPKVendorClientsShipAddresses(SqlConnection oConn, Guid ClientID)
        {
            SqlCommand oCommand = null;
            try
            {
                if (oConn.State == ConnectionState.Closed)
                {
                    oConn.Open();
                }
                oCommand = new SqlCommand("DeleteClientsShipAddressesToPKVendorClientsShipAddresses", oConn);
                oCommand.CommandType = CommandType.StoredProcedure;
                oCommand.Parameters.AddWithValue("@ClientID", ClientID);
                oCommand.ExecuteNonQuery();
            }
            finally
            {
                DisposeCommand(oCommand);
            }
            return true;
        }

        /// <summary>
        /// Disposes a command that may never have been created. The finally blocks call it even
        /// when an exception occurred before the command was assigned.
        /// </summary>
        private void DisposeCommand(SqlCommand oCommand)
        {
            if (oCommand != null)
            {
                oCommand.Dispose();
                oCommand = null;
            }
        }

        /// <summary>
        /// Returns a list of training areas.  Each Training Area will have child training groups,
        /// and child links.  All sort orders and Training Statuses (Active, Draft, Disabled) will take into account
        /// the base records and custom records.
        /// </summary>
        /// <returns>TrainingAreaList</returns>
        public override TrainingAreaList GetTrainingDataCombined()
		{
            // Builds the full area, group and link tree through the private combined readers.
            return GetTrainingAreasCombined();
		}

        /// <summary>
        /// Returns a list of training areas.  Each returned training area will have child training groups,
        /// and child links.  All sort orders and TrainingStatuses (Active, Draft, Disabled) will take into account
        /// the base records and custom records.
        /// </summary>
        /// <returns>List of training areas combined with local custom data.</returns>
        private TrainingAreaList GetTrainingAreasCombined()
        {
            TrainingAreaList areas = new TrainingAreaList();
            using (SqlConnection con = GetSqlConnection())
            {
                using (SqlCommand cmd = new SqlCommand("GetTrainingAreasCombined", con))
                {
                    cmd.CommandTimeout = CommandTimeOut;
                    cmd.CommandType = CommandType.StoredProcedure;
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            // Custom columns take precedence over base columns for name, sort
                            // order and status. For example, Name "Setup" with CustomName "Shop
                            // setup" gives "Shop setup", and if both are NULL the property keeps
                            // its default.
                            TrainingArea area = new TrainingArea();
                            if (reader["AreaID"] != DBNull.Value)
                            {
                                area.AreaID = Convert.ToInt32(reader["AreaID"]);
                            }
                            if (reader["CustomAreaID"] != DBNull.Value)
                            {
                                area.CustomAreaID = Convert.ToInt32(reader["CustomAreaID"]);
                            }
                            if (reader["CustomName"] != DBNull.Value)
                            {
                                area.Name = Convert.ToString(reader["CustomName"]);
                            }
                            else if (reader["Name"] != DBNull.Value)
                            {
                                area.Name = Convert.ToString(reader["Name"]);
                            }
                            // The code reverses the usual order: the base Code wins, and
                            // CustomCode is used only when Code is NULL.
                            if (reader["Code"] != DBNull.Value)
                            {
                                area.Code = Convert.ToString(reader["Code"]);
                            }
                            else if (reader["CustomCode"] != DBNull.Value)
                            {
                                area.Code = Convert.ToString(reader["CustomCode"]);
                            }
                            if (reader["CustomSortOrder"] != DBNull.Value)
                            {
                                area.SortOrder = Convert.ToInt32(reader["CustomSortOrder"]);
                            }
                            else if (reader["SortOrder"] != DBNull.Value)
                            {
                                area.SortOrder = Convert.ToInt32(reader["SortOrder"]);
                            }
                            if (reader["CustomStatus"] != DBNull.Value)
                            {
                                // The integer is cast to TrainingStatus without a range check, so
                                // a number with no matching member is kept as that number.
                                area.Status = (TrainingStatus) Convert.ToInt32(reader["CustomStatus"]);
                            }
                            else if (reader["Status"] != DBNull.Value)
                            {
                                area.Status = (TrainingStatus) Convert.ToInt32(reader["Status"]);
                            }
                            // One more query runs per area while this reader is still open. Three
                            // areas with four groups each cost 1 + 3 + 12 = 16 procedure calls in
                            // all.
                            area.Groups = GetTrainingGroupsCombined(area);
                            areas.Add(area);
                        }
                    }
                }
            }
            return areas;
        }

        /// <summary>
        /// Returns a list of training groups combined with local custom data where applicable.  Each
        /// returned training group will have child links.  Returned sorting and TrainingStatus will take
        /// into account the local custom data.
        /// </summary>
        /// <param name="Area">Parent training area</param>
        /// <returns>List of training groups combined with local custom data.</returns>
        private TrainingGroupList GetTrainingGroupsCombined(TrainingArea Area)
        {
            TrainingGroupList TrainingGroups = new TrainingGroupList();
            // A fresh connection is needed here because the area query's reader is still open on
            // its own connection. The same holds one level down for links.
            using (SqlConnection con = GetSqlConnection())
            {
                using (SqlCommand cmd = new SqlCommand("GetTrainingGroupsCombined", con))
                {
                    cmd.CommandTimeout = CommandTimeOut;
                    cmd.CommandType = CommandType.StoredProcedure;
                    // The standard AreaID is preferred when positive; CustomAreaID is sent only
                    // otherwise. If neither is positive, or Area is null, the procedure runs with
                    // no parameter at all.
                    if ((Area != null) && (Area.AreaID > 0))
                    {
                        cmd.Parameters.AddWithValue("@AreaID", Area.AreaID);
                    }
                    else if ((Area != null) && (Area.CustomAreaID > 0))
                    {
                        cmd.Parameters.AddWithValue("@CustomAreaID", Area.CustomAreaID);
                    }
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            TrainingGroup group = new TrainingGroup();
                            if (reader["GroupID"] != DBNull.Value)
                            {
                                group.GroupID = Convert.ToInt32(reader["GroupID"]);
                            }
                            if (reader["CustomGroupID"] != DBNull.Value)
                            {
                                group.CustomGroupID = Convert.ToInt32(reader["CustomGroupID"]);
                            }
                            if (reader["CustomName"] != DBNull.Value)
                            {
                                group.Name = Convert.ToString(reader["CustomName"]);
                            }
                            else if (reader["Name"] != DBNull.Value)
                            {
                                group.Name = Convert.ToString(reader["Name"]);
                            }
                            if (reader["CustomSortOrder"] != DBNull.Value)
                            {
                                group.SortOrder = Convert.ToInt32(reader["CustomSortOrder"]);
                            }
                            else if (reader["SortOrder"] != DBNull.Value)
                            {
                                group.SortOrder = Convert.ToInt32(reader["SortOrder"]);
                            }
                            if (reader["CustomStatus"] != DBNull.Value)
                            {
                                group.Status = (TrainingStatus) Convert.ToInt32(reader["CustomStatus"]);
                            }
                            else if (reader["Status"] != DBNull.Value)
                            {
                                group.Status = (TrainingStatus) Convert.ToInt32(reader["Status"]);
                            }
                            // Each group triggers its own link query, again on a separate
                            // connection.
                            group.Links = GetTrainingLinksCombined(group);
                            TrainingGroups.Add(group);
                        }
                    }
                }
            }
            return TrainingGroups;
        }

        /// <summary>
        /// Returns a list of training links combined with local custom data where applicable.
        /// </summary>
        /// <param name="Group">Parent training group</param>
        /// <returns>List of training links combined with local custom data.</returns>
        private TrainingLinkList GetTrainingLinksCombined(TrainingGroup Group)
        {
            TrainingLinkList TrainingLinks = new TrainingLinkList();
            using (SqlConnection con = GetSqlConnection())
            {
                using (SqlCommand cmd = new SqlCommand("GetTrainingLinksCombined", con))
                {
                    cmd.CommandTimeout = CommandTimeOut;
                    cmd.CommandType = CommandType.StoredProcedure;
                    // Same choice as for groups: GroupID first, then CustomGroupID, else no
                    // parameter.
                    if ((Group != null) && (Group.GroupID > 0))
                    {
                        cmd.Parameters.AddWithValue("@GroupID", Group.GroupID);
                    }
                    else if ((Group != null) && (Group.CustomGroupID > 0))
                    {
                        cmd.Parameters.AddWithValue("@CustomGroupID", Group.CustomGroupID);
                    }
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            TrainingLink link = new TrainingLink();
                            if (reader["LinkID"] != DBNull.Value)
                            {
                                link.LinkID = Convert.ToInt32(reader["LinkID"]);
                            }
                            if (reader["CustomLinkID"] != DBNull.Value)
                            {
                                link.CustomLinkID = Convert.ToInt32(reader["CustomLinkID"]);
                            }
                            if (reader["CustomName"] != DBNull.Value)
                            {
                                link.Name = Convert.ToString(reader["CustomName"]);
                            }
                            else if (reader["Name"] != DBNull.Value)
                            {
                                link.Name = Convert.ToString(reader["Name"]);
                            }
                            // A custom link address overrides the base one, just as a custom name
                            // overrides the base name.
                            if (reader["CustomLink"] != DBNull.Value)
                            {
                                link.Link = Convert.ToString(reader["CustomLink"]);
                            }
                            else if (reader["Link"] != DBNull.Value)
                            {
                                link.Link = Convert.ToString(reader["Link"]);
                            }
                            if (reader["CustomSortOrder"] != DBNull.Value)
                            {
                                link.SortOrder = Convert.ToInt32(reader["CustomSortOrder"]);
                            }
                            else if (reader["SortOrder"] != DBNull.Value)
                            {
                                link.SortOrder = Convert.ToInt32(reader["SortOrder"]);
                            }
                            if (reader["CustomStatus"] != DBNull.Value)
                            {
                                link.Status = (TrainingStatus) Convert.ToInt32(reader["CustomStatus"]);
                            }
                            else if (reader["Status"] != DBNull.Value)
                            {
                                link.Status = (TrainingStatus) Convert.ToInt32(reader["Status"]);
                            }
                            TrainingLinks.Add(link);
                        }
                    }
                }
            }
            return TrainingLinks;
        }

        /// <summary>
        /// Reads the areas through the same procedure as the combined tree but loads no groups. Row
        /// values are applied by the area's own SetStandardData and SetCustomData.
        /// </summary>
        public override TrainingAreaList GetTrainingAreas()
        {
            TrainingAreaList areas = new TrainingAreaList();
            using (SqlConnection con = GetSqlConnection())
            {
                using (SqlCommand cmd = new SqlCommand("GetTrainingAreasCombined", con))
                {
                    cmd.CommandTimeout = CommandTimeOut;
                    cmd.CommandType = CommandType.StoredProcedure;
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            TrainingArea area = new TrainingArea();
                            area.SetStandardData(reader);
                            // Custom data is applied only to rows that carry a custom area ID.
                            // Rows without one keep only what SetStandardData set.
                            if (reader["CustomAreaID"] != DBNull.Value)
                            {
                                area.CustomAreaID = Convert.ToInt32(reader["CustomAreaID"]);
                                area.SetCustomData(reader);
                            }
                            areas.Add(area);
                        }
                    }
                }
            }
            return areas;
        }

        public override TrainingGroupList GetTrainingGroups(int AreaID, int CustomAreaID)
        {
            TrainingGroupList TrainingGroups = new TrainingGroupList();
            using (SqlConnection con = GetSqlConnection())
            {
                using (SqlCommand cmd = new SqlCommand("GetTrainingGroupsCombined", con))
                {
                    cmd.CommandTimeout = CommandTimeOut;
                    cmd.CommandType = CommandType.StoredProcedure;
                    // A positive AreaID wins over CustomAreaID. When both are zero or negative, no
                    // parameter is sent.
                    if (AreaID > 0)
                    {
                        cmd.Parameters.AddWithValue("@AreaID", AreaID);
                    }
                    else if (CustomAreaID > 0)
                    {
                        cmd.Parameters.AddWithValue("@CustomAreaID", CustomAreaID);
                    }
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            TrainingGroup group = new TrainingGroup();
                            group.SetStandardData(reader);
                            // As with areas, SetCustomData runs only for rows with a
                            // CustomGroupID.
                            if (reader["CustomGroupID"] != DBNull.Value)
                            {
                                group.CustomGroupID = Convert.ToInt32(reader["CustomGroupID"]);
                                group.SetCustomData(reader);
                            }
                            TrainingGroups.Add(group);
                        }
                    }
                }
            }
            return TrainingGroups;
        }

        public override TrainingLinkList GetTrainingLinks(int GroupID, int CustomGroupID)
        {
            TrainingLinkList TrainingLinks = new TrainingLinkList();
            using (SqlConnection con = GetSqlConnection())
            {
                using (SqlCommand cmd = new SqlCommand("GetTrainingLinksCombined", con))
                {
                    cmd.CommandTimeout = CommandTimeOut;
                    cmd.CommandType = CommandType.StoredProcedure;
                    // A positive GroupID wins over CustomGroupID. When both are zero or negative,
                    // no parameter is sent.
                    if (GroupID > 0)
                    {
                        cmd.Parameters.AddWithValue("@GroupID", GroupID);
                    }
                    else if (CustomGroupID > 0)
                    {
                        cmd.Parameters.AddWithValue("@CustomGroupID", CustomGroupID);
                    }
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            TrainingLink link = new TrainingLink();
                            link.SetStandardData(reader);
                            // SetCustomData runs only for rows with a CustomLinkID, after the
                            // standard values are set.
                            if (reader["CustomLinkID"] != DBNull.Value)
                            {
                                link.CustomLinkID = Convert.ToInt32(reader["CustomLinkID"]);
                                link.SetCustomData(reader);
                            }
                            TrainingLinks.Add(link);
                        }
                    }
                }
            }
            return TrainingLinks;
        }

        #endregion
    }
}
