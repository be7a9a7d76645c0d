/*
 * Reads and writes credit memos, client notes, two client flags and quote display data in SQL
 * Server through ADO.NET. Most methods open their own connection from sDataBaseLocation, run one
 * stored procedure or inline query, and map the rows onto CommonLibrary or data-access objects.
 * Saving or deleting a credit memo writes to the database first. Only after that, and only when
 * AppConfig turns on syncing discounts and charges to the ERP, does it send an update or delete
 * message keyed by the memo's ID. Batch note saves, quote tree lists and quote display lists loop
 * over the single-item methods rather than querying directly.
 */
using TormeVex;
using TormeVex.SeparationMode;
using Newtonsoft.Json;
using System;
using System.Data;
using System.Data.SqlClient;

namespace ZALDETIA.RemoteDataAccessSQL
{
    public partial class RemoteDataAccessSQL : ZALDETIA.IDataAccess.ARemoteDataAccessSQL
    {
        #region Credit Memos

        /// <summary>
        /// Uses the caller's connection instead of opening one, so the caller must pass it already
        /// open. It returns true only when the quote joined to the line item has a QuoteType equal
        /// to QuoteType.TwoStep. When there is no matching line item, no joined quote or a NULL
        /// QuoteType, the result is false.
        /// </summary>
        private bool IsLIMOnATwoStepQuote(Guid lineItemMasterID, SqlConnection conn)
        {
            bool isOnATwoStepQuote = false;
            // WITH(NOLOCK) on both tables lets this read see uncommitted rows. It also means the
            // read does not wait on writers holding locks on Quotes or LineItemMaster.
            using (var cmd = new SqlCommand("SELECT Q.QuoteType FROM Quotes Q WITH(NOLOCK) JOIN LineItemMaster LIM WITH(NOLOCK) ON Q.QuoteID = LIM.QuoteID WHERE LIM.LineItemMasterID=@LineItemMasterID", conn))
            {
                cmd.CommandTimeout = CommandTimeOut;
                cmd.CommandType = CommandType.Text;
                cmd.Parameters.AddWithValue("@LineItemMasterID", lineItemMasterID);

                var obj = cmd.ExecuteScalar();
                // ExecuteScalar returns null when no row comes back and DBNull.Value when the
                // column is NULL. Both checks must come before Convert.ToInt32, which would throw
                // on DBNull.
                isOnATwoStepQuote = obj != null && obj != DBNull.Value && Convert.ToInt32(obj) == (int)QuoteType.TwoStep;
            }

            return isOnATwoStepQuote;
        }

        /// <summary>
        /// The row is removed by the dbo.DeleteCreditMemo procedure. The ERP delete message is sent
        /// only after that call returns, so a failed delete throws before any message goes out.
        /// </summary>
        public override void DeleteCreditMemo(Guid ID)
        {
            // Clear out Credit Memos from Database
            using (SqlConnection conn = new SqlConnection(sDataBaseLocation))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand("dbo.DeleteCreditMemo", conn))
                {
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.AddWithValue("@ID", ID);
                    cmd.ExecuteNonQuery();
                }
            }

            // A null AppConfig skips the sync entirely. When it is set, DataSyncConfiguration is
            // read without a null check.
            if (AppConfig != null && AppConfig.DataSyncConfiguration.SyncDiscountsAndChargesDataToERP)
            {
                // The memo ID is used both as the message key and as the last segment of the
                // creditmemo resource path.
                SendDeleteMessage(ApiMessageKeyType.CreditMemos, ID.ToString(), $"fenmero/v1/creditmemo/{ID.ToString()}");
            }
        }

        /// <summary>
        /// If the procedure returns no row, the result is a new, empty CreditMemo whose
        /// CreditMemoID was never set. A missing memo is therefore not signalled by null.
        /// </summary>
        public override CreditMemo GetCreditMemo(Guid ID)
        {
            CreditMemo cm = new CreditMemo();
            using (SqlConnection conn = new SqlConnection(sDataBaseLocation))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand("dbo.GetCreditMemo", conn))
                {
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.AddWithValue("@CreditMemoID", ID);
                    using (SqlDataReader rDr = cmd.ExecuteReader())
                    {
                        if (rDr.Read() == true)
                        {
                            cm.CreditMemoID = ID;
                            // ClientID, DateEntered and EnteredBy are cast directly, so a NULL in
                            // any of them throws InvalidCastException. Description, QuoteID,
                            // Status and CreditMemoTypeID are guarded and keep their defaults when
                            // NULL.
                            cm.ClientID = (Guid)(rDr["ClientID"]);
                            cm.Amount = Convert.ToDouble(rDr["Amount"]);
                            cm.DateEntered = (DateTime)(rDr["DateEntered"]);
                            if (rDr["Description"] != System.DBNull.Value)
                            {
                                cm.Description = (string)(rDr["Description"]);
                            }
                            cm.EnteredBy = (Guid)(rDr["EnteredBy"]);
                            if (rDr["QuoteID"] != System.DBNull.Value)
                            {
                                cm.QuoteID = (Guid)(rDr["QuoteID"]);
                            }
                            if (rDr["Status"] != System.DBNull.Value)
                            {
                                // The stored integer is cast to CreditMemoStatus without range
                                // checking. A value with no matching member still produces an enum
                                // holding that number.
                                cm.Status = (CreditMemoStatus)Convert.ToInt32(rDr["Status"]);
                            }
                            if (rDr["CreditMemoTypeID"] != System.DBNull.Value)
                            {
                                cm.CreditMemoTypeID = (Guid)(rDr["CreditMemoTypeID"]);
                            }
                        }
                        rDr.Close();
                        conn.Close();
                    }
                }
            }
            return cm;
        }

        #endregion

        #region Client Notes

        /// <summary>
        /// Removes every note for the client in one procedure call, as opposed to DeleteClientNote,
        /// which removes a single note by its ID.
        /// </summary>
        public override void DeleteClientNotes(Guid ClientID)
        {
            // Clear out Client Notes from Database
            using (SqlConnection conn = new SqlConnection())
            {
                conn.ConnectionString = sDataBaseLocation;
                conn.Open();
                using (SqlCommand cmd = new SqlCommand("dbo.DeleteClientNotes", conn))
                {
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.AddWithValue("@ClientID", ClientID);
                    cmd.ExecuteNonQuery();
                    conn.Close();
                }
            }
        }

        public override void DeleteClientNote(Guid ID)
        {
            // Clear out Client Notes from Database
            using (SqlConnection conn = new SqlConnection())
            {
                conn.ConnectionString = sDataBaseLocation;
                conn.Open();
                using (SqlCommand cmd = new SqlCommand("dbo.DeleteClientNote", conn))
                {
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.AddWithValue("@ID", ID);
                    cmd.ExecuteNonQuery();
                    conn.Close();
                }
            }
        }

        /// <summary>
        /// Each note is saved through SaveClientNote on its own connection, with no transaction
        /// around the loop. If one save throws, the notes before it stay saved and the rest are not
        /// attempted.
        /// </summary>
        public override void SaveClientNotes(CommonLibrary.ClientNoteList alClientNotes, Guid ClientID)
        {
            foreach (CommonLibrary.ClientNote cn in alClientNotes)
            {
                SaveClientNote(cn, ClientID);
            }
        }

        /// <summary>
        /// Returns an empty ClientNote, not null, when no row matches the ID. NoteType, EntryDate,
        /// ID and Note are cast directly, so NULL in any of them throws. Only ExtraField1 may be
        /// NULL.
        /// </summary>
        public override CommonLibrary.ClientNote GetClientNote(Guid ID)
        {
            CommonLibrary.ClientNote clientNote = new CommonLibrary.ClientNote();
            using (SqlConnection conn = new SqlConnection())
            {
                conn.ConnectionString = sDataBaseLocation;
                conn.Open();
                using (SqlCommand cmd = new SqlCommand("dbo.GetClientNote", conn))
                {
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.AddWithValue("@ID", ID);
                    using (SqlDataReader rdr = cmd.ExecuteReader())
                    {
                        if (rdr.Read() == true)
                        {
                            // The raw integer in the NoteType column is passed to
                            // GetClientNoteType, which supplies the note's type object.
                            clientNote.NoteType = GetClientNoteType((int)rdr["NoteType"]);
                            clientNote.EntryDate = (DateTime)rdr["EntryDate"];
                            clientNote.ID = (Guid)rdr["ID"];
                            clientNote.Note = (string)rdr["Note"];
                            if (rdr["ExtraField1"] != DBNull.Value)
                            {
                                clientNote.ExtraField1 = (string)rdr["ExtraField1"];
                            }
                        }
                        rdr.Close();
                        conn.Close();
                    }
                }
            }
            return clientNote;
        }

        /// <summary>
        /// An empty ClientID returns 0 without touching the database. The overload that also takes
        /// a note type has no such check.
        /// </summary>
        public override Int32 ClientNoteCount(Guid ClientID)
        {
            Int32 Count = 0;
            if (ClientID != Guid.Empty)
            {
                using (SqlConnection conn = new SqlConnection())
                {
                    conn.ConnectionString = sDataBaseLocation;
                    conn.Open();
                    using (SqlCommand comm = new SqlCommand("dbo.GetClientNoteCount", conn))
                    {
                        comm.CommandType = CommandType.StoredProcedure;
                        comm.Parameters.AddWithValue("@ClientID", ClientID);
                        using (SqlDataReader rdr = comm.ExecuteReader())
                        {
                            // The count is read from the first column as Int32. Both an empty
                            // result and a NULL value leave Count at 0.
                            if (rdr.Read() == true && rdr.IsDBNull(0) == false)
                            {
                                Count = rdr.GetInt32(0);
                            }
                            rdr.Close();
                            conn.Close();
                        }
                    }
                }
            }
            return Count;
        }

        public override Int32 ClientNoteCount(Guid ClientID, CommonLibrary.ClientNoteTypes NoteType)
        {
            Int32 Count = 0;
            using (SqlConnection conn = new SqlConnection())
            {
                conn.ConnectionString = sDataBaseLocation;
                conn.Open();
                using (SqlCommand comm = new SqlCommand("dbo.GetClientNoteCount", conn))
                {
                    comm.CommandType = CommandType.StoredProcedure;
                    comm.Parameters.AddWithValue("@ClientID", ClientID);
                    comm.Parameters.AddWithValue("@NoteType", Convert.ToInt32(NoteType));
                    comm.Parameters.AddWithValue("@UseNoteTypeFilter", true);
                    using (SqlDataReader rdr = comm.ExecuteReader())
                    {
                        if (rdr.Read() == true && rdr.IsDBNull(0) == false)
                        {
                            Count = rdr.GetInt32(0);
                        }
                        rdr.Close();
                        conn.Close();
                    }
                }
            }
            return Count;
        }

        /// <summary>
        /// With IncludeEnum true, the list starts with two entries built here, Loss with ID 0 and
        /// Win with ID 1. The database rows from dbo.GetClientNoteTypesInOrder follow them in the
        /// order the procedure returns.
        /// </summary>
        public override CommonLibrary.ClientNoteTypeList GetClientNoteTypes(Boolean IncludeEnum)
        {
            CommonLibrary.ClientNoteTypeList CNTL = new CommonLibrary.ClientNoteTypeList();
            using (SqlConnection conn = new SqlConnection())
            {
                conn.ConnectionString = sDataBaseLocation;
                conn.Open();
                if (IncludeEnum == true)
                {
                    CommonLibrary.ClientNoteType enumType = new CommonLibrary.ClientNoteType(0, CommonLibrary.ClientNoteTypes.Loss.ToString(), CommonLibrary.ClientNoteTypes.Loss);
                    CNTL.Add(enumType);
                    enumType = new CommonLibrary.ClientNoteType(1, CommonLibrary.ClientNoteTypes.Win.ToString(), CommonLibrary.ClientNoteTypes.Win);
                    CNTL.Add(enumType);
                }
                using (SqlCommand comm = new SqlCommand("dbo.GetClientNoteTypesInOrder", conn))
                {
                    comm.CommandType = CommandType.StoredProcedure;
                    using (SqlDataReader rdr = comm.ExecuteReader())
                    {
                        while (rdr.Read() == true)
                        {
                            CommonLibrary.ClientNoteType ClientNoteType = new CommonLibrary.ClientNoteType();
                            // NoteType is cast from the stored integer to the ClientNoteTypes
                            // enum, while ID is the row's own integer key. The two values are kept
                            // separately on each entry.
                            ClientNoteType.NoteType = (CommonLibrary.ClientNoteTypes)(int)rdr["NoteType"];
                            ClientNoteType.ID = (int)rdr["ID"];
                            ClientNoteType.Name = (string)rdr["Name"];
                            CNTL.Add(ClientNoteType);
                        }
                        rdr.Close();
                        conn.Close();
                    }
                }
            }
            return CNTL;
        }

        /// <summary>
        /// Notes come back in the order dbo.GetClientNotesInOrder returns them, with no sorting
        /// here. ExtraField1 is the only column allowed to be NULL.
        /// </summary>
        public override CommonLibrary.ClientNoteList GetClientNotes(Guid ClientID)
        {
            CommonLibrary.ClientNoteList CNL = new CommonLibrary.ClientNoteList();
            using (SqlConnection conn = new SqlConnection())
            {
                conn.ConnectionString = sDataBaseLocation;
                conn.Open();
                using (SqlCommand comm = new SqlCommand("dbo.GetClientNotesInOrder", conn))
                {
                    comm.CommandType = CommandType.StoredProcedure;
                    comm.Parameters.AddWithValue("@ClientID", ClientID);
                    using (SqlDataReader rdr = comm.ExecuteReader())
                    {
                        while (rdr.Read() == true)
                        {
                            CommonLibrary.ClientNote ClientNote = new CommonLibrary.ClientNote();
                            ClientNote.NoteType = GetClientNoteType((int)rdr["NoteType"]);
                            ClientNote.EntryDate = (DateTime)rdr["EntryDate"];
                            ClientNote.ID = (Guid)rdr["ID"];
                            ClientNote.Note = (string)rdr["Note"];
                            if (rdr["ExtraField1"] != DBNull.Value)
                            {
                                ClientNote.ExtraField1 = (string)rdr["ExtraField1"];
                            }
                            CNL.Add(ClientNote);
                        }
                        rdr.Close();
                        conn.Close();
                    }
                }
            }
            return CNL;
        }

        public override CommonLibrary.ClientNoteList GetClientNotes(Guid ClientID, CommonLibrary.ClientNoteTypes NoteType)
        {
            CommonLibrary.ClientNoteList CNL = new CommonLibrary.ClientNoteList();
            using (SqlConnection conn = new SqlConnection())
            {
                conn.ConnectionString = sDataBaseLocation;
                conn.Open();

                using (SqlCommand comm = new SqlCommand("dbo.GetClientNotesInOrder", conn))
                {
                    comm.CommandType = CommandType.StoredProcedure;
                    comm.Parameters.AddWithValue("@ClientID", ClientID);
                    // The enum is passed here as its own value, while the second query below
                    // converts it with Convert.ToInt32 for @NoteTypeValue.
                    comm.Parameters.AddWithValue("@NoteType", NoteType);
                    using (SqlDataReader rdr = comm.ExecuteReader())
                    {
                        while (rdr.Read() == true)
                        {
                            CommonLibrary.ClientNote ClientNote = new CommonLibrary.ClientNote();
                            ClientNote.NoteType = GetClientNoteType((int)rdr["NoteType"]);
                            ClientNote.EntryDate = (DateTime)rdr["EntryDate"];
                            ClientNote.ID = (Guid)rdr["ID"];
                            ClientNote.Note = (string)rdr["Note"];
                            if (rdr["ExtraField1"] != DBNull.Value)
                            {
                                ClientNote.ExtraField1 = (string)rdr["ExtraField1"];
                            }
                            CNL.Add(ClientNote);
                        }
                        // This reader must be closed before the second command runs on the same
                        // connection, since a SqlConnection without MARS allows only one open
                        // reader at a time.
                        rdr.Close();
                    }
                }

                // This second query adds the notes whose ClientNoteTypes row has the given enum
                // value, matched through the type table, to the list filled by the stored
                // procedure above. A note that the procedure already returned is not added
                // again before the sort.
                System.Collections.Generic.HashSet<Guid> noteIDs = new System.Collections.Generic.HashSet<Guid>();
                foreach (CommonLibrary.ClientNote existingNote in CNL)
                {
                    noteIDs.Add(existingNote.ID);
                }
                // The join matches ClientNotes.NoteType against ClientNoteTypes.ID, and the filter
                // matches the enum value stored in ClientNoteTypes.notetype. A note can therefore
                // be found through its type row even when the procedure above did not return it.
                string str = "select ClientNotes.ID, ClientNotes.Note, ClientNotes.NoteType, ClientNotes.EntryDate, " +
                    "ClientNotes.ExtraField1, ClientNoteTypes.ID as TypeID " +
                    "from ClientNotes inner join ClientNoteTypes on ClientNoteTypes.ID = ClientNotes.NoteType " +
                    "where ClientNoteTypes.notetype = @NoteTypeValue and clientid = @ClientID " +
                    "order by EntryDate";
                using (SqlCommand comm = new SqlCommand(str, conn))
                {
                    comm.Parameters.AddWithValue("@NoteTypeValue", Convert.ToInt32(NoteType));
                    comm.Parameters.AddWithValue("@ClientID", ClientID);
                    using (SqlDataReader rdr = comm.ExecuteReader())
                    {
                        while (rdr.Read() == true)
                        {
                            CommonLibrary.ClientNote ClientNote = new CommonLibrary.ClientNote();
                            // TypeID is the ClientNoteTypes.ID that the join matched, which equals
                            // ClientNotes.NoteType. The note's type is therefore resolved from the
                            // same key as in the first loop.
                            ClientNote.NoteType = GetClientNoteType((int)rdr["TypeID"]);
                            ClientNote.EntryDate = (DateTime)rdr["EntryDate"];
                            ClientNote.ID = (Guid)rdr["ID"];
                            ClientNote.Note = (string)rdr["Note"];
                            if (rdr["ExtraField1"] != DBNull.Value)
                            {
                                ClientNote.ExtraField1 = (string)rdr["ExtraField1"];
                            }
                            // HashSet.Add returns false for an ID already present. So a note
                            // returned by both queries, or twice by this one, is added only once.
                            if (noteIDs.Add(ClientNote.ID))
                            {
                                CNL.Add(ClientNote);
                            }
                        }
                        // The single sort runs after both result sets are merged. The final order
                        // is the one ClientNoteList.Sort defines, not the procedure's order
                        // followed by this query's EntryDate order.
                        CNL.Sort();
                        rdr.Close();
                        conn.Close();
                    }
                }
            }
            return CNL;
        }

        public override void SaveClientNote(CommonLibrary.ClientNote clientNote, Guid ClientID)
        {
            using (SqlConnection conn = new SqlConnection())
            {
                conn.ConnectionString = sDataBaseLocation;
                conn.Open();

                using (SqlCommand cmd = new SqlCommand("dbo.SaveClientNote", conn))
                {
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.CommandTimeout = CommandTimeOut;
                    cmd.Parameters.AddWithValue("@ID", clientNote.ID);
                    // EntryDate goes through GetValidSQLDateTime before being bound, instead of
                    // being passed unchanged.
                    cmd.Parameters.AddWithValue("@EntryDate", GetValidSQLDateTime(clientNote.EntryDate));
                    cmd.Parameters.AddWithValue("@ClientID", ClientID);
                    cmd.Parameters.AddWithValue("@Note", clientNote.Note);
                    cmd.Parameters.AddWithValue("@NoteType", clientNote.NoteType.ID);
                    // A null or empty ExtraField1 leaves the parameter out of the call altogether,
                    // rather than sending an empty string or NULL.
                    if (clientNote.ExtraField1 != null && clientNote.ExtraField1.Length > 0)
                    {
                        cmd.Parameters.AddWithValue("@ExtraField1", clientNote.ExtraField1);
                    }

                    cmd.ExecuteNonQuery();
                    conn.Close();
                }
            }
        }

        #endregion // Client Notes

        #region Client Master Data

        /// <summary>
        /// Holds m_oLockObject for the whole query, so this call never overlaps with any other code
        /// that locks the same object on this instance. The flag is false when there is no row or
        /// the value is NULL.
        /// </summary>
        public override bool GetClientContractAdjustments(Guid ClientID)
        {
            lock (m_oLockObject)
            {
                bool Value = false;
                using (SqlConnection conn = new SqlConnection(sDataBaseLocation))
                {
                    conn.Open();
                    using (SqlCommand cmd = new SqlCommand("dbo.GetClientContractAdjustments", conn))
                    {
                        cmd.CommandType = CommandType.StoredProcedure;
                        cmd.Parameters.AddWithValue("@ClientID", ClientID);
                        using (SqlDataReader rdr = cmd.ExecuteReader())
                        {
                            if (rdr.Read() == true)
                            {
                                if (rdr.IsDBNull(0) == false)
                                {
                                    // GetByte requires the first column to be a tinyint; any other
                                    // SQL type throws InvalidCastException. Convert.ToBoolean maps
                                    // 0 to false and any other byte, such as 1 or 255, to true.
                                    Value = Convert.ToBoolean(rdr.GetByte(0));
                                }
                            }
                            rdr.Close();
                            conn.Close();
                        }
                    }
                }
                return Value;
            }
        }

        /// <summary>
        /// Follows the same locked pattern as GetClientContractAdjustments, but reads
        /// Clients.PORequired with an inline query instead of a procedure. An unknown ClientID
        /// yields false.
        /// </summary>
        public override bool GetClientPORequired(Guid ClientID)
        {
            lock (m_oLockObject)
            {
                bool Value = false;
                using (SqlConnection conn = new SqlConnection(sDataBaseLocation))
                {
                    conn.Open();
                    using (SqlCommand cmd = new SqlCommand("Select PORequired FROM Clients WHERE ClientID = @ClientID", conn))
                    {
                        cmd.CommandType = CommandType.Text;
                        cmd.Parameters.AddWithValue("@ClientID", ClientID);
                        using (SqlDataReader rdr = cmd.ExecuteReader())
                        {
                            if (rdr.Read() == true)
                            {
                                if (rdr.IsDBNull(0) == false)
                                {
                                    Value = Convert.ToBoolean(rdr.GetByte(0));
                                }
                            }
                            rdr.Close();
                            conn.Close();
                        }
                    }
                }
                return Value;
            }
        }

        #endregion // Client Master Data

        #region Credit Memos
        /// <summary>
        /// Performs an insert-or-update through a DataSet. It loads the memo's row, or creates a
        /// new one, copies every field onto it, and lets the SqlCommandBuilder-generated commands
        /// write it back. The ERP sync runs only after the connection has closed.
        /// </summary>
        public override void SaveCreditMemo(CreditMemo cm)
        {
            DataSet ClientsDS;
            DataRow dr;
            bool Exists = false;
            using (SqlConnection conn = new SqlConnection())
            {
                conn.ConnectionString = sDataBaseLocation;
                conn.Open();

                using (SqlCommand cmd = new SqlCommand("Select * from CreditMemos where creditmemoid = @CreditMemoID", conn))
                {
                    cmd.CommandTimeout = CommandTimeOut;
                    cmd.CommandType = CommandType.Text;
                    cmd.Parameters.AddWithValue("@CreditMemoID", cm.CreditMemoID);
                    SqlDataAdapter PFAdapter = new SqlDataAdapter(cmd);
                    ClientsDS = new DataSet();
                    // The builder attaches itself to the adapter and generates its INSERT and
                    // UPDATE commands from this SELECT. That requires the CreditMemos result to
                    // include its primary key, which AddWithKey loads into the table schema.
                    SqlCommandBuilder Builder = new SqlCommandBuilder(PFAdapter);
                    PFAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey;
                    PFAdapter.Fill(ClientsDS, "CreditMemos");
                    // One row found means this is an update of that row. No row means a new row is
                    // created and seeded with the memo's ID, which becomes an INSERT when Update
                    // runs.
                    if (ClientsDS.Tables[0].Rows.Count > 0)
                    {
                        Exists = true;
                        dr = ClientsDS.Tables[0].Rows[0];
                    }
                    else
                    {
                        dr = ClientsDS.Tables[0].NewRow();
                        dr["CreditMemoID"] = cm.CreditMemoID;
                        Exists = false;
                    }
                    dr["ClientID"] = cm.ClientID;
                    // Both branches store cm.QuoteID, so a memo without a quote is written as the
                    // empty Guid and never as NULL.
                    if (cm.QuoteID == Guid.Empty)
                    {
                        dr["QuoteID"] = Guid.Empty;
                    }
                    else
                    {
                        dr["QuoteID"] = cm.QuoteID;
                    }
                    dr["DateEntered"] = cm.DateEntered;
                    dr["Amount"] = cm.Amount;
                    // A null Description would throw on Trim before anything is written. A blank
                    // or whitespace-only Description is stored as NULL, and any other text is
                    // stored untrimmed.
                    if (cm.Description.Trim().Length == 0)
                    {
                        dr["Description"] = System.DBNull.Value;
                    }
                    else
                    {
                        dr["Description"] = cm.Description;
                    }
                    dr["EnteredBy"] = cm.EnteredBy;
                    dr["Status"] = (int)cm.Status;
                    dr["CreditMemoTypeID"] = cm.CreditMemoTypeID;
                    // A new row has to be added to the table so that its RowState becomes Added.
                    // Otherwise Update would not see it and nothing would be inserted.
                    if (Exists == false)
                    {
                        ClientsDS.Tables[0].Rows.Add(dr);
                    }
                    // Update sends an UPDATE for a modified existing row or an INSERT for the
                    // added one. If it throws, the method exits before the sync block, so no ERP
                    // message is sent.
                    PFAdapter.Update(ClientsDS, "CreditMemos");
                    conn.Close();
                }
            }

            if (AppConfig != null && AppConfig.DataSyncConfiguration.SyncDiscountsAndChargesDataToERP)
            {
                // The JSON carries cm.Description as given, so a blank description is sent as text
                // even though the database stored NULL. The settings add no enum converter, so
                // Status is serialized as its number.
                string jsonString = JsonConvert.SerializeObject(new { 
                    CreditMemoID = cm.CreditMemoID, 
                    ClientID = cm.ClientID, 
                    QuoteID = cm.QuoteID, 
                    DateEntered = cm.DateEntered, 
                    Amount = cm.Amount, 
                    Description = cm.Description, 
                    EnteredBy = cm.EnteredBy,
                    Status = cm.Status,
                    CreditMemoTypeID = cm.CreditMemoTypeID
                }, new JsonSerializerSettings() { Formatting = Formatting.Indented });

                // Posts the memo under its ID as the message key, using the collection path
                // without the ID, whereas the delete message appends the ID.
                SendUpdateMessage(ApiMessageKeyType.CreditMemos, cm.CreditMemoID.ToString(), "fenmero/v1/creditmemo", jsonString, "POST");
            }
        }

        /// <summary>
        /// Returns every credit memo in a table named CreditMemos, with no filter or ORDER BY. The
        /// left joins keep memos whose client, user or quote is missing, and those columns are then
        /// NULL.
        /// </summary>
        public override System.Data.DataSet GetCreditMemosForDisplay()
        {
            DataSet DS;
            using (SqlConnection conn = new SqlConnection())
            {
                conn.ConnectionString = sDataBaseLocation;
                conn.Open();
                // The correlated subquery supplies CreditMemoTypeName, and it is NULL when no
                // CreditMemoType row matches. Each memo produces one row as long as
                // CreditMemoType.ID is unique, since the joins are all to single rows by key.
                using (SqlCommand cmd = new SqlCommand("select (Select CreditMemoType.Name From CreditMemoType With(NoLock) Where CreditMemoType.ID= CreditMemos.CreditMemoTypeID) AS CreditMemoTypeName, CreditMemos.*, quotes.quotenumber, clients.clientname,clients.IntegrationID, users.username from creditmemos left outer join clients on clients.clientid = creditmemos.clientid left outer join users on users.userid = creditmemos.enteredby left outer join quotes on quotes.quoteid = creditmemos.quoteid", conn))
                {
                    cmd.CommandTimeout = CommandTimeOut;
                    cmd.CommandType = CommandType.Text;
                    SqlDataAdapter PFAdapter = new SqlDataAdapter(cmd);
                    DS = new DataSet();
                    PFAdapter.Fill(DS, "CreditMemos");
                    conn.Close();
                }
            }
            return DS;
        }

        /// <summary>
        /// Runs the same query as the unfiltered overload, restricted to memos whose ClientID
        /// matches. An unknown client yields an empty CreditMemos table, not null.
        /// </summary>
        public override System.Data.DataSet GetCreditMemosForDisplay(Guid ClientID)
        {
            DataSet DS;
            using (SqlConnection conn = new SqlConnection())
            {
                conn.ConnectionString = sDataBaseLocation;
                conn.Open();
                using (SqlCommand cmd = new SqlCommand("select (Select CreditMemoType.Name From CreditMemoType With(NoLock) Where CreditMemoType.ID= CreditMemos.CreditMemoTypeID) AS CreditMemoTypeName, CreditMemos.*, quotes.quotenumber, clients.clientname,clients.IntegrationID, users.username from creditmemos left outer join clients on clients.clientid = creditmemos.clientid left outer join users on users.userid = creditmemos.enteredby left outer join quotes on quotes.quoteid = creditmemos.quoteid where creditmemos.ClientID = @ClientID", conn))
                {
                    cmd.CommandTimeout = CommandTimeOut;
                    cmd.CommandType = CommandType.Text;
                    cmd.Parameters.AddWithValue("@ClientID", ClientID);
                    SqlDataAdapter PFAdapter = new SqlDataAdapter(cmd);
                    DS = new DataSet();
                    PFAdapter.Fill(DS, "CreditMemos");
                    conn.Close();
                }
            }
            return DS;
        }
        #endregion // Credit Memos

        #region Quote Tree

        /// <summary>
        /// Builds one tree per requested ID through the single-ID overload, in the order given, and
        /// drops any null result. Nothing here removes duplicate IDs, so a repeated ID is built and
        /// added again.
        /// </summary>
        public override IDataAccess.QuoteLimitedInfoList BuildQuoteTree(System.Collections.Generic.List<Guid> QuoteIDs, bool loadChildren)
        {
            IDataAccess.QuoteLimitedInfoList qli = new IDataAccess.QuoteLimitedInfoList();

            foreach (Guid ID in QuoteIDs)
            {
                IDataAccess.QuoteLimitedInfo q = BuildQuoteTree(ID, loadChildren);
                if (q != null)
                {
                    qli.Add(q);
                }
            }

            return qli;
        }

        #endregion // Quote Tree

        #region Quote Info - Displays

        /// <summary>
        /// Public entry point that keeps deleted quotes: skipDeleted is false here and becomes true
        /// only for the parent lookups the private overload starts.
        /// </summary>
        public override CommonLibrary.Quotation.ProjectGridDisplayQuoteInfoList LoadQuoteDisplayInfo(CommonLibrary.Quotation.DisplayFieldMetaDataList metaData, int numberOfQuotesLimit, System.Collections.Generic.List<Guid> QuoteIDs, bool loadRelatedQuotes)
        {
            return LoadQuoteDisplayInfo(metaData, numberOfQuotesLimit, QuoteIDs, loadRelatedQuotes, false);
        }

        /// <summary>
        /// Loads each requested quote and, when loadRelatedQuotes is set, its ancestors. An entry
        /// is added only when its QuoteID is not already in pgdi, so a quote that appears both as a
        /// requested item and as a parent is listed once.
        /// </summary>
        private CommonLibrary.Quotation.ProjectGridDisplayQuoteInfoList LoadQuoteDisplayInfo(CommonLibrary.Quotation.DisplayFieldMetaDataList metaData, int numberOfQuotesLimit, System.Collections.Generic.List<Guid> QuoteIDs, bool loadRelatedQuotes, bool skipDeleted)
        {
            CommonLibrary.Quotation.ProjectGridDisplayQuoteInfoList pgdi = new CommonLibrary.Quotation.ProjectGridDisplayQuoteInfoList(metaData);

            // allQuoteIDs records every QuoteID returned by the single-quote load, including
            // deleted ones left out of pgdi. This keeps the parent lookup from fetching a quote
            // the loop has already seen.
            System.Collections.Generic.List<Guid> allQuoteIDs = new System.Collections.Generic.List<Guid>();
            int count = 0;

            foreach (Guid ID in QuoteIDs)
            {
                // The check runs before a quote is loaded and compares with ">=", so up to
                // numberOfQuotesLimit requested quotes that return rows are processed; for
                // example a limit of 2 lets two through. Any value below zero, such as -1,
                // disables the limit.
                if (numberOfQuotesLimit > -1 && count >= numberOfQuotesLimit)
                {
                    break;
                }
                CommonLibrary.Quotation.ProjectGridDisplayQuoteInfoList TempQIL = LoadQuoteDisplayInfo(metaData, ID, loadRelatedQuotes);
                if (TempQIL.Count > 0)
                {
                    // Only lookups that return at least one entry count toward the limit. For
                    // example, with a limit of 2 and IDs A, B and C, if B returns nothing, then A
                    // and C are both loaded and the loop stops before a fourth ID.
                    count++;
                    foreach (CommonLibrary.Quotation.ProjectGridDisplayQuoteInfo rdqi in TempQIL)
                    {
                        if (allQuoteIDs.Contains(rdqi.QuoteID) == false)
                        {
                            allQuoteIDs.Add(rdqi.QuoteID);
                        }
                        // With skipDeleted false, this condition is always true. With skipDeleted
                        // true, a deleted quote is neither added nor used to look up its own
                        // parent, so the ancestor walk stops at the first deleted quote.
                        if (skipDeleted == false || (skipDeleted && rdqi.QuoteStatus != CommonLibrary.Quotation.QuoteStatus.Deleted))
                        {
                            if (pgdi.ContainsQuote(rdqi.QuoteID) == false)
                            {
                                pgdi.Add(rdqi);
                            }
                            if (loadRelatedQuotes == true && rdqi.ParentQuoteID != Guid.Empty && pgdi.ContainsQuote(rdqi.ParentQuoteID) == false && allQuoteIDs.Contains(rdqi.ParentQuoteID) == false)
                            {
                                System.Collections.Generic.List<Guid> parentQuoteIDs = new System.Collections.Generic.List<Guid>();
                                parentQuoteIDs.Add(rdqi.ParentQuoteID);
                                // The recursive call has no limit, keeps loading related quotes
                                // and skips deleted ones, so it climbs parent after parent.
                                // Parents do not add to count, so the limit applies only to the
                                // caller's list.
                                CommonLibrary.Quotation.ProjectGridDisplayQuoteInfoList parentQuote = LoadQuoteDisplayInfo(metaData, -1, parentQuoteIDs, true, true);
                                foreach (CommonLibrary.Quotation.ProjectGridDisplayQuoteInfo parentRdqi in parentQuote)
                                {
                                    // The recursion has its own allQuoteIDs, so this ContainsQuote
                                    // check is what keeps a parent already in pgdi from being
                                    // added a second time.
                                    if (pgdi.ContainsQuote(parentRdqi.QuoteID) == false)
                                    {
                                        pgdi.Add(parentRdqi);
                                    }
                                }
                            }
                        }
                    }
                }
            }

            return pgdi;
        }

        #endregion // Quote Info - Displays
    }
}
