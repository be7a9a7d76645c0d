/*
 * Reads and writes rows for a SQL Server data layer. It copies client ship and bill fields into a
 * DataRow, lists the top-level line items of a quote, reads and sets the server auto-process flag,
 * and loads, counts, saves and deletes messages of the day together with their brand and
 * application link tables. It also answers deferred-conversion and snapshot-isolation checks and
 * reads a ship address's delivery-day flags. Every query opens its own connection from
 * sDataBaseLocation or GetSqlConnection. The message methods serialize on the shared
 * m_oLockObject; because C# locks are reentrant, they can call each other while holding it. Saving
 * a message writes its row first, then deletes and re-inserts its links.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Text;
using TormeVex;
using TormeVex.MessageOfTheDay;
using ZALDETIA.IDataAccess;

#pragma warning disable 1591

namespace ZALDETIA.RemoteDataAccessSQL
{
    public partial class RemoteDataAccessSQL : ARemoteDataAccessSQL
    {
        #region Private Functions To Set Client Properties
        /// <summary>To Fill Client Row from ClientsStruct object</summary>
        private void FillClientRow(ref DataRow myDataRow, ClientsStruct oCD)
        {
            #region ClientsShipAddress

            // Each string field is read through Length, so a null field would throw before
            // anything is written. An empty string goes into the row as null rather than "". Only
            // the row is changed here: nothing is sent to the database, so saving the row is left
            // to whoever owns its table.
            if (oCD.ShipName.Length == 0)
                myDataRow["ShipName"] = null;
            else
                myDataRow["ShipName"] = oCD.ShipName;

            if (oCD.ShipAddr1.Length == 0)
                myDataRow["ShipAddr1"] = null;
            else
                myDataRow["ShipAddr1"] = oCD.ShipAddr1;

            if (oCD.ShipAddr2.Length == 0)
                myDataRow["ShipAddr2"] = null;
            else
                myDataRow["ShipAddr2"] = oCD.ShipAddr2;

            if (oCD.ShipCity.Length == 0)
                myDataRow["ShipCity"] = null;
            else
                myDataRow["ShipCity"] = oCD.ShipCity;

            if (oCD.ShipState.Length == 0)
                myDataRow["ShipState"] = null;
            else
                myDataRow["ShipState"] = oCD.ShipState;

            if (oCD.ShipZip.Length == 0)
                myDataRow["ShipZip"] = null;
            else
                myDataRow["ShipZip"] = oCD.ShipZip;

            if (oCD.ShipPhone.Length == 0)
                myDataRow["ShipPhone"] = null;
            else
                myDataRow["ShipPhone"] = oCD.ShipPhone;

            if (oCD.ShipFax.Length == 0)
                myDataRow["ShipFax"] = null;
            else
                myDataRow["ShipFax"] = oCD.ShipFax;

            // The discount is the one numeric field here. A value of 0 is written as null, so a
            // discount of exactly zero and an unset discount read back the same. Any other value,
            // negative included, is stored as given.
            if (oCD.ShipDiscount == 0)
                myDataRow["ShipDiscount"] = null;
            else
                myDataRow["ShipDiscount"] = oCD.ShipDiscount;

            if (oCD.ShipPaymentTerm.Length == 0)
                myDataRow["ShipPaymentTerm"] = null;
            else
                myDataRow["ShipPaymentTerm"] = oCD.ShipPaymentTerm;

            #endregion

            #region ClientsBillAddresses

            // The bill address follows the same empty-to-null rule as the ship address, field for
            // field, but has no discount or payment-term column.
            if (oCD.BillName.Length == 0)
                myDataRow["BillName"] = null;
            else
                myDataRow["BillName"] = oCD.BillName;

            if (oCD.BillAddr1.Length == 0)
                myDataRow["BillAddr1"] = null;
            else
                myDataRow["BillAddr1"] = oCD.BillAddr1;

            if (oCD.BillAddr2.Length == 0)
                myDataRow["BillAddr2"] = null;
            else
                myDataRow["BillAddr2"] = oCD.BillAddr2;

            if (oCD.BillCity.Length == 0)
                myDataRow["BillCity"] = null;
            else
                myDataRow["BillCity"] = oCD.BillCity;

            if (oCD.BillState.Length == 0)
                myDataRow["BillState"] = null;
            else
                myDataRow["BillState"] = oCD.BillState;

            if (oCD.BillZip.Length == 0)
                myDataRow["BillZip"] = null;
            else
                myDataRow["BillZip"] = oCD.BillZip;

            if (oCD.BillPhone.Length == 0)
                myDataRow["BillPhone"] = null;
            else
                myDataRow["BillPhone"] = oCD.BillPhone;

            if (oCD.BillFax.Length == 0)
                myDataRow["BillFax"] = null;
            else
                myDataRow["BillFax"] = oCD.BillFax;

            #endregion
        }
        #endregion
        #region Public Functions

        /// <summary>
        /// Returns the IDs of the quote's top-level line items only, those whose
        /// ParentLineItemMasterID is null, in LineNumber order. A quote with none gives an empty
        /// list, never null. Unlike the message methods, it takes no lock.
        /// </summary>
        public override List<Guid> GetAllLineItemMasterIDs(Guid QuoteID)
        {
            var lLineItemMasterIDs = new List<Guid>();
            using (SqlConnection myConnection = new SqlConnection())
            {
                myConnection.ConnectionString = sDataBaseLocation;
                myConnection.Open();
                using (SqlCommand pplusCommand = new SqlCommand(
                    "select LineItemMasterID from LineItemMaster where QuoteID = @QuoteID and ParentLineItemMasterID is null order by lineitemmaster.LineNumber",
                    myConnection))
                {
                    var param = new SqlParameter("@QuoteID", SqlDbType.UniqueIdentifier);
                    param.Value = QuoteID;
                    pplusCommand.Parameters.Add(param);
                    pplusCommand.CommandType = CommandType.Text;
                    pplusCommand.CommandTimeout = CommandTimeOut;

                    using (SqlDataReader myReader = pplusCommand.ExecuteReader())
                    {
                        while (myReader.Read())
                        {
                            // The value is unboxed straight to Guid, so the column must hold
                            // non-null uniqueidentifier values; a DBNull here would throw an
                            // InvalidCastException.
                            lLineItemMasterIDs.Add((Guid)myReader["LineItemMasterID"]);
                        }
                    }
                }
            }
            return lLineItemMasterIDs;
        }
        /// <summary>
        /// Writes the flag into AutoProcess on every row of ServerProcessing, since the update has
        /// no WHERE clause; with an empty table nothing changes and no error is raised. The int
        /// becomes SQL text directly, for example 0 gives "update ServerProcessing set AutoProcess
        /// = 0".
        /// </summary>
        public override void SaveAutoProcessFlag(int ProcessFlag)
        {
            lock (m_oLockObject)
            {
                using (SqlConnection myConnection = new SqlConnection())
                {
                    myConnection.ConnectionString = sDataBaseLocation;
                    myConnection.Open();

                    using (SqlCommand pplusCommand =
                           new SqlCommand("update ServerProcessing set AutoProcess = " + ProcessFlag.ToString(),
                               myConnection))
                    {
                        pplusCommand.CommandTimeout = CommandTimeOut;
                        pplusCommand.ExecuteNonQuery();
                    }
                }
            }
        }

        /// <summary>
        /// Reads AutoProcess from ServerProcessing and returns 1 when the table has no rows. With
        /// several rows, every one is read and the last one wins, so rows holding 0 then 1 give 1.
        /// </summary>
        public override int GetAutoProcessStatus()
        {
            lock (m_oLockObject)
            {
                int returnVal = 1;
                using (SqlConnection myConnection = new SqlConnection())
                {
                    myConnection.ConnectionString = sDataBaseLocation;
                    myConnection.Open();

                    using (SqlCommand myCommand = new SqlCommand("select AutoProcess from ServerProcessing", myConnection))
                    {
                        myCommand.CommandType = CommandType.Text;
                        myCommand.CommandTimeout = CommandTimeOut;
                        using (SqlDataReader myReader = myCommand.ExecuteReader())
                        {
                            while (myReader.Read())
                            {
                                // GetInt32 requires an int column holding a non-null value; a NULL
                                // AutoProcess would throw here rather than fall back to 1.
                                returnVal = myReader.GetInt32(0);
                            }
                        }
                    }
                }
                return returnVal;
            }
        }
        /// <summary>
        /// Loads every message through the GetAllMessageOfTheDay stored procedure, then attaches
        /// brand and application links. The result set must contain all eight columns read below,
        /// or the indexer throws. A NULL column leaves that property at whatever clsMessageOfTheDay
        /// sets by default.
        /// </summary>
        public override clsMessageOfTheDayList GetAllMessageOfTheDay()
        {
            lock (m_oLockObject)
            {
                clsMessageOfTheDayList lClsMOTDList = new clsMessageOfTheDayList();
                using (SqlConnection myConnection = GetSqlConnection())
                using (SqlCommand DataCommand = new SqlCommand("GetAllMessageOfTheDay", myConnection))
                {
                    DataCommand.CommandTimeout = CommandTimeOut;
                    DataCommand.CommandType = CommandType.StoredProcedure;

                    using (SqlDataReader myReader = DataCommand.ExecuteReader())
                    {
                        while (myReader.Read())
                        {
                            clsMessageOfTheDay MOTD = new clsMessageOfTheDay();

                            if (myReader["ID"] != System.DBNull.Value)
                                MOTD.ID = new Guid(myReader["ID"].ToString());

                            if (myReader["Title"] != System.DBNull.Value)
                                MOTD.Title = myReader["Title"].ToString();

                            if (myReader["Contents"] != System.DBNull.Value)
                                MOTD.Contents = myReader["Contents"].ToString();

                            if (myReader["Priority"] != System.DBNull.Value)
                                MOTD.Priority = Convert.ToInt32(myReader["Priority"]);

                            if (myReader["DateCreated"] != System.DBNull.Value)
                                MOTD.DateCreated = Convert.ToDateTime(myReader["DateCreated"]);

                            if (myReader["LastUpdated"] != System.DBNull.Value)
                                MOTD.LastUpdated = Convert.ToDateTime(myReader["LastUpdated"]);

                            // Format is stored as an integer and cast straight to MessageFormat;
                            // C# accepts any int in such a cast, so a number with no named member
                            // comes through as that raw value.
                            if (myReader["Format"] != System.DBNull.Value)
                                MOTD.Format = (MessageFormat)Convert.ToInt32(myReader["Format"]);

                            if (myReader["Acknowledgeable"] != System.DBNull.Value)
                                MOTD.Acknowledgeable = Convert.ToBoolean(myReader["Acknowledgeable"]);

                            lClsMOTDList.Add(MOTD);
                        }
                    }
                }

                // adding brands and applications
                if (lClsMOTDList.Count > 0)
                {
                    // Both lookups read their whole link table, so they are skipped when no
                    // message came back. They run while m_oLockObject is still held; their own
                    // lock on the same object is re-entered by this thread, not blocked.
                    GetMessageOfTheDayToBrands(lClsMOTDList);
                    GetMessageOfTheDayToApplications(lClsMOTDList);
                }

                return lClsMOTDList;
            }
        }
        /// <summary>
        /// Builds a map from message ID to its distinct brand IDs out of the whole
        /// MessageofTheDayToBrand table, then sets Brands on each message found in that map.
        /// Messages with no link rows keep whatever Brands list they already had.
        /// </summary>
        public void GetMessageOfTheDayToBrands(clsMessageOfTheDayList messages)
        {
            lock (m_oLockObject)
            {
                Dictionary<Guid, List<int>> lMOTDToBrands = new Dictionary<Guid, List<int>>();
                using (SqlConnection myConnection = GetSqlConnection())
                using (SqlCommand DataCommand = new SqlCommand("SELECT * FROM MessageofTheDayToBrand", myConnection))
                {
                    DataCommand.CommandTimeout = CommandTimeOut;
                    DataCommand.CommandType = CommandType.Text;

                    using (SqlDataReader myReader = DataCommand.ExecuteReader())
                    {
                        while (myReader.Read())
                        {
                            // Guid.Empty and -1 mark a missing value: a row with a NULL MessageID
                            // or BrandID is skipped, and so is a stored BrandID of -1.
                            Guid MOTDID = Guid.Empty;
                            int brandID = -1;

                            if (myReader["MessageID"] != System.DBNull.Value)
                                MOTDID = new Guid(myReader["MessageID"].ToString());

                            if (myReader["BrandID"] != System.DBNull.Value)
                                brandID = Convert.ToInt32(myReader["BrandID"].ToString());

                            if (MOTDID != Guid.Empty && brandID != -1)
                            {
                                // Duplicate pairs collapse: rows (A,3), (A,3), (A,5) give A -> [3,
                                // 5], kept in reading order.
                                if (lMOTDToBrands.ContainsKey(MOTDID))
                                {
                                    if (!lMOTDToBrands[MOTDID].Contains(brandID))
                                        lMOTDToBrands[MOTDID].Add(brandID);
                                }
                                else
                                {
                                    lMOTDToBrands.Add(MOTDID, new List<int>());
                                    lMOTDToBrands[MOTDID].Add(brandID);
                                }
                            }
                        }
                    }
                }

                if (messages.Count > 0 && lMOTDToBrands.Count > 0)
                {
                    foreach (clsMessageOfTheDay msg in messages)
                    {
                        if (lMOTDToBrands.ContainsKey(msg.ID))
                        {
                            // The message's Brands is replaced by the map's list itself, not
                            // merged with the old one.
                            msg.Brands = lMOTDToBrands[msg.ID];
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Counts messages that have no brand link or are linked to a brand in the list
        /// GetBrandsAllowed returns for this user. The count is taken over joined rows, so a
        /// message linked to two allowed brands adds 2. A message linked only to brands outside the
        /// list adds 0.
        /// </summary>
        public override int MessageOfTheDayCount(Guid userID)
        {
            lock (m_oLockObject)
            {
                int count = 0;

                List<int> lBrandsAllowed =
                   GetBrandsAllowed(AppConfig.BrandFilter, userID, null, true);

                using (SqlConnection myConnection = new SqlConnection())
                {
                    myConnection.ConnectionString = sDataBaseLocation;
                    myConnection.Open();
                    StringBuilder StringSql =
                        new StringBuilder(
                            "SELECT Count(*) FROM MessageOfTheDay MOTD LEFT JOIN MessageOfTheDayToBrand MOTDTB ON MOTDTB.MessageID = MOTD.ID WHERE MOTDTB.BrandID IS NULL ");
                    // With a null or empty brand list, no IN clause is added and only messages
                    // without any brand link are counted.
                    if (lBrandsAllowed != null && lBrandsAllowed.Count > 0)
                    {
                        bool isFirstBrandID = true;
                        // For allowed brands [2, 4], this loop appends "OR MOTDTB.BrandID IN ( 2,
                        // 4)"; the flag puts the comma separator before every ID but the first.
                        StringSql.Append("OR MOTDTB.BrandID IN ( ");
                        foreach (int i in lBrandsAllowed)
                        {
                            if (isFirstBrandID == false)
                                StringSql.Append(", ");
                            else
                                isFirstBrandID = false;
                            StringSql.Append(i);
                        }
                        StringSql.Append(")");
                    }
                    using (SqlCommand pplusCommand = new SqlCommand(StringSql.ToString(), myConnection))
                    {
                        pplusCommand.CommandType = CommandType.Text;
                        pplusCommand.CommandTimeout = CommandTimeOut;

                        using (SqlDataReader myReader = pplusCommand.ExecuteReader())
                        {
                            if (myReader.Read())
                            {
                                // GetInt32 matches the int that Count(*) returns; count stays 0
                                // only if no row or a NULL comes back.
                                if (!myReader.IsDBNull(0))
                                    count = myReader.GetInt32(0);
                            }
                        }
                    }
                }

                return count;
            }
        }

        /// <summary>
        /// Removes every brand link of one message. The Guid is written into the SQL as a quoted
        /// literal in its hyphenated text form, which SQL Server converts to uniqueidentifier for
        /// the comparison. No CommandTimeout is set, so the command keeps SqlCommand's default of
        /// 30 seconds.
        /// </summary>
        private void DeleteMOTDToBrandsAssociations(Guid messageOfTheDayID)
        {
            lock (m_oLockObject)
            {
                StringBuilder sqlStringBuilder =
                    new StringBuilder("DELETE FROM MessageOfTheDayToBrand WHERE MessageID = '" +
                                      messageOfTheDayID.ToString() + "'");

                using (SqlConnection myConnection = GetSqlConnection())
                using (SqlCommand DelCommand = new SqlCommand(sqlStringBuilder.ToString(), myConnection))
                {
                    DelCommand.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Saves a message through the UpdateMessageOfTheDay stored procedure, then replaces its
        /// brand and application links by deleting all stored ones and inserting the current sets.
        /// Each step runs on its own connection with no shared transaction. A failure after the
        /// save can therefore leave the row written and the old links already removed.
        /// </summary>
        public override void AddEditMessageOfTheDay(clsMessageOfTheDay MOTD)
        {
            lock (m_oLockObject)
            {
                using (SqlConnection myConnection = GetSqlConnection())
                using (SqlCommand DataCommand = new SqlCommand("UpdateMessageOfTheDay", myConnection))
                {
                    DataCommand.CommandType = CommandType.StoredProcedure;
                    // An empty ID is replaced by a freshly generated Guid. MOTD.ID is set to it,
                    // so the links saved below use the same ID.
                    if (MOTD.ID == Guid.Empty)
                    {
                        MOTD.ID = Guid.NewGuid();
                        // Applications gathered for a new message are staged under the Guid.Empty
                        // key. They are copied to the new ID, which is the only key
                        // FillMessageOfTheDayToApplications reads. The Guid.Empty entry itself
                        // stays in the dictionary.
                        if (MOTD.MessagesToApplications.ContainsKey(Guid.Empty))
                            MOTD.MessagesToApplications[MOTD.ID] = MOTD.MessagesToApplications[Guid.Empty];
                    }
                    DataCommand.Parameters.AddWithValue("@MessageID", MOTD.ID);

                    // Optional fields are left out of the call when unset. An empty title or
                    // contents, a Priority below 0, or a DateCreated or LastUpdated equal to
                    // DateTime.MinValue sends no parameter at all, so the stored procedure's
                    // handling of a missing parameter applies. A Priority of 0 is still sent.
                    if (!string.IsNullOrEmpty(MOTD.Title))
                        DataCommand.Parameters.AddWithValue("@Title", MOTD.Title);

                    if (!string.IsNullOrEmpty(MOTD.Contents))
                        DataCommand.Parameters.AddWithValue("@Contents", MOTD.Contents);

                    if (MOTD.Priority > -1)
                        DataCommand.Parameters.AddWithValue("@Priority", MOTD.Priority);

                    if (MOTD.DateCreated != DateTime.MinValue)
                        DataCommand.Parameters.AddWithValue("@DateCreated", MOTD.DateCreated);

                    if (MOTD.LastUpdated != DateTime.MinValue)
                        DataCommand.Parameters.AddWithValue("@LastUpdated", MOTD.LastUpdated);

                    // Format and Acknowledgeable have no unset state here and are always sent.
                    DataCommand.Parameters.AddWithValue("@Format", MOTD.Format);
                    DataCommand.Parameters.AddWithValue("@Acknowledgeable", MOTD.Acknowledgeable);

                    DataCommand.ExecuteNonQuery();
                }

                #region MOTDToBrands

                // Deleting before inserting makes the stored brand set exactly match Brands:
                // removed brands disappear, and pairs already stored are not inserted a second
                // time. Brands must not be null, since its Count is read.
                DeleteMOTDToBrandsAssociations(MOTD.ID);

                if (MOTD.Brands.Count > 0)
                {
                    var lMOTDList = new clsMessageOfTheDayList();
                    lMOTDList.Add(MOTD);
                    FillMOTDToBrands(lMOTDList);
                }

                #endregion

                #region MOTDToApplications

                // The application links follow the same delete-then-insert order. The Count check
                // includes any staged Guid.Empty entry, so it can be non-zero while the entry
                // under MOTD.ID is missing. In that case FillMessageOfTheDayToApplications adds an
                // empty entry and inserts nothing.
                DeleteMessageOfTheDayToApplications(MOTD.ID);

                if (MOTD.MessagesToApplications.Count > 0)
                {
                    var lmotdList = new clsMessageOfTheDayList();
                    lmotdList.Add(MOTD);
                    FillMessageOfTheDayToApplications(lmotdList);
                }

                #endregion
            }
        }
        /// <summary>
        /// Inserts one MessageofTheDayToBrand row per (message ID, brand ID) pair in the given
        /// messages. The whole table is first loaded into a DataSet so the adapter has its schema;
        /// only the newly added rows are pending inserts.
        /// </summary>
        private void FillMOTDToBrands(clsMessageOfTheDayList messages)
        {
            lock (m_oLockObject)
            {
                if (messages.Count > 0)
                {
                    using (SqlConnection myConnection = GetSqlConnection())
                    using (SqlCommand DataCommand =
                        new SqlCommand("Select MessageID, BrandID FROM MessageofTheDayToBrand", myConnection))
                    using (SqlDataAdapter DataAdapter = new SqlDataAdapter(DataCommand))
                    {
                        DataCommand.CommandType = CommandType.Text;

                        // Constructing the SqlCommandBuilder attaches it to the adapter, which
                        // lets Update generate the INSERT for added rows from the select
                        // statement.
                        SqlCommandBuilder cmdBuilder = new SqlCommandBuilder(DataAdapter);
                        // AddWithKey brings in the table's primary key, if it has one, so adding a
                        // pair already loaded would be rejected by Rows.Add before reaching the
                        // database.
                        DataAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey;

                        using (DataSet Reader = new DataSet())
                        {
                            DataAdapter.Fill(Reader, "MessageofTheDayToBrand");

                            // RowCount records the loaded rows so Update runs only when at least
                            // one row was added; messages with empty Brands add none and cause no
                            // write.
                            int RowCount = Reader.Tables[0].Rows.Count;
                            DataRow MOTDToBrandRow;

                            foreach (clsMessageOfTheDay motd in messages)
                            {
                                foreach (int brandID in motd.Brands)
                                {
                                    MOTDToBrandRow = Reader.Tables[0].NewRow();

                                    MOTDToBrandRow["MessageID"] = motd.ID;
                                    MOTDToBrandRow["BrandID"] = brandID;

                                    Reader.Tables[0].Rows.Add(MOTDToBrandRow);
                                }
                            }

                            if (Reader.Tables[0].Rows.Count > RowCount)
                                DataAdapter.Update(Reader, "MessageofTheDayToBrand");
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Builds a map from message ID to an application-ID-to-name dictionary out of the whole
        /// MessageOfTheDayToApplications table. For each listed message that has links, it then
        /// clears MessagesToApplications and stores that dictionary under the message's own ID.
        /// Messages without link rows are left untouched.
        /// </summary>
        public override void GetMessageOfTheDayToApplications(clsMessageOfTheDayList MOTDList)
        {
            lock (m_oLockObject)
            {

                Dictionary<Guid, Dictionary<Guid, string>> lMOTDToApplications =
                    new Dictionary<Guid, Dictionary<Guid, string>>();
                using (SqlConnection myConnection = GetSqlConnection())
                using (SqlCommand DataCommand = new SqlCommand("SELECT * FROM MessageOfTheDayToApplications", myConnection))
                {
                    DataCommand.CommandTimeout = CommandTimeOut;
                    DataCommand.CommandType = CommandType.Text;

                    using (SqlDataReader myReader = DataCommand.ExecuteReader())
                    {
                        while (myReader.Read())
                        {
                            // A NULL MessageID or ApplicationID becomes Guid.Empty, and a NULL
                            // Name becomes an empty string. Unlike in the brand lookup, such rows
                            // are still kept, grouped under Guid.Empty.
                            Guid messageID = Guid.Empty;
                            Guid applicationId = Guid.Empty;
                            string strApplicationName = string.Empty;

                            if (myReader["MessageID"] != System.DBNull.Value)
                                messageID = new Guid(myReader["MessageID"].ToString());

                            if (myReader["ApplicationID"] != System.DBNull.Value)
                                applicationId = new Guid(myReader["ApplicationID"].ToString());

                            if (myReader["Name"] != System.DBNull.Value)
                                strApplicationName = myReader["Name"].ToString();

                            if (!lMOTDToApplications.ContainsKey(messageID))
                                lMOTDToApplications.Add(messageID, new Dictionary<Guid, string>());

                            // If one message lists the same application twice, the first name read
                            // is kept.
                            if (!lMOTDToApplications[messageID].ContainsKey(applicationId))
                                lMOTDToApplications[messageID].Add(applicationId, strApplicationName);
                        }
                    }
                }

                if (MOTDList.Count > 0 && lMOTDToApplications.Count > 0)
                {
                    foreach (clsMessageOfTheDay MOTD in MOTDList)
                    {
                        if (lMOTDToApplications.ContainsKey(MOTD.ID))
                        {
                            // Clearing first drops any other keys, including a staged Guid.Empty
                            // entry, so afterwards the dictionary holds exactly one key, the
                            // message ID.
                            MOTD.MessagesToApplications.Clear();
                            MOTD.MessagesToApplications[MOTD.ID] = lMOTDToApplications[MOTD.ID];
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Inserts one MessageofTheDayToApplications row per application in each message's entry
        /// under its own ID. It uses the same load, add and conditional Update pattern as
        /// FillMOTDToBrands.
        /// </summary>
        private void FillMessageOfTheDayToApplications(clsMessageOfTheDayList messages)
        {
            lock (m_oLockObject)
            {
                if (messages.Count > 0)
                {
                    using (SqlConnection conn = GetSqlConnection())
                    using (SqlCommand cmd =
                        new SqlCommand("SELECT * FROM MessageofTheDayToApplications", conn))
                    using (SqlDataAdapter adapter = new SqlDataAdapter(cmd))
                    {
                        cmd.CommandType = CommandType.Text;
                        new SqlCommandBuilder(adapter);
                        adapter.MissingSchemaAction = MissingSchemaAction.AddWithKey;

                        using (DataSet Reader = new DataSet())
                        {
                            adapter.Fill(Reader, "MessageOfTheDayToApplications");

                            int rowCount = Reader.Tables[0].Rows.Count;
                            DataRow motdToApplicationRow;

                            foreach (clsMessageOfTheDay motd in messages)
                            {
                                // A message without an entry gets an empty one added, which
                                // changes the caller's object; it then contributes no rows.
                                if (!motd.MessagesToApplications.ContainsKey(motd.ID))
                                {
                                    motd.MessagesToApplications.Add(motd.ID, new Dictionary<Guid, string>());
                                }

                                foreach (KeyValuePair<Guid, string> kvp in motd.MessagesToApplications[motd.ID])
                                {
                                    motdToApplicationRow = Reader.Tables[0].NewRow();

                                    motdToApplicationRow["MessageID"] = motd.ID;
                                    motdToApplicationRow["ApplicationID"] = kvp.Key.ToString();
                                    motdToApplicationRow["Name"] = kvp.Value;

                                    Reader.Tables[0].Rows.Add(motdToApplicationRow);
                                }
                            }

                            // Messages whose entry is empty add no rows, so when all are empty no
                            // Update is sent.
                            if (Reader.Tables[0].Rows.Count > rowCount)
                                adapter.Update(Reader, "MessageOfTheDayToApplications");
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Removes every application link of one message, with the same quoted-Guid filter and
        /// default command timeout as DeleteMOTDToBrandsAssociations.
        /// </summary>
        private void DeleteMessageOfTheDayToApplications(Guid MessageOfTheDayID)
        {
            lock (m_oLockObject)
            {
                string sqlStr = "DELETE FROM MessageOfTheDayToApplications WHERE MessageID = '" +
                                MessageOfTheDayID.ToString() + "'";
                using (SqlConnection conn = GetSqlConnection())
                using (SqlCommand pplusCommand = new SqlCommand(sqlStr, conn))
                {
                    pplusCommand.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Deletes the message row, then its brand links, then its application links, each on a
        /// separate connection and without a transaction. The link deletes run under the same lock,
        /// re-entered by the helpers. An ID with no rows deletes nothing and raises no error.
        /// </summary>
        public override void DeleteMessageOfTheDay(Guid MessageID)
        {
            lock (m_oLockObject)
            {
                using (SqlConnection myConnection = new SqlConnection(this.sDataBaseLocation))
                {
                    myConnection.Open();

                    using (var pplusCommand =
                        new SqlCommand("DELETE FROM MessageOfTheDay WHERE ID = '" + MessageID.ToString() + "'"))
                    {
                        pplusCommand.Connection = myConnection;
                        pplusCommand.ExecuteNonQuery();
                    }
                }

                DeleteMOTDToBrandsAssociations(MessageID);

                DeleteMessageOfTheDayToApplications(MessageID);
            }
        }
        /// <summary>
        /// Sets LastMsgOfTheDayUpdated on every row of Users, since there is no WHERE clause. The
        /// time comes from GETDATE() on the database server, not from this machine's clock.
        /// </summary>
        public override void UpdateLastMsgOfTheDayUpdated()
        {
            lock (m_oLockObject)
            {
                using (var myconnection = new SqlConnection(this.sDataBaseLocation))
                {
                    myconnection.Open();

                    using (var myCommand = new SqlCommand("UPDATE Users SET LastMsgOfTheDayUpdated = GetDate()"))
                    {
                        myCommand.CommandType = CommandType.Text;
                        myCommand.Connection = myconnection;
                        myCommand.ExecuteNonQuery();
                    }
                }
            }
        }

        /// <summary>
        /// Checks if the worker has completed the deferred conversion operation
        /// </summary>
        /// <param name="deferredConversion"></param>
        /// <returns>True if the worker has completed</returns>
        public override bool HasDeferredConversionCompleted(DeferredConversion deferredConversion)
        {
            // If m_lDeferredConversionData has not been initialized then retrieve deferred conversion data from SQL.
            // Else read deferred conversion data from m_lDeferredConversionData.
            if (m_lDeferredConversionData == null)
            using (SqlConnection pplusConn = GetSqlConnection())
                return HasDeferredConversionCompleted(deferredConversion, pplusConn);
            else
            {
                // The enum is compared by its integer value against each cached entry's ID; a
                // conversion with no matching entry counts as not completed. This path runs no
                // query.
                DeferredConversionData conversionData = m_lDeferredConversionData.FirstOrDefault(deferredConversionData => deferredConversionData.ID.Equals((int)deferredConversion));
                return conversionData != null ? conversionData.Completed : false;
            }
        }

        /// <summary>
        /// Checks if the worker has completed the deferred conversion operation using the provided SQL connection
        /// </summary>
        /// <param name="deferredConversion"></param>
        /// <param name="pplusConn">An opened SqlConnection.  This method will not open or close the connection</param>
        /// <returns>True if the worker has completed</returns>
        internal bool HasDeferredConversionCompleted(DeferredConversion deferredConversion, SqlConnection pplusConn)
        {
            var hasCompleted = false;

            // For example, an enum member with value 3 matches the entry whose ID is 3. No match
            // gives false, as does an empty result.
            DeferredConversionData conversionData = GetDeferredConversionData(pplusConn)
                .FirstOrDefault(deferredConversionData => deferredConversionData.ID == (int)deferredConversion);

            if (conversionData != null)
                hasCompleted = conversionData.Completed;

            return hasCompleted;
        }

        /// <summary>
        /// Reports whether snapshot isolation is turned on for the connection's current database.
        /// The answer is cached in SnapshotIsolationEnabled after the first query. Later calls
        /// return that cached value, even when given a connection to another database.
        /// </summary>
        private bool IsSnapshotIsolationEnabled(SqlConnection pplusConn)
        {
            if (!SnapshotIsolationEnabled.HasValue)
            {
                using (SqlCommand sqlCommand =
                    new SqlCommand("SELECT snapshot_isolation_state_desc FROM sys.databases WHERE name=@dbname",
                        pplusConn))
                {
                    sqlCommand.Parameters.AddWithValue("dbname", pplusConn.Database);
                    {
                        string result = (string)sqlCommand.ExecuteScalar();

                        // Only the text ON, in any letter case, counts as enabled. Any other state
                        // text gives false, and so does a null result when no database row
                        // matches.
                        SnapshotIsolationEnabled = string.Compare("ON", result, StringComparison.InvariantCultureIgnoreCase) == 0;
                    }
                }
            }
            

            return SnapshotIsolationEnabled.Value;
        }

        /// <summary>
        /// Returns true only when the ship address with this ID exists and has at least one of its
        /// seven day flags equal to 1; an unknown ID gives false. Unlike the message methods, it
        /// takes no lock.
        /// </summary>
        public override bool HasShippingDay(Guid ShippingID)
        {
            bool blnResult = false;
            using (SqlConnection myConnection = new SqlConnection(this.sDataBaseLocation))
            {
                myConnection.Open();
                using (SqlCommand DataCommand =
                    new SqlCommand(
                        "select id from ClientsShipAddresses where (ShipMonday = 1 or ShipTuesday = 1 or ShipWenesday = 1 or ShipThursday = 1 or ShipFriday = 1 or ShipSaturday = 1 or ShipSunday = 1) and id = '" +
                        ShippingID.ToString() + "'", myConnection))
                {
                    using (SqlDataReader myReader = DataCommand.ExecuteReader())
                    {
                        if (myReader.Read())
                        {
                            blnResult = true;
                        }
                    }
                }
            }
            return blnResult;
        }

        /// <summary>
        /// Returns the first flagged day in Monday-to-Sunday order for the ship address, for
        /// example Wednesday when Wednesday and Friday are both 1. Monday is also returned when the
        /// ID is unknown or no day is flagged, so HasShippingDay is needed to tell these cases
        /// apart.
        /// </summary>
        public override DayOfWeek GetShipDay(Guid ShippingID)
        {
            DayOfWeek dResult = DayOfWeek.Monday;
            using (SqlConnection myConnection = new SqlConnection(this.sDataBaseLocation))
            {
                myConnection.Open();
                using (SqlCommand DataCommand =
                    new SqlCommand(
                        "select ShipMonday, ShipTuesday, ShipWenesday, ShipThursday, ShipFriday, ShipSaturday, ShipSunday from ClientsShipAddresses where (ShipMonday = 1 or ShipTuesday = 1 or ShipWenesday = 1 or ShipThursday = 1 or ShipFriday = 1 or ShipSaturday = 1 or ShipSunday = 1) and id = '" +
                        ShippingID.ToString() + "'", myConnection))
                {
                    using (SqlDataReader myReader = DataCommand.ExecuteReader())
                    {
                        if (myReader.Read())
                        {
                            // Each flag is read with GetInt32, so these columns must be int; a
                            // NULL flag is skipped. Returning from inside the using blocks still
                            // disposes the reader, command and connection.
                            if (myReader.IsDBNull(0) == false && myReader.GetInt32(0) == 1)
                            {
                                dResult = DayOfWeek.Monday;
                                return dResult;
                            }
                            if (myReader.IsDBNull(1) == false && myReader.GetInt32(1) == 1)
                            {
                                dResult = DayOfWeek.Tuesday;
                                return dResult;
                            }
                            if (myReader.IsDBNull(2) == false && myReader.GetInt32(2) == 1)
                            {
                                dResult = DayOfWeek.Wednesday;
                                return dResult;
                            }
                            if (myReader.IsDBNull(3) == false && myReader.GetInt32(3) == 1)
                            {
                                dResult = DayOfWeek.Thursday;
                                return dResult;
                            }
                            if (myReader.IsDBNull(4) == false && myReader.GetInt32(4) == 1)
                            {
                                dResult = DayOfWeek.Friday;
                                return dResult;
                            }
                            if (myReader.IsDBNull(5) == false && myReader.GetInt32(5) == 1)
                            {
                                dResult = DayOfWeek.Saturday;
                                return dResult;
                            }
                            if (myReader.IsDBNull(6) == false && myReader.GetInt32(6) == 1)
                            {
                                dResult = DayOfWeek.Sunday;
                                return dResult;
                            }
                        }
                    }
                }
            }
            return dResult;
        }
        #endregion
    }
}
