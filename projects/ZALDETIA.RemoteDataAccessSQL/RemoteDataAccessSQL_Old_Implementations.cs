/*
 * Reads and writes price books, client-to-price-book links, templates, quote header expandable
 * fields, quote fax flags and report email requests, moving values between domain objects and SQL
 * Server tables or stored procedures. Most methods open their own SqlConnection from
 * sDataBaseLocation and dispose it before returning, while the brand lookups get one from
 * GetSqlConnection and hand it to an overload. Saves share one pattern: fill a DataSet with the
 * row for the object's ID, reuse that row or create one, copy the fields in, and let a
 * SqlCommandBuilder produce the INSERT or UPDATE when Update runs. Reads copy columns onto a fresh
 * object and skip DBNull columns, so those properties keep the object's defaults. After a save,
 * several methods call UpdateUsersLastServerUpdate on the same open connection.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Text;
using TormeVex;
using TormeVex.Quotation;
using ZALDETIA.IDataAccess;

namespace ZALDETIA.RemoteDataAccessSQL
{
    public partial class RemoteDataAccessSQL : ARemoteDataAccessSQL
    {
        /// <summary>
        /// Upserts by QHEF.ID. When no row has that ID, a new row is added and the command builder
        /// issues an INSERT; otherwise the existing row is changed and an UPDATE is issued. Returns
        /// false when any step throws, from opening the connection through Update, and true
        /// otherwise.
        /// </summary>
        public override bool SaveQuoteHeaderExpandableFied(QuoteHeaderExpandableField QHEF)
        {
            bool returnVal = true;
            using (SqlConnection oConnection = new SqlConnection())
            {
                try
                {
                    oConnection.ConnectionString = sDataBaseLocation;
                    oConnection.Open();

                    using (SqlCommand SQLCommand = new SqlCommand("SELECT * FROM QuoteHeaderExpandableFields WHERE ID = " + QHEF.ID.ToString(), oConnection))
                    {
                        SQLCommand.CommandType = CommandType.Text;
                        SqlDataAdapter DataAdapter = new SqlDataAdapter(SQLCommand);
                        // The builder attaches itself to the adapter and derives INSERT and UPDATE
                        // statements from the SELECT text. Without it, the Update call below would
                        // have no command to run for the changed row.
                        SqlCommandBuilder cmdBuilder = new SqlCommandBuilder(DataAdapter);
                        DataSet DS = new DataSet();
                        DataAdapter.Fill(DS, "QuoteHeaderExpandableFields");

                        DataRow row;
                        bool AddRow = false;
                        // No row with this ID exists yet. NewRow only builds a detached row with
                        // the table's columns, and it becomes an insert only once it is added to
                        // Rows below.
                        if (DS.Tables[0].Rows.Count == 0)
                        {
                            row = DS.Tables[0].NewRow();
                            AddRow = true;
                        }
                        else { row = DS.Tables[0].Rows[0]; }

                        row["FieldValue"] = QHEF.Value;
                        row["Description"] = QHEF.Description;
                        // The flag is stored inverted, so Active true is written as IsDeactivated
                        // false.
                        row["IsDeactivated"] = !QHEF.Active;
                        row["IsInternalOnly"] = QHEF.InternalOnly;
                        row["IsExternalOnly"] = QHEF.ExternalOnly;

                        if (AddRow) { DS.Tables[0].Rows.Add(row); }
                        DataAdapter.Update(DS, "QuoteHeaderExpandableFields");
                    }
                }
                catch
                {
                    // Every exception ends here, so the caller cannot tell a connection failure
                    // from a failed update; both come back as false.
                    returnVal = false;
                }
            }
            return returnVal;
        }

        /// <summary>
        /// Does no database work and returns true for any list, including an empty one.
        /// </summary>
        public override bool AddQuoteHeaderExpandableFields(QuoteHeaderExpandableFieldList oList)
        {
            return true;
        }

        /// <summary>
        /// Each dictionary key is written as a PriceBookID. Its value goes through
        /// Convert.ToBoolean into IsDefault, so 0 gives false and any other number gives true. For
        /// example, {5: 1, 7: 0} produces two rows, with book 5 as the default. This method catches
        /// nothing, so exceptions reach the caller.
        /// </summary>
        public override void SaveClientToPriceBooks(Guid ClientID, Dictionary<int, int> PriceBooks)
        {
            using (SqlConnection oConnection = new SqlConnection())
            {
                oConnection.ConnectionString = sDataBaseLocation;
                oConnection.Open();

                // Links are replaced wholesale: all of the client's rows are deleted first, then
                // the dictionary is inserted, so a book left out of the dictionary loses its link.
                // The delete and the inserts run in one transaction, so a failed insert leaves
                // the client's links as they were.
                SqlTransaction oTransaction = oConnection.BeginTransaction();
                // This command is created with oTransaction. SqlClient refuses to run a command on
                // a connection that has a pending local transaction unless the command is enlisted
                // in it.
                using (SqlCommand SQLCommand = new SqlCommand("DELETE FROM ClientsToPriceBooks WHERE ClientID = '" + ClientID.ToString() + "'", oConnection, oTransaction))
                {
                    SQLCommand.ExecuteNonQuery();
                }

                // With an empty dictionary only the delete runs, so the client ends up with no
                // price book links at all.
                if (PriceBooks.Count > 0)
                {
                    // The delete above ran in the same transaction, so this select returns no
                    // rows. Its job is to supply the table schema that NewRow and the command
                    // builder need.
                    using (SqlCommand SQLCommand = new SqlCommand("SELECT * FROM ClientsToPriceBooks where ClientID = '" + ClientID.ToString() + "'", oConnection, oTransaction))
                    {
                        SQLCommand.CommandType = CommandType.Text;
                        SQLCommand.CommandTimeout = CommandTimeOut;
                        SqlDataAdapter DA = new SqlDataAdapter(SQLCommand);
                        SqlCommandBuilder cmdBuilder = new SqlCommandBuilder(DA);
                        // AddWithKey copies the table's key into the DataTable, so the rows added
                        // below are checked against it locally before anything is sent to the
                        // server.
                        DA.MissingSchemaAction = MissingSchemaAction.AddWithKey;
                        DataSet DS = new DataSet();
                        DA.Fill(DS, "ClientsToPriceBooks");

                        foreach (KeyValuePair<int, int> PB in PriceBooks)
                        {
                            DataRow row = DS.Tables[0].NewRow();
                            row["ClientID"] = ClientID;
                            row["PriceBookID"] = PB.Key;
                            row["IsDefault"] = Convert.ToBoolean(PB.Value);
                            DS.Tables[0].Rows.Add(row);
                        }
                        DA.Update(DS, "ClientsToPriceBooks");
                    }
                }

                // The commit comes only after every insert has been sent, so the delete and the
                // inserts take effect together.
                oTransaction.Commit();

                // This runs after the commit and outside the transaction. If it throws, the saved
                // links stay saved, but the exception still reaches the caller.
                UpdateUsersLastServerUpdate(oConnection);
            }
        }

        /// <summary>
        /// Runs one query over every price book, with two computed 0/1 columns. IsAssociated is 1
        /// when this client has a link row for the book, and IsDefault is 1 when that link is
        /// marked default. Each row is then sorted into the output lists. For example, an
        /// unrestricted linked book goes only into AllClientPriceBooks. A restricted linked book
        /// goes into ClientAssociatedPriceBooks, and a restricted unlinked book goes into
        /// RestrictedByClientPriceBooks. When RestrictByClient is NULL, AvailableForAllClients
        /// keeps whatever clsPriceBook starts with.
        /// </summary>
        public override void GetClientPriceBooks(Guid ClientID, out clsPriceBookList ClientAssociatedPriceBooks, out clsPriceBookList RestrictedByClientPriceBooks, out clsPriceBookList AllClientPriceBooks)
        {
            ClientAssociatedPriceBooks = new clsPriceBookList();
            RestrictedByClientPriceBooks = new clsPriceBookList();
            AllClientPriceBooks = new clsPriceBookList();

            using (SqlConnection oConnection = new SqlConnection())
            {
                oConnection.ConnectionString = sDataBaseLocation;
                oConnection.Open();

                StringBuilder CommandText = new StringBuilder();
                CommandText.AppendLine("SELECT PriceBooks.*, ");
                CommandText.AppendLine("(CASE WHEN (EXISTS (SELECT 1 FROM ClientsToPriceBooks CTPB1 WHERE PriceBooks.ID = CTPB1.PriceBookID AND CTPB1.ClientID = @ClientID)) THEN 1 ELSE 0 END) AS IsAssociated,  ");
                // The column is aliased IsDefault, the same name the loop reads at the IsDefault
                // check below. The parameter is sent as the string "1", which SQL Server converts
                // when it compares it with the column.
                CommandText.AppendLine("(CASE WHEN (EXISTS (SELECT 1 FROM ClientsToPriceBooks CTPB1 WHERE PriceBooks.ID = CTPB1.PriceBookID AND CTPB1.ClientID = @ClientID AND IsDefault = @IsDefault)) THEN 1 ELSE 0 END) AS IsDefault  ");
                CommandText.AppendLine("FROM Pricebooks ");

                using (SqlCommand SQLCommand = new SqlCommand(CommandText.ToString(), oConnection))
                {
                    SQLCommand.CommandType = CommandType.Text;
                    SQLCommand.Parameters.AddWithValue("@ClientID", ClientID.ToString());
                    SQLCommand.Parameters.AddWithValue("@IsDefault", "1");

                    using (SqlDataReader oReader = SQLCommand.ExecuteReader())
                    {
                        while (oReader.Read())
                        {
                            clsPriceBook oPB = new clsPriceBook();

                            oPB.ID = (int)oReader["ID"];
                            oPB.Name = oReader["BookName"].ToString();
                            if (oReader["StartDate"] != System.DBNull.Value) { oPB.StartDate = (DateTime)oReader["StartDate"]; }
                            if (oReader["EndDate"] != System.DBNull.Value) { oPB.EndDate = (DateTime)oReader["EndDate"]; }
                            oPB.BackendName = oReader["BackendName"].ToString();
                            // RestrictByClient is inverted into AvailableForAllClients, so a
                            // stored 0 means the book is open to every client.
                            if (oReader["RestrictByClient"] != System.DBNull.Value) { oPB.AvailableForAllClients = !Convert.ToBoolean(oReader["RestrictByClient"]); }

                            // The computed column is only ever 0 or 1, so IsDefault is set to true
                            // only for 1 and otherwise keeps the object's default.
                            if (oReader["IsDefault"].ToString().Equals("1")) { oPB.IsDefault = Convert.ToBoolean(oReader["IsDefault"]); }

                            if (oPB.AvailableForAllClients)
                            {
                                AllClientPriceBooks.Add(oPB);
                            }

                            if (oReader["IsAssociated"].ToString().Equals("1"))
                            {
                                // Books open to all clients have just been added to
                                // AllClientPriceBooks above, so this ID check keeps them out of
                                // ClientAssociatedPriceBooks even when the client also has a link
                                // to them.
                                if (AllClientPriceBooks.Where(x => x.ID == oPB.ID).ToList().Count <= 0)
                                {
                                    ClientAssociatedPriceBooks.Add(oPB);
                                }
                            }
                            else
                            {
                                // An unassociated book open to all clients belongs only in
                                // AllClientPriceBooks. Only unlinked restricted books are listed
                                // as restricted.
                                if (!oPB.AvailableForAllClients)
                                {
                                    RestrictedByClientPriceBooks.Add(oPB);
                                }
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Chooses one of three queries. ShowAll with no client returns every book. ShowAll with a
        /// client returns unrestricted books plus those linked to that client, without checking
        /// dates. Without ShowAll, it keeps only books whose date range covers effectiveDate,
        /// applies the same client filter, and also reads the client's default flag.
        /// </summary>
        public override clsPriceBookList GetPriceBooks(bool ShowAll, Guid ClientID, DateTime effectiveDate)
        {
            clsPriceBookList PBs = new clsPriceBookList();

            using (SqlConnection oConnection = new SqlConnection())
            {
                oConnection.ConnectionString = sDataBaseLocation;
                oConnection.Open();
                string commandText = "";

                if (ShowAll)
                {
                    // Guid.Empty stands for no client, so no restriction filter is applied.
                    if (ClientID == Guid.Empty)
                    {
                        commandText = "SELECT * FROM Pricebooks";
                    }
                    else
                    {
                        commandText = "SELECT PriceBooks.* FROM Pricebooks WHERE RestrictByClient IS NULL OR RestrictByClient = 0 OR PriceBooks.ID IN (SELECT PriceBookID FROM ClientsToPriceBooks WHERE ClientID = '" + ClientID.ToString() + "')";
                    }
                }
                else
                {
                    StringBuilder CommandText = new StringBuilder();
                    CommandText.AppendLine("SELECT PriceBooks.*,   ");
                    CommandText.AppendLine("(CASE WHEN (EXISTS (SELECT 1 FROM ClientsToPriceBooks CTPB1 WHERE PriceBooks.ID = CTPB1.PriceBookID AND CTPB1.ClientID = @ClientID AND IsDefault = @IsDefault)) THEN 1 ELSE 0 END) AS IsDefault  ");
                    // Both bounds are inclusive. A book with a NULL StartDate or EndDate fails the
                    // comparison in SQL and is left out of this branch.
                    CommandText.AppendLine("FROM Pricebooks WHERE StartDate <= @TodayDate  AND EndDate >= @TodayDate ");
                    CommandText.AppendLine("AND (RestrictByClient IS NULL OR RestrictByClient = 0 OR PriceBooks.ID IN (SELECT PriceBookID FROM ClientsToPriceBooks WHERE ClientID = @ClientID)) ");

                    commandText = CommandText.ToString();
                }

                using (SqlCommand SQLCommand = new SqlCommand(commandText, oConnection))
                {
                    SQLCommand.CommandType = CommandType.Text;
                    // Only the dated query contains parameter placeholders; the ShowAll queries
                    // put the client ID directly into the text.
                    if (!ShowAll)
                    {
                        // The time of day is dropped before the date is sent as a yyyy-MM-dd
                        // string. As a result, a book whose EndDate is midnight of that day still
                        // matches EndDate >= @TodayDate.
                        SQLCommand.Parameters.AddWithValue("@TodayDate", effectiveDate.Date.ToString("yyyy-MM-dd"));
                        SQLCommand.Parameters.AddWithValue("@ClientID", ClientID.ToString());
                        SQLCommand.Parameters.AddWithValue("@IsDefault", "1");
                    }

                    using (SqlDataReader oReader = SQLCommand.ExecuteReader())
                    {
                        while (oReader.Read())
                        {
                            clsPriceBook oPB = new clsPriceBook();

                            oPB.ID = (int)oReader["ID"];
                            oPB.Name = oReader["BookName"].ToString();
                            if (oReader["StartDate"] != System.DBNull.Value) { oPB.StartDate = (DateTime)oReader["StartDate"]; }
                            if (oReader["EndDate"] != System.DBNull.Value) { oPB.EndDate = (DateTime)oReader["EndDate"]; }
                            oPB.BackendName = oReader["BackendName"].ToString();
                            if (oReader["RestrictByClient"] != System.DBNull.Value) { oPB.AvailableForAllClients = !Convert.ToBoolean(oReader["RestrictByClient"]); }
                            // Only the dated query returns an IsDefault column. Reading it after a
                            // ShowAll query would throw, because the reader has no column with
                            // that name.
                            if (!ShowAll) { oPB.IsDefault = Convert.ToBoolean(oReader["IsDefault"]); }

                            PBs.Add(oPB);
                        }
                    }
                }
            }

            return PBs;
        }

        /// <summary>
        /// Runs on a connection the caller has already opened and leaves it open. The reader is
        /// closed before returning so the caller can run another command on that connection. When
        /// no row matches, the object comes back with its defaults.
        /// </summary>
        private clsPriceBook GetPriceBookObjectWithConnection(int ID, SqlConnection oConnection)
        {
            clsPriceBook retval = new clsPriceBook();
            SqlCommand SQLCommand = new SqlCommand("SELECT * FROM PriceBooks WHERE ID = " + ID.ToString(), oConnection);
            SQLCommand.CommandType = CommandType.Text;
            SqlDataReader oReader = SQLCommand.ExecuteReader();
            if (oReader.Read())
            {
                retval.ID = (int)oReader["ID"];
                retval.Name = oReader["BookName"].ToString();
                if (oReader["StartDate"] != System.DBNull.Value) { retval.StartDate = (DateTime)oReader["StartDate"]; }
                if (oReader["EndDate"] != System.DBNull.Value) { retval.EndDate = (DateTime)oReader["EndDate"]; }
                retval.BackendName = oReader["BackendName"].ToString();
            }
            oReader.Close();

            return retval;
        }

        /// <summary>
        /// When no row has this ID, the returned object keeps all its defaults. RestrictByClient
        /// and any default flag are not read here, so AvailableForAllClients and IsDefault also
        /// keep the object's defaults.
        /// </summary>
        public override clsPriceBook GetPriceBookObject(int ID)
        {
            clsPriceBook retval = new clsPriceBook();
            using (SqlConnection oConnection = new SqlConnection())
            {
                oConnection.ConnectionString = sDataBaseLocation;
                oConnection.Open();
                using (SqlCommand SQLCommand = new SqlCommand("SELECT * FROM PriceBooks WHERE ID = " + ID.ToString(), oConnection))
                {
                    SQLCommand.CommandType = CommandType.Text;
                    using (SqlDataReader oReader = SQLCommand.ExecuteReader())
                    {
                        if (oReader.Read())
                        {
                            retval.ID = (int)oReader["ID"];
                            retval.Name = oReader["BookName"].ToString();
                            if (oReader["StartDate"] != System.DBNull.Value) { retval.StartDate = (DateTime)oReader["StartDate"]; }
                            if (oReader["EndDate"] != System.DBNull.Value) { retval.EndDate = (DateTime)oReader["EndDate"]; }
                            retval.BackendName = oReader["BackendName"].ToString();
                        }
                    }
                }
            }
            return retval;
        }

        /// <summary>
        /// Upserts by priceBook.ID in the same way as SaveQuoteHeaderExpandableFied. The catch also
        /// covers UpdateUsersLastServerUpdate, which runs after Update. So the book can already be
        /// stored when this method returns false.
        /// </summary>
        public override bool SavePriceBook(clsPriceBook priceBook)
        {
            bool success = true;
            using (SqlConnection oConnection = new SqlConnection())
            {
                try
                {
                    oConnection.ConnectionString = sDataBaseLocation;
                    oConnection.Open();

                    using (SqlCommand oSQLCommand = new SqlCommand("SELECT * FROM PriceBooks WHERE ID = " + priceBook.ID.ToString(), oConnection))
                    {
                        oSQLCommand.CommandType = CommandType.Text;
                        SqlDataAdapter oDataAdapter = new SqlDataAdapter(oSQLCommand);
                        SqlCommandBuilder cmdBuilder = new SqlCommandBuilder(oDataAdapter);
                        DataSet oDS = new DataSet();
                        oDataAdapter.Fill(oDS, "PriceBooks");

                        DataRow row;
                        bool addRow = false;

                        if (oDS.Tables[0].Rows.Count == 0)
                        {
                            row = oDS.Tables[0].NewRow();
                            addRow = true;
                        }
                        else { row = oDS.Tables[0].Rows[0]; }

                        row["BookName"] = priceBook.Name;
                        // DateTime.MinValue marks an unset date and is stored as NULL. The readers
                        // above skip NULL, so reading the book back leaves the property at
                        // whatever clsPriceBook starts with.
                        if (priceBook.StartDate != DateTime.MinValue) { row["StartDate"] = priceBook.StartDate; }
                        else { row["StartDate"] = DBNull.Value; }
                        if (priceBook.EndDate != DateTime.MinValue) { row["EndDate"] = priceBook.EndDate; }
                        else { row["EndDate"] = DBNull.Value; }
                        row["BackendName"] = priceBook.BackendName;
                        // Stored inverted, so AvailableForAllClients true is written as
                        // RestrictByClient true being false, that is 0.
                        row["RestrictByClient"] = !priceBook.AvailableForAllClients;

                        if (addRow) { oDS.Tables[0].Rows.Add(row); }
                        oDataAdapter.Update(oDS, "PriceBooks");
                    }

                    UpdateUsersLastServerUpdate(oConnection);
                }
                catch
                {
                    success = false;
                }

                // The value is computed before the using block ends, so the connection is disposed
                // only after the result is settled.
                return success;
            }
        }

        /// <summary>
        /// Returns a default template when no row has this TemplateID. NULL columns leave the
        /// matching properties at their defaults.
        /// </summary>
        public override clsTemplate GetTemplateByID(int ID)
        {
            clsTemplate retval = new clsTemplate();
            using (SqlConnection oConnection = new SqlConnection())
            {
                oConnection.ConnectionString = sDataBaseLocation;
                oConnection.Open();
                using (SqlCommand SQLCommand = new SqlCommand("SELECT * FROM Templates WHERE TemplateID = " + ID.ToString(), oConnection))
                {
                    SQLCommand.CommandType = CommandType.Text;
                    using (SqlDataReader oReader = SQLCommand.ExecuteReader())
                    {
                        if (oReader.Read())
                        {
                            retval.ID = (int)oReader["TemplateID"];
                            if (oReader["TemplateName"] != System.DBNull.Value) { retval.Name = oReader["TemplateName"].ToString(); }
                            if (oReader["TemplateDescription"] != System.DBNull.Value) { retval.Description = oReader["TemplateDescription"].ToString(); }
                            if (oReader["Active"] != System.DBNull.Value) { retval.Active = Convert.ToBoolean(oReader["Active"]); }
                            if (oReader["QuoteID"] != System.DBNull.Value) { retval.QuoteID = (Guid)oReader["QuoteID"]; }
                            if (oReader["ClientID"] != System.DBNull.Value) { retval.ClientID = (Guid)oReader["ClientID"]; }
                        }
                    }
                }
            }
            return retval;
        }

        /// <summary>
        /// Updates or inserts by template.ID. For a new row the generated TemplateID is read back
        /// into template.ID as the highest TemplateID with the template's QuoteID.
        /// Always returns true; errors surface as exceptions.
        /// </summary>
        public override bool SaveTemplate(clsTemplate template)
        {
            bool newRow = false;
            using (SqlConnection oConnection = new SqlConnection())
            {
                oConnection.ConnectionString = sDataBaseLocation;
                oConnection.Open();

                using (SqlCommand oSQLCommand = new SqlCommand("SELECT * FROM Templates WHERE TemplateID = " + template.ID.ToString(), oConnection))
                {
                    oSQLCommand.CommandType = CommandType.Text;
                    SqlDataAdapter oDataAdapter = new SqlDataAdapter(oSQLCommand);
                    SqlCommandBuilder cmdBuilder = new SqlCommandBuilder(oDataAdapter);
                    DataSet oDS = new DataSet();
                    oDataAdapter.Fill(oDS, "Templates");

                    // The new row only becomes an insert once it is added to Rows. Update then
                    // sends one INSERT or one UPDATE, depending on whether a row for template.ID
                    // was found.
                    if (oDS != null && oDS.Tables != null && oDS.Tables[0] != null && oDS.Tables[0].Rows != null)
                    {
                        DataRow row;
                        if (oDS.Tables[0].Rows.Count == 0)
                        {
                            row = oDS.Tables[0].NewRow();
                            newRow = true;
                        }
                        else { row = oDS.Tables[0].Rows[0]; }

                        row["TemplateName"] = template.Name;
                        row["TemplateDescription"] = template.Description;
                        row["Active"] = template.Active;
                        row["QuoteID"] = template.QuoteID;
                        // LastUpdated is set to the local machine time on every save, whether the
                        // row is new or existing.
                        row["LastUpdated"] = DateTime.Now;
                        row["ClientID"] = template.ClientID;

                        if (newRow) { oDS.Tables[0].Rows.Add(row); }
                        oDataAdapter.Update(oDS, "Templates");

                        if (newRow)
                        {
                            using (SqlCommand SQLCommand = new SqlCommand("SELECT TemplateID FROM Templates WHERE QuoteID = @QuoteID ORDER BY TemplateID DESC", oConnection))
                            {
                                SQLCommand.CommandType = CommandType.Text;
                                SQLCommand.Parameters.AddWithValue("@QuoteID", template.QuoteID);
                                using (SqlDataReader oReader = SQLCommand.ExecuteReader())
                                {
                                    while (oReader.Read())
                                    {
                                        template.ID = oReader.GetInt32(0);
                                        // Takes the newest match only, if several templates share
                                        // the QuoteID.
                                        break;
                                    }
                                }
                            }
                        }

                        // The stored procedure receives the template's ClientID and is called
                        // after every save, new or existing, on the still-open connection.
                        using (SqlCommand SQLCommand = new SqlCommand("UpdateUserLastUpdateDate", oConnection))
                        {
                            SQLCommand.CommandType = CommandType.StoredProcedure;
                            SQLCommand.Parameters.AddWithValue("@ClientID", template.ClientID);
                            SQLCommand.ExecuteNonQuery();
                        }
                    }
                }
            }
            return true;
        }

        /// <summary>
        /// The rows come from the dbo.GetAllTemplatesForClient stored procedure; the result is an
        /// empty list when it returns nothing.
        /// </summary>
        public override clsTemplateList GetAllTemplatesForClientID(Guid ClientID)
        {
            clsTemplateList retval = new clsTemplateList();
            using (SqlConnection oConnection = new SqlConnection())
            {
                oConnection.ConnectionString = sDataBaseLocation;
                oConnection.Open();
                using (SqlCommand SQLCommand = new SqlCommand("dbo.GetAllTemplatesForClient", oConnection))
                {
                    SQLCommand.CommandType = CommandType.StoredProcedure;
                    SQLCommand.Parameters.AddWithValue("@ClientID", ClientID);
                    using (SqlDataReader oReader = SQLCommand.ExecuteReader())
                    {
                        while (oReader.Read())
                        {
                            clsTemplate tempTemplate = new clsTemplate();
                            tempTemplate.ID = (int)oReader["TemplateID"];
                            if (oReader["TemplateName"] != System.DBNull.Value) { tempTemplate.Name = oReader["TemplateName"].ToString(); }
                            if (oReader["TemplateDescription"] != System.DBNull.Value) { tempTemplate.Description = oReader["TemplateDescription"].ToString(); }
                            if (oReader["Active"] != System.DBNull.Value) { tempTemplate.Active = Convert.ToBoolean(oReader["Active"]); }
                            if (oReader["QuoteID"] != System.DBNull.Value) { tempTemplate.QuoteID = (Guid)oReader["QuoteID"]; }
                            if (oReader["ClientID"] != System.DBNull.Value) { tempTemplate.ClientID = (Guid)oReader["ClientID"]; }
                            retval.Add(tempTemplate);
                        }
                    }
                }
            }
            return retval;
        }

        /// <summary>
        /// Returns an empty string when no row matches. A NULL TemplateName also gives an empty
        /// string, because DBNull.ToString() returns one.
        /// </summary>
        public override string GetTemplateNameByID(int ID)
        {
            string retval = "";
            using (SqlConnection oConnection = new SqlConnection())
            {
                oConnection.ConnectionString = sDataBaseLocation;
                oConnection.Open();
                using (SqlCommand SQLCommand = new SqlCommand("SELECT TemplateName FROM Templates WHERE TemplateID = " + ID.ToString(), oConnection))
                {
                    SQLCommand.CommandType = CommandType.Text;
                    using (SqlDataReader oReader = SQLCommand.ExecuteReader())
                    {
                        if (oReader.Read())
                        {
                            retval = oReader["TemplateName"].ToString();
                        }
                    }
                }
            }
            return retval;
        }

        /// <summary>
        /// Only the first row the reader returns is used. The query has no ORDER BY, so when
        /// several templates share the QuoteID, which one comes back is not defined.
        /// </summary>
        public override clsTemplate GetTemplateByQuoteID(Guid quoteID)
        {
            clsTemplate retval = new clsTemplate();
            using (SqlConnection oConnection = new SqlConnection())
            {
                oConnection.ConnectionString = sDataBaseLocation;
                oConnection.Open();
                using (SqlCommand SQLCommand = new SqlCommand("SELECT * FROM Templates WHERE QuoteID = '" + quoteID.ToString() + "'", oConnection))
                {
                    SQLCommand.CommandType = CommandType.Text;
                    using (SqlDataReader oReader = SQLCommand.ExecuteReader())
                    {
                        if (oReader.Read())
                        {
                            retval.ID = (int)oReader["TemplateID"];
                            if (oReader["TemplateName"] != System.DBNull.Value) { retval.Name = oReader["TemplateName"].ToString(); }
                            if (oReader["TemplateDescription"] != System.DBNull.Value) { retval.Description = oReader["TemplateDescription"].ToString(); }
                            if (oReader["Active"] != System.DBNull.Value) { retval.Active = Convert.ToBoolean(oReader["Active"]); }
                            if (oReader["QuoteID"] != System.DBNull.Value) { retval.QuoteID = (Guid)oReader["QuoteID"]; }
                            if (oReader["ClientID"] != System.DBNull.Value) { retval.ClientID = (Guid)oReader["ClientID"]; }
                        }
                    }
                }
            }
            return retval;
        }

        /// <summary>
        /// Does no database work and returns true for any list.
        /// </summary>
        public override bool AddTemplates(clsTemplateList oList)
        {
            return true;
        }

        /// <summary>
        /// Returns true only when FaxStatusFlag is exactly 1. A NULL flag, any other value or an
        /// unknown QuoteID all give false. The cast assumes the column is read as int.
        /// </summary>
        public override bool FaxSentForQuote(Guid QuoteID)
        {
            bool retval = false;
            using (SqlConnection oConnection = new SqlConnection())
            {
                oConnection.ConnectionString = sDataBaseLocation;
                oConnection.Open();

                using (SqlCommand SQLCommand = new SqlCommand("SELECT FaxStatusFlag FROM Quotes WHERE QuoteID = '" + QuoteID.ToString() + "'", oConnection))
                {
                    SQLCommand.CommandType = CommandType.Text;
                    using (SqlDataReader oReader = SQLCommand.ExecuteReader())
                    {
                        if (oReader.Read())
                        {
                            if (oReader["FaxStatusFlag"] == System.DBNull.Value) { retval = false; }
                            else { retval = ((int)oReader["FaxStatusFlag"] == 1); }
                        }
                    }
                }
            }
            return retval;
        }

        /// <summary>
        /// Value is written unchanged into FaxStatusFlag. The result is true only when exactly one
        /// row changed, so an unknown QuoteID gives false.
        /// </summary>
        public override bool SetFaxSentFlagForQuote(Guid QuoteID, int Value)
        {
            bool retval = false;
            using (SqlConnection oConnection = new SqlConnection())
            {
                oConnection.ConnectionString = sDataBaseLocation;
                oConnection.Open();

                using (SqlCommand SQLCommand = new SqlCommand("UPDATE Quotes SET FaxStatusFlag = " + Value.ToString() + " WHERE QuoteID = '" + QuoteID.ToString() + "'", oConnection))
                {
                    SQLCommand.CommandType = CommandType.Text;
                    retval = SQLCommand.ExecuteNonQuery() == 1;
                }
            }
            return retval;
        }

        /// <summary>
        /// The XML is compressed with Zip.ZipData and sent as a byte array to the SetReportInfoComp
        /// stored procedure. This method catches nothing, so exceptions reach the caller.
        /// </summary>
        public override void SetReportInfoComp(Guid QuoteID, string ReportInfoXML)
        {
            using (SqlConnection oConnection = new SqlConnection())
            {
                oConnection.ConnectionString = sDataBaseLocation;
                oConnection.Open();

                byte[] compressedReportInfoXml = Zip.ZipData(ReportInfoXML);
                using (SqlCommand SQLCommand = new SqlCommand("SetReportInfoComp", oConnection))
                {
                    SQLCommand.CommandType = CommandType.StoredProcedure;
                    SQLCommand.Parameters.AddWithValue("QuoteID", QuoteID);
                    SQLCommand.Parameters.AddWithValue("ReportXML", compressedReportInfoXml);
                    SQLCommand.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Sends a quote report request to the SendReportEmail stored procedure, using a new Guid
        /// as its ID on each call. Priority is always Normal, LineItemID is Guid.Empty, and the
        /// non-quote fields are NULL. The method returns true once the procedure finishes; any
        /// failure comes back as an exception, so false is never returned.
        /// </summary>
        public override bool SendReportEmail(clsQuotation currentQuote, string subject, string emailAddress, string fromEmail, string emailMessage, string reportName, string reportOptionsXML, Guid submittedByUserID)
        {
            bool success = false;
            using (SqlConnection oConnection = new SqlConnection())
            {
                oConnection.ConnectionString = sDataBaseLocation;
                oConnection.Open();

                using (SqlCommand oSQLCommand = new SqlCommand("SendReportEmail", oConnection))
                {
                    oSQLCommand.CommandType = CommandType.StoredProcedure;
                    oSQLCommand.Parameters.AddWithValue("@ID", Guid.NewGuid());
                    oSQLCommand.Parameters.AddWithValue("@QuoteID", currentQuote.QuotationID);
                    oSQLCommand.Parameters.AddWithValue("@LineItemID", Guid.Empty);
                    oSQLCommand.Parameters.AddWithValue("@MessageFrom", fromEmail);
                    oSQLCommand.Parameters.AddWithValue("@MailPriority", Convert.ToInt32(EmailPriority.Normal));
                    oSQLCommand.Parameters.AddWithValue("@Message", emailMessage);
                    oSQLCommand.Parameters.AddWithValue("@MessageSubject", subject);
                    oSQLCommand.Parameters.AddWithValue("@MessageTo", emailAddress);
                    oSQLCommand.Parameters.AddWithValue("@Report", reportName);
                    oSQLCommand.Parameters.AddWithValue("@ReportOptionXML", reportOptionsXML);
                    oSQLCommand.Parameters.AddWithValue("@NonQuoteReportType", DBNull.Value);
                    // AddWithValue cannot infer a binary type from DBNull and would send the
                    // parameter as nvarchar, which the server will not convert to image. So the
                    // type is set explicitly here.
                    oSQLCommand.Parameters.Add("@NonQuoteReportDataSourceXMLComp", SqlDbType.Image).Value = DBNull.Value;
                    oSQLCommand.Parameters.AddWithValue("@SubmittedByUserID", submittedByUserID);
                    oSQLCommand.ExecuteNonQuery();
                }
                success = true;
            }
            return success;
        }

        /// <summary>
        /// Uses the same stored procedure for reports that are not tied to a quote. QuoteID is sent
        /// as NULL, the report type is sent as a byte, and the data source XML is compressed with
        /// Zip.ZipData. Failures surface as exceptions rather than as false.
        /// </summary>
        public override bool SendNonQuoteReportEmail(string messageTo, string messageFrom, string subject, string message, EmailPriority priority, string reportName, string reportOptionsXML, EmailQueueNonQuoteReportTypes reportType, String dataSourceXML)
        {
            bool success = false;
            using (SqlConnection oConnection = new SqlConnection())
            {
                oConnection.ConnectionString = sDataBaseLocation;
                oConnection.Open();

                using (SqlCommand oSQLCommand = new SqlCommand("dbo.SendReportEmail", oConnection))
                {
                    oSQLCommand.CommandType = CommandType.StoredProcedure;
                    oSQLCommand.Parameters.AddWithValue("@ID", Guid.NewGuid());
                    oSQLCommand.Parameters.AddWithValue("@MessageFrom", messageFrom);
                    oSQLCommand.Parameters.AddWithValue("@MailPriority", priority);
                    oSQLCommand.Parameters.AddWithValue("@Message", message);
                    oSQLCommand.Parameters.AddWithValue("@MessageSubject", subject);
                    oSQLCommand.Parameters.AddWithValue("@MessageTo", messageTo);
                    oSQLCommand.Parameters.AddWithValue("@Report", reportName);
                    oSQLCommand.Parameters.AddWithValue("@ReportOptionXML", reportOptionsXML);
                    oSQLCommand.Parameters.AddWithValue("@NonQuoteReportType", Convert.ToByte(reportType));
                    oSQLCommand.Parameters.AddWithValue("@NonQuoteReportDataSourceXMLComp", Zip.ZipData(dataSourceXML));
                    oSQLCommand.Parameters.AddWithValue("@QuoteID", DBNull.Value);
                    oSQLCommand.Parameters.AddWithValue("@LineItemID", Guid.Empty);
                    oSQLCommand.ExecuteNonQuery();
                    success = true;
                }
            }
            return success;
        }

        /// <summary>
        /// Passes ActiveBrandsOnly as false to the overload below. The connection from
        /// GetSqlConnection is disposed as soon as the list is returned.
        /// </summary>
        public override List<int> GetUsersToBrands(Guid UserID)
        {
            using (SqlConnection oConnection = GetSqlConnection())
            {
                return GetUsersToBrands(UserID, false, oConnection);
            }
        }

        /// <summary>
        /// The lock on m_oLockObject lets only one thread at a time run this method on a given
        /// instance. The command runs on the caller's connection, which this method does not open
        /// or close. ActiveBrandsOnly is sent as byte 0 or 1. Rows with a NULL first column are
        /// skipped, and duplicate brand IDs are kept.
        /// </summary>
        List<int> GetUsersToBrands(Guid UserID, bool ActiveBrandsOnly, SqlConnection Conn)
        {
            lock (m_oLockObject)
            {
                List<int> BrandIDs = new List<int>();
                SqlCommand oCommand = new SqlCommand("GetUsersToBrands", Conn);
                oCommand.CommandType = CommandType.StoredProcedure;
                oCommand.Parameters.AddWithValue("@UserID", UserID);
                oCommand.Parameters.AddWithValue("@ActiveBrandsOnly", Convert.ToByte(ActiveBrandsOnly));

                using (SqlDataReader oReader = oCommand.ExecuteReader())
                {
                    while (oReader.Read())
                    {
                        if (!oReader.IsDBNull(0))
                            BrandIDs.Add(oReader.GetInt32(0));
                    }
                }

                return BrandIDs;
            }
        }

        /// <summary>
        /// Gets a connection from GetSqlConnection, hands it to the four-argument overload, and
        /// disposes it once that overload returns its list.
        /// </summary>
        public override List<int> GetClientsToBrands(Guid clientID)
        {
            using (SqlConnection oConnection = GetSqlConnection())
            {
                return GetClientsToBrands(clientID, null, false, oConnection);
            }
        }
    }
}
