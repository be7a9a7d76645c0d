/*
 * Saves and reads a quote's data in SQL Server: the quote's managed accessories, the
 * quote-to-user-and-machine link, quote numbers, line item accessories, discounts, discount codes
 * and cost modifiers, plus lookups for promotions, invoice reports and currencies. Most update
 * methods replace rather than merge. They first delete a line item's or quote's existing child
 * rows and then insert the in-memory collection again, storing an order counter taken from list
 * position. Private methods that take a SqlConnection run on the caller's connection, while most
 * public ones open their own through GetSqlConnection. Rows are inserted either by calling a
 * stored procedure once per item or through a SqlDataAdapter filled with schema only, so that a
 * command builder or stored procedure can write the added rows.
 */
using TormeVex;
using TormeVex.NameValue;
using TormeVex.Quotation;
using ZALDETIA.IDataAccess;
using WeltaRia;
using ResourceSchedulingClassLibrary;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;

namespace ZALDETIA.RemoteDataAccessSQL
{
    public partial class RemoteDataAccessSQL : ARemoteDataAccessSQL
    {
        #region Quotation Managed Accessories
        /// <summary>
        /// Replaces the stored managed accessories of a quote with its in-memory list, using the
        /// caller's connection for both the delete and the insert; it does nothing unless the quote
        /// is marked dirty.
        /// </summary>
        void SaveQuoteAccessoriesManaged(clsQuotation Quote, SqlConnection pplusConn)
        {
            if (Quote.ManagedAccessoriesDirty)
            {
                // The flag is cleared before any database work, so if a command below throws, the
                // quote already reads as clean and a later save skips it unless the flag is set
                // again.
                Quote.ManagedAccessoriesDirty = false; 

                SqlCommand oCommand;
                SqlParameter sqlP;

                //  Clear out all the old managed accessories
                oCommand = new SqlCommand(ManagedAccessory.DeleteCommandString(), pplusConn);
                // The delete is scoped to @QuoteID, so the insert below starts from no rows for
                // this quote and the saved set ends up matching the in-memory list.
                sqlP = new SqlParameter("@QuoteID", SqlDbType.UniqueIdentifier);
                sqlP.Value = Quote.QuotationID;
                oCommand.Parameters.Add(sqlP);
                oCommand.ExecuteNonQuery();

                //  If there's anything in the collection of Managed accessories...
                if (Quote.ManagedAccessories.Count > 0)
                {
                    oCommand = new SqlCommand(ManagedAccessory.CommandString(true), pplusConn);
                    sqlP = new SqlParameter("@QuoteID", SqlDbType.UniqueIdentifier);
                    sqlP.Value = Quote.QuotationID;
                    oCommand.Parameters.Add(sqlP);

                    oCommand.CommandTimeout = CommandTimeOut;
                    oCommand.CommandType = CommandType.Text;

                    SqlDataAdapter myDataAdapter = new SqlDataAdapter(oCommand);
                    DataSet myDataSet = new DataSet();
                    // The SqlCommandBuilder generates the INSERT that Update runs from the schema
                    // that Fill loads; AddWithKey makes Fill bring in the key information the
                    // builder needs.
                    SqlCommandBuilder cBuilder = new SqlCommandBuilder(myDataAdapter);
                    myDataAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey;
                    myDataAdapter.Fill(myDataSet, "QuotesAccessoryManagement");

                    foreach (ManagedAccessory oInfo in Quote.ManagedAccessories)
                    {
                        // Each accessory writes its own columns through FillQuoteDataRow, and
                        // QuoteID is then overwritten from the quote so every row belongs to it.
                        DataRow myRow = myDataSet.Tables[0].NewRow();
                        oInfo.FillQuoteDataRow(ref myRow);
                        myRow["QuoteID"] = Quote.QuotationID;
                        myDataSet.Tables[0].Rows.Add(myRow);
                    }
                    // Only the rows added in the loop are in the Added state, so Update sends one
                    // INSERT per accessory.
                    myDataAdapter.Update(myDataSet, "QuotesAccessoryManagement");
                }
            }
        }
        #endregion

        /// <summary>
        /// Links a quote to a user and a machine through a stored procedure on a fresh connection,
        /// and treats a duplicate-key failure as a link that already exists rather than as an
        /// error.
        /// </summary>
        public override void AddQuoteToUserAndMachine(Guid quoteID, DateTime quoteLastModified, Guid machineID, Guid userID)
        {
            using (SqlConnection conn = GetSqlConnection())
            {
                using (SqlCommand cmd = CreateCommand(conn, "AddQuoteToUserAndMachine", CommandType.StoredProcedure))
                {
                    cmd.Parameters.AddWithValue("@QuoteID", quoteID);
                    cmd.Parameters.AddWithValue("@MachineID", machineID);
                    cmd.Parameters.AddWithValue("@UserID", userID);

                    // DateTime.MinValue stands for no timestamp, and in that case
                    // @QuoteLastModified is not sent at all.
                    if (quoteLastModified != DateTime.MinValue)
                    {
                        cmd.Parameters.AddWithValue("@QuoteLastModified", quoteLastModified);
                    }

                    try
                    {
                        cmd.ExecuteNonQuery();
                    }
                    catch (SqlException eSQL)
                    {
                        // Error 2627 causes one retry of the same command with the same
                        // parameters; if the retry fails with 2627 again, the error is ignored and
                        // the method returns normally.
                        if (eSQL.Number /* ErrorCode */ == 2627) // Duplicate Key Error
                        {
                            // No one cares, pretty much.
                            try
                            {
                                cmd.ExecuteNonQuery();
                            }
                            catch (SqlException eSQL2)
                            {
                                if (eSQL2.Number /* ErrorCode */ != 2627) // Duplicate Key Error
                                {
                                    // This bare throw rethrows eSQL2, the retry's exception,
                                    // because it sits in the innermost active catch.
                                    throw;
                                }
                            }
                        }
                        else
                        {
                            // Any SQL error other than 2627 on the first attempt propagates
                            // unchanged, and exceptions that are not SqlException are never caught
                            // here.
                            throw;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Reads the next quote number from the getNextQuoteNumber procedure on the caller's
        /// connection and returns it as a string, or "" when the procedure returns no rows.
        /// </summary>
        public string GetNextQuoteNumber(SqlConnection pplusConn)
        {
            DataSet myDataSet;
            int NextQuoteNumber = 0;
            string sRet = "";
            SqlDataAdapter myDataAdapter = new SqlDataAdapter(new SqlCommand("getNextQuoteNumber", pplusConn) { CommandType = CommandType.StoredProcedure, CommandTimeout = CommandTimeOut });
            myDataSet = new DataSet();
            SqlCommandBuilder cBuilder = new SqlCommandBuilder(myDataAdapter);
            myDataAdapter.Fill(myDataSet, "QuoteNumber");
            //  There should only be one number back and it's located on row0, item 0
            if (myDataSet.Tables[0].Rows.Count > 0)
            {
                // The cast needs the first column to be a SQL int, and a value of 1042 becomes
                // "1042"; a bigint or null value there throws InvalidCastException.
                NextQuoteNumber = (int)myDataSet.Tables[0].Rows[0][0];
                sRet = NextQuoteNumber.ToString();
            }
            return sRet;
        }

        /// <summary>
        /// Returns the integer key of a line item, or null while the deferred LineItems conversion
        /// has not completed, so callers have to treat null as meaning that integer IDs are not yet
        /// available.
        /// </summary>
        private long? GetLineItemIDInt(Guid lineItemID, SqlConnection conn)
        {
            long? lng = null;
            if (HasDeferredConversionCompleted(DeferredConversion.LineItems, conn))
            {
                using (SqlCommand cmd = new SqlCommand("SELECT LineItemIDInt FROM LineItems WHERE LineItemID = @LineItemID", conn))
                {
                    cmd.CommandType = CommandType.Text;
                    cmd.Parameters.Add("@LineItemID", SqlDbType.UniqueIdentifier).Value = lineItemID;

                    using (SqlDataReader sqlReader = cmd.ExecuteReader())
                    {
                        sqlReader.Read();
                        // Convert.ToInt64 accepts either an int or a bigint column here.
                        lng = Convert.ToInt64(sqlReader["LineItemIDInt"]);
                    }
                }
            }
            return lng;
        }

        /// <summary>
        /// Handles a cancelled line item by returning its inventory and then marking it Closed,
        /// both in the database and on the in-memory object, all on the caller's connection.
        /// </summary>
        private void UpdateInventoryAndStatusForCanceledLine(clsLineItem lineItem, SqlConnection cpConn)
        {
            // Inventory and manufacturing status are updated only in a Calnovio environment.
            // Elsewhere a cancelled line is left untouched here.
            if (ApplicationDatabaseSchema.IsCalnovioEnvironment(cpConn, ref m_IsCalnovioEnvironment))
            {
                // Inventory is reprocessed first, with LineItemStatusChanged as the transaction
                // source, and the manufacturing status is written afterwards; both procedures run
                // in this order on the same connection.
                using (SqlCommand cmd = new SqlCommand("ReOrderDataToInventory", cpConn))
                {
                    cmd.CommandType = CommandType.StoredProcedure;

                    CreateParams(cmd, "@LineItemID", SqlDbType.UniqueIdentifier, lineItem.LineItemID);
                    CreateParams(cmd, "@TransactionSource", SqlDbType.Int, (int)(InventoryTransactionSources.LineItemStatusChanged));

                    cmd.ExecuteNonQuery();
                }

                using (SqlCommand cmd = new SqlCommand("UpdateManufacturingStatus", cpConn))
                {
                    cmd.CommandType = CommandType.StoredProcedure;

                    CreateParams(cmd, "@LineItemID", SqlDbType.UniqueIdentifier, lineItem.LineItemID);
                    CreateParams(cmd, "@ManufacturingStatus", SqlDbType.Int, (int)CommonLibrary.Quotation.ManufacturingStatus.Closed);

                    cmd.ExecuteNonQuery();
                }
                // The in-memory status is set only after both procedures succeed, so an exception
                // above leaves the object's status unchanged.
                lineItem.ManufacturingStatus = (int)CommonLibrary.Quotation.ManufacturingStatus.Closed;
            }
        }

        #region Return Product Feature
        // In QuoteMaker, To make it clearer about the current return LIM status and actual return LIM target;
        // Reset lineitemmaster.returnlim status to NONE when any active lineitem that belong to this reference return LIM is deleted
        private void UpdateReturnLIMForCanceledLine(clsLineItemMaster oLIM, SqlConnection pplusConn)
        {
            // If it's not returned LIM, won't do anything.
            SqlCommand updateCMD = new SqlCommand("CanResetReturnLimOnSourceLIM", pplusConn) { CommandType = CommandType.StoredProcedure };
            // The procedure's scalar result decides whether a reset happens, and Convert.ToBoolean
            // turns a null result into false, which leaves everything unchanged.
            updateCMD.Parameters.AddWithValue("@LineItemMasterID", oLIM.LineItemMasterID);
            if (Convert.ToBoolean(updateCMD.ExecuteScalar()))
            {
                // Guid.Empty means the master has no source, so there is nothing to reset.
                if (oLIM.SourceLineItemMaster != Guid.Empty)
                {
                    clsLineItemMaster oSourceLIM = new clsLineItemMaster();
                    oSourceLIM.LineItemMasterID = oLIM.SourceLineItemMaster;
                    // The source master is loaded in full before ReturnLIM is changed, so the save
                    // below writes back its current data with only ReturnLIM set to NONE.
                    LoadLineItemMaster(ref oSourceLIM);
                    oSourceLIM.ReturnLIM = ReturnLIMTypes.NONE;
                    // Pass quoteID for the following function call so that the codes do not need to execute the query against line item again.
                    Guid quoteID = GetQuoteIDFromLineItemMaster(oSourceLIM.LineItemMasterID);
                    AddSmartLineItemMaster(quoteID, oSourceLIM);
                }
            }
        }
        #endregion

        /// <summary>
        /// Returns the promotion's name, or an empty string when no row comes back or the name is
        /// null; it opens its own connection from m_sFENMEROConnectionNoEnlist rather than using
        /// GetSqlConnection.
        /// </summary>
        public override string GetPromotionName(int PromotionID)
        {
            string sRet = string.Empty;
            using (SqlConnection dbConn = new SqlConnection(m_sFENMEROConnectionNoEnlist)) 
            {
                dbConn.Open();

                SqlCommand commandGetPromotionName = new SqlCommand("GetPromotionName", dbConn);
                commandGetPromotionName.CommandType = System.Data.CommandType.StoredProcedure;
                commandGetPromotionName.Parameters.AddWithValue("@PromotionID", PromotionID);
                using (SqlDataReader reader = commandGetPromotionName.ExecuteReader())
                {
                    if (reader.Read() && !reader.IsDBNull(0))
                    {
                        sRet = reader.GetString(0);
                    }
                }
            }
            return sRet;
        }

        #region Invoice Reports
        /// <summary>
        /// Builds a map from ReportID to Name for the invoice reports and writes the default
        /// report's ID into defaultReport; when no row is flagged, defaultReport keeps whatever
        /// value the caller passed in.
        /// </summary>
        public override System.Collections.Generic.Dictionary<string, string> GetInvoiceReports(ref string defaultReport)
        {
            Dictionary<string, string> dicReports = new Dictionary<string, string>();
            using (SqlConnection conn = GetSqlConnection())
            {
                using (SqlCommand cmd = new SqlCommand("GetAllMPInvoiceReports", conn))
                {
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.CommandTimeout = CommandTimeOut;
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            // A row with a null Name is left out of the map but can still be
                            // picked as the default below, so defaultReport may hold an ID that is
                            // missing from the dictionary.
                            if (reader["Name"] != System.DBNull.Value)
                            {
                                // Dictionary.Add throws ArgumentException when two rows share a
                                // ReportID.
                                dicReports.Add(reader["ReportID"].ToString(), reader["Name"].ToString());
                            }
                            // Only the value 1 marks a default, and when several rows are flagged
                            // the last one read wins: rows (3, flag 1) followed by (7, flag 1)
                            // give defaultReport "7".
                            if (reader["IsDefaultInvoiceReport"] != System.DBNull.Value && Convert.ToInt32(reader["IsDefaultInvoiceReport"]) == 1)
                            {
                                defaultReport = reader["ReportID"].ToString();
                            }
                        }
                    }
                }
            }
            return dicReports;
        }

        /// <summary>
        /// Returns the invoice report ID assigned to a client, or the default report ID if the
        /// lookup fails for any reason.
        /// </summary>
        public override string GetClientToMPInvoiceReport(Guid clientID)
        {
            string report = "";
            using (SqlConnection conn = GetSqlConnection())
            {
                using (SqlCommand cmd = new SqlCommand("GetClientToMPInvoiceReport", conn))
                {
                    CreateParams(cmd, "@ClientID", SqlDbType.UniqueIdentifier, clientID);
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.CommandTimeout = CommandTimeOut;
                    try
                    {
                        // When the procedure returns no row, ExecuteScalar returns null and
                        // ToString throws, so that case also lands in the catch.
                        report = cmd.ExecuteScalar().ToString();
                    }
                    catch
                    {
                        // The fallback opens a second connection through GetInvoiceReports and
                        // yields "" when no report is flagged as the default.
                        string defaultReport = "";
                        GetInvoiceReports(ref defaultReport);
                        report = defaultReport;
                    }
                }
            }
            return report;
        }

        public override void UpdateClientToMPInvoiceReport(Guid clientID, string reportID)
        {
            using (SqlConnection conn = GetSqlConnection())
            {
                using (SqlCommand cmd = new SqlCommand("UpdateClientToMPInvoiceReport", conn))
                {
                    CreateParams(cmd, "@ClientID", SqlDbType.UniqueIdentifier, clientID);
                    // reportID has to be a numeric string: "12" is sent as 12, null becomes 0
                    // through Convert.ToInt32, and text such as "abc" throws FormatException
                    // before the procedure runs.
                    CreateParams(cmd, "@ReportID", SqlDbType.Int, Convert.ToInt32(reportID));
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.CommandTimeout = CommandTimeOut;
                    cmd.ExecuteNonQuery();
                }
            }
        }
        #endregion Invoice Reports

        #region Currencies
        /// <summary>
        /// Builds a map from CurrencyID to name and writes the default currency's ID into
        /// defaultCurrencyID; when no row is flagged, the caller's value is kept.
        /// </summary>
        public override System.Collections.Generic.Dictionary<int, string> GetCurrencies(ref int defaultCurrencyID)
        {
            Dictionary<int, string> currencies = new Dictionary<int, string>();
            using (SqlConnection conn = GetSqlConnection())
            {
                using (SqlCommand cmd = new SqlCommand("GetCurrencies", conn))
                {
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.CommandTimeout = CommandTimeOut;
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            // Rows missing either the ID or the name are skipped entirely,
                            // including for the choice of default, and a repeated CurrencyID makes
                            // Dictionary.Add throw.
                            if (reader["CurrencyID"] != System.DBNull.Value && reader["CurrencyName"] != System.DBNull.Value)
                            {
                                currencies.Add(Convert.ToInt32(reader["CurrencyID"]), reader["CurrencyName"].ToString());

                                // When several rows are flagged, the last one read sets
                                // defaultCurrencyID.
                                if (reader["IsDefaultCurrency"] != System.DBNull.Value && Convert.ToBoolean(reader["IsDefaultCurrency"]) == true)
                                {
                                    defaultCurrencyID = Convert.ToInt32(reader["CurrencyID"]);
                                }
                            }
                        }
                    }
                }
            }
            return currencies;
        }
        #endregion Currencies

        #region Line Item Managed Accessories
        /// <summary>
        /// Replaces a line item's managed accessories by deleting the existing rows and then
        /// inserting the in-memory list in batches through a stored procedure.
        /// </summary>
        private void UpdateLineItemManagedAccessories(clsLineItem oLI, SqlConnection pplusConn)
        {
            DeleteLineItemManagedAccessories(oLI.LineItemID, pplusConn);

            // The WHERE 1=0 query returns only the column schema and no rows, which gives an empty
            // table to add the new rows to.
            SqlDataAdapter myDataAdapter = new SqlDataAdapter(new SqlCommand("Select * from LineItemAccessoryManagement where 1=0", pplusConn) { CommandTimeout = CommandTimeOut, CommandType = CommandType.Text });
            DataSet myDataSet = new DataSet();
            SqlCommandBuilder cBuilder = new SqlCommandBuilder(myDataAdapter);
            myDataAdapter.Fill(myDataSet, "LineItemAccessoryManagement");

            // An UpdateBatchSize of 0 lets the adapter send the inserts in the largest batch the
            // server can handle; batching needs the UpdatedRowSource None set below, because
            // nothing is read back into the rows.
            myDataAdapter.UpdateBatchSize = 0;
            myDataAdapter.InsertCommand = new SqlCommand("dbo.UpdateLineItemManagedAccessories", pplusConn);
            myDataAdapter.InsertCommand.CommandType = System.Data.CommandType.StoredProcedure;
            myDataAdapter.InsertCommand.UpdatedRowSource = System.Data.UpdateRowSource.None;
            // Each parameter is bound to the DataTable column of the same name, so Update fills
            // the parameters from every added row and the stored procedure performs the insert.
            myDataAdapter.InsertCommand.Parameters.AddRange(
                        new System.Data.SqlClient.SqlParameter[]{
                        new System.Data.SqlClient.SqlParameter("@LineItemID", System.Data.SqlDbType.UniqueIdentifier, 8, "LineItemID"),
                        new System.Data.SqlClient.SqlParameter("@ManagedAccessoryCode", System.Data.SqlDbType.VarChar, 50, "ManagedAccessoryCode"),
                        new System.Data.SqlClient.SqlParameter("@PackageSeparate", System.Data.SqlDbType.Bit, 1, "PackageSeparate"),
                        new System.Data.SqlClient.SqlParameter("@LockOutServiceFlag", System.Data.SqlDbType.Bit, 1, "LockOutServiceFlag"),
                        new System.Data.SqlClient.SqlParameter("@Type", System.Data.SqlDbType.TinyInt, 1, "Type")
                        });

            DataRow newRow;
            List<string> codelist = new List<string>();
            // The detailed information list takes priority. When it has entries, the codes are
            // saved as Manual with their own flags and the plain code list is ignored; otherwise
            // the code list is saved as Automatic with both flags set to false.
            if (oLI.ManagedAccessoryInformationList != null && oLI.ManagedAccessoryInformationList.Count > 0)
            {
                foreach (LineItemManagedAccessoryInformation managedAccessoryInfo in oLI.ManagedAccessoryInformationList)
                {
                    // codelist drops repeated codes and keeps the first one: codes A, B, A produce
                    // two rows, A and B, and with the detailed list the first A's flags are the
                    // ones saved.
                    if (!codelist.Contains(managedAccessoryInfo.ManagedAccessoryCode))
                    {
                        newRow = myDataSet.Tables[0].NewRow();
                        newRow["LineItemID"] = oLI.LineItemID;
                        newRow["ManagedAccessoryCode"] = managedAccessoryInfo.ManagedAccessoryCode;
                        newRow["PackageSeparate"] = managedAccessoryInfo.PackageSeparate;
                        newRow["LockOutServiceFlag"] = managedAccessoryInfo.LockOutServiceFlag;
                        newRow["Type"] = Convert.ToInt32(AccessoryManagementType.Manual);
                        myDataSet.Tables[0].Rows.Add(newRow);
                        codelist.Add(managedAccessoryInfo.ManagedAccessoryCode);
                    }
                }
            }
            else
            {
                foreach (string item in oLI.ManagedAccessoryCodeList)
                {
                    if (!codelist.Contains(item))
                    {
                        newRow = myDataSet.Tables[0].NewRow();
                        newRow["LineItemID"] = oLI.LineItemID;
                        newRow["ManagedAccessoryCode"] = item;
                        newRow["PackageSeparate"] = false;
                        newRow["LockOutServiceFlag"] = false;
                        newRow["Type"] = Convert.ToInt32(AccessoryManagementType.Automatic);
                        myDataSet.Tables[0].Rows.Add(newRow);
                        codelist.Add(item);
                    }
                }
            }

            // Only added rows exist in the table, so Update calls
            // dbo.UpdateLineItemManagedAccessories for each row.
            myDataAdapter.Update(myDataSet, "LineItemAccessoryManagement");
        }

        /// <summary>
        /// Removes every managed accessory row for the line item; UpdateLineItemManagedAccessories
        /// calls it before inserting again.
        /// </summary>
        private void DeleteLineItemManagedAccessories(Guid LineItemID, SqlConnection pplusConn)
        {
            SqlCommand cmd = new SqlCommand("dbo.DeleteLineItemManagedAccessories", pplusConn) { CommandTimeout = CommandTimeOut, CommandType = CommandType.StoredProcedure };
            cmd.Parameters.AddWithValue("@LineItemID", LineItemID);
            cmd.ExecuteNonQuery();
        }

        /// <summary>
        /// Rebuilds both accessory lists on the line item from the database and sorts the rows by
        /// the type in column 2; columns 0 to 3 are read as the code, PackageSeparate, the type and
        /// LockOutServiceFlag.
        /// </summary>
        private void LoadLineItemManagedAccessoriesInformation(clsLineItem LI, SqlConnection pplusConn)
        {
            List<string> codelist = new List<string>();
            LineItemManagedAccessoryInformationList managedAccessoryInfoList = new LineItemManagedAccessoryInformationList();

            using (SqlCommand cmd = new SqlCommand("dbo.LoadLineItemManagedAccessoriesInformation", pplusConn))
            {
                cmd.CommandTimeout = CommandTimeOut;
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Parameters.AddWithValue("@LineItemID", LI.LineItemID);
                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        // Below is to avoid the exception "Unable to cast object of type 'System.DBNull' to type System.Int32"
                        // If ColumnType is non-equal to 0 or 1, it wouldn't go to the following "if".
                        string managedAccessoryCode = reader[0].ToString();
                        Object objType = reader[2];
                        bool isNull;
                        bool isManual = false;
                        // A null type counts both ways, so the code goes into the plain list and
                        // also gets a detailed entry. Type 0 goes only to the plain list, type 1
                        // only to the detailed list, and any other value to neither.
                        if (objType == Convert.DBNull)
                        {
                            isNull = true;
                            isManual = true;
                        }
                        else
                        {
                            int data = Convert.ToInt32(objType);
                            isNull = data == 0;
                            isManual = data == 1;
                        }

                        if (isNull)
                        {
                            codelist.Add(managedAccessoryCode);
                        }
                        if (isManual)
                        {
                            LineItemManagedAccessoryInformation managedAccessoryInfo = new LineItemManagedAccessoryInformation();
                            managedAccessoryInfo.ManagedAccessoryCode = managedAccessoryCode;
                            objType = reader[1];
                            // A null flag column reads as false.
                            managedAccessoryInfo.PackageSeparate = objType != Convert.DBNull && Convert.ToBoolean(objType) == true;
                            objType = reader[3];
                            managedAccessoryInfo.LockOutServiceFlag = objType != Convert.DBNull && Convert.ToBoolean(objType) == true;
                            managedAccessoryInfoList.Add(managedAccessoryInfo);
                        }
                    }
                }
            }
            // Both lists are replaced rather than merged, so whatever the line item held before is
            // discarded, and with no rows both lists end up empty.
            LI.ManagedAccessoryCodeList = codelist;
            LI.ManagedAccessoryInformationList = managedAccessoryInfoList;
        }
        #endregion

        #region Line Item Discounts
        /// <summary>
        /// Replaces a line item's discounts: all of them are deleted, and then each discount is
        /// inserted in list order through dbo.AddLineItemDiscount on the caller's connection.
        /// </summary>
        private void UpdateDiscounts(clsLineItem oLI, SqlConnection pplusConn, DateTime quoteLastModified)
        {
            // DiscountOrder records the list position starting at 0, so discounts X, Y and Z are
            // stored with orders 0, 1 and 2.
            int DiscountOrder = 0;
            DeleteLineItemDiscounts(oLI.LineItemID, pplusConn);
            SqlCommand myProc = new SqlCommand("dbo.AddLineItemDiscount", pplusConn);
            myProc.CommandType = CommandType.StoredProcedure;

            foreach (clsNameValueVisible disc in oLI.Discounts)
            {
                // Every insert gets a new ID, so the saved rows never keep IDs from an earlier
                // save.
                myProc.Parameters.AddWithValue("@ID", System.Guid.NewGuid());
                myProc.Parameters.AddWithValue("@LineItemID", oLI.LineItemID);
                myProc.Parameters.AddWithValue("@DiscountName", disc.Name);
                myProc.Parameters.AddWithValue("@DiscountValue", Convert.ToSingle(disc.Value));
                myProc.Parameters.AddWithValue("@DiscountVisible", disc.Visible);
                myProc.Parameters.AddWithValue("@DiscountOrder", DiscountOrder);
                myProc.Parameters.AddWithValue("@DiscountCustom", disc.Custom);
                myProc.Parameters.AddWithValue("@DiscountOverRide", disc.Override);
                myProc.Parameters.AddWithValue("@ModOverrideType", Convert.ToInt32(disc.ModOverrideType));

                // An empty OriginalValue falls back to Value, so a discount with Value "10" and no
                // original value stores 10 in both columns.
                if (disc.OriginalValue.Length > 0)
                {
                    myProc.Parameters.AddWithValue("@DiscountOriginalValue", Convert.ToSingle(disc.OriginalValue));
                }
                else
                {
                    myProc.Parameters.AddWithValue("@DiscountOriginalValue", Convert.ToSingle(disc.Value));
                }

                // Optional values are sent only when they are set; a negative SequenceID, an empty
                // or null Grouper, or a PromotionID of 0 leaves the matching parameter out of the
                // call.
                if (disc.SequenceID >= 0)
                {
                    myProc.Parameters.AddWithValue("@SequenceID", disc.SequenceID);
                }

                if (disc.Grouper != null && disc.Grouper.Length > 0)
                {
                    myProc.Parameters.AddWithValue("@Grouper", disc.Grouper);
                }

                if (disc.PromotionID != 0)
                {
                    myProc.Parameters.AddWithValue("@PromotionID", disc.PromotionID);
                }

                myProc.Parameters.AddWithValue("@QuoteLastModified", quoteLastModified);

                myProc.ExecuteNonQuery();
                DiscountOrder += 1;
                // The parameters are rebuilt for each discount because the optional ones vary, and
                // clearing them stops one discount's values from carrying into the next call.
                myProc.Parameters.Clear();
            }
        }

        private void DeleteLineItemDiscountCodes(Guid LineItemID, SqlConnection pplusConn)
        {
            SqlCommand cmd = new SqlCommand("dbo.DeleteLineItemDiscountCodes", pplusConn) { CommandType = CommandType.StoredProcedure };
            cmd.Parameters.AddWithValue("@LineItemID", LineItemID);
            cmd.ExecuteNonQuery();
        }

        private void DeleteLineItemDiscounts(Guid LineItemID, SqlConnection pplusConn)
        {
            SqlCommand cmd = new SqlCommand("dbo.DeleteLineItemDiscounts", pplusConn) { CommandTimeout = CommandTimeOut, CommandType = CommandType.StoredProcedure };
            cmd.Parameters.AddWithValue("@LineItemID", LineItemID);
            cmd.ExecuteNonQuery();
        }

        /// <summary>
        /// Replaces a line item's discount codes and, when any code has pricing modifiers, the
        /// links from codes to modifiers, using schema-only fills and command builders on the
        /// caller's connection.
        /// </summary>
        private void UpdateDiscountCodes(clsLineItem oLI, SqlConnection pplusConn, DateTime quoteLastModified)
        {
            bool hasPricingModifiers = false;

            DeleteLineItemDiscountCodes(oLI.LineItemID, pplusConn);
            // With no codes the method stops right after the delete, so the line item ends with no
            // stored codes and no modifier rows are written.
            if (oLI.DiscountCodes.Count == 0)
            {
                return;
            }

            SqlDataAdapter myDataAdapterDCs = new SqlDataAdapter(new SqlCommand("Select * from LineItemDiscountCodes where 1=0", pplusConn) { CommandTimeout = CommandTimeOut, CommandType = CommandType.Text });
            DataSet myDataSetDCs = new DataSet();
            SqlCommandBuilder cBuilderDCs = new SqlCommandBuilder(myDataAdapterDCs);
            // AddWithKey loads the table's key so the SqlCommandBuilder can generate the INSERT
            // that Update uses.
            myDataAdapterDCs.MissingSchemaAction = MissingSchemaAction.AddWithKey;
            myDataAdapterDCs.Fill(myDataSetDCs, "LineItemDiscountCodes");

            DataTable dtDcs = myDataSetDCs.Tables[0];
            DataRowCollection drcDcs = dtDcs.Rows;
            DataRow myRow;

            Guid lineItemId = oLI.LineItemID;

            foreach (DiscountCode discountCode in oLI.DiscountCodes)
            {
                myRow = dtDcs.NewRow();

                myRow["ID"] = System.Guid.NewGuid();
                myRow["LineItemID"] = lineItemId;
                myRow["Name"] = discountCode.Name;
                myRow["AutoGenerated"] = discountCode.AutoGenerated;
                myRow["QuoteLastModified"] = quoteLastModified;

                drcDcs.Add(myRow);

                // The flag only decides whether the second table is written at all; each code's
                // modifiers are written in the loop further down.
                if ((discountCode.GetPricingModifiersCount() > 0) == true)
                {
                    hasPricingModifiers = true;
                }
            }

            myDataAdapterDCs.Update(myDataSetDCs, "LineItemDiscountCodes");

            if (hasPricingModifiers)
            {
                // The link table gets one row per modifier of each code: code D1 with modifiers M1
                // and M2 plus code D2 with none produce two rows, both naming D1.
                myDataAdapterDCs = new SqlDataAdapter(new SqlCommand("SELECT * FROM LineItemDiscountCodeToPriceMod WHERE 1=0", pplusConn) { CommandTimeout = CommandTimeOut, CommandType = CommandType.Text });
                myDataSetDCs = new DataSet();
                cBuilderDCs = new SqlCommandBuilder(myDataAdapterDCs);
                myDataAdapterDCs.MissingSchemaAction = MissingSchemaAction.AddWithKey;
                myDataAdapterDCs.Fill(myDataSetDCs, "LineItemDiscountCodeToPriceMod");

                dtDcs = myDataSetDCs.Tables[0];
                drcDcs = dtDcs.Rows;

                foreach (DiscountCode discountCode in oLI.DiscountCodes)
                {
                    string discountCodeName = discountCode.Name;

                    foreach (string priceMod in discountCode.GetPricingModifiers())
                    {
                        myRow = dtDcs.NewRow();

                        myRow["ID"] = System.Guid.NewGuid();
                        myRow["LineItemID"] = lineItemId;
                        myRow["DiscountCode"] = discountCodeName;
                        myRow["PriceMod"] = priceMod;
                        myRow["QuoteLastModified"] = quoteLastModified;

                        drcDcs.Add(myRow);
                    }
                }

                myDataAdapterDCs.Update(myDataSetDCs, "LineItemDiscountCodeToPriceMod");
            }
        }
        #endregion

        #region Line Item Costs
        /// <summary>
        /// Replaces a line item's cost modifiers: the existing ones are deleted, and then each one
        /// is inserted in list order through dbo.AddLineItemCostMod.
        /// </summary>
        private void UpdateCostMods(clsLineItem oLI, SqlConnection pplusConn)
        {
            int costModOrder = 0;

            //  First Update any costmods
            DeleteLineItemCostMods(oLI.LineItemID, pplusConn);
            SqlCommand commandAddCostMod = new SqlCommand("dbo.AddLineItemCostMod", pplusConn);
            commandAddCostMod.CommandType = CommandType.StoredProcedure;
            commandAddCostMod.Parameters.Add("@LineItemID", SqlDbType.UniqueIdentifier);
            // The SQL type of @ModName and @ModItemNumber comes from
            // DetermineI18NStatus.GetVarCharType for this connection string.
            commandAddCostMod.Parameters.Add("@ModName", DetermineI18NStatus.GetVarCharType(this.ConnectionString));
            commandAddCostMod.Parameters.Add("@ModValue", SqlDbType.Money);
            commandAddCostMod.Parameters.Add("@ModQuantity", SqlDbType.Float);
            commandAddCostMod.Parameters.Add("@ModVisible", SqlDbType.Int);
            commandAddCostMod.Parameters.Add("@ModOrder", SqlDbType.Int);
            commandAddCostMod.Parameters.Add("@Custom", SqlDbType.Int);
            commandAddCostMod.Parameters.Add("@OverRide", SqlDbType.Int);
            commandAddCostMod.Parameters.Add("@ModOverrideType", SqlDbType.TinyInt);
            commandAddCostMod.Parameters.Add("@ModItemNumber", DetermineI18NStatus.GetVarCharType(this.ConnectionString));
            commandAddCostMod.Parameters.Add("@SequenceID", SqlDbType.Int);

            // The parameters are declared once and every value is assigned again for each item, so
            // nothing carries over between items; optional values are set to DBNull rather than
            // left out, unlike in UpdateDiscounts.
            foreach (clsNameValueVisible costMod in oLI.CostMods)
            {
                // Set the parameters
                commandAddCostMod.Parameters["@LineItemID"].Value = oLI.LineItemID;
                commandAddCostMod.Parameters["@ModName"].Value = costMod.Name;
                commandAddCostMod.Parameters["@ModValue"].Value = Convert.ToSingle(costMod.Value);
                commandAddCostMod.Parameters["@ModQuantity"].Value = costMod.ModQuantity;
                commandAddCostMod.Parameters["@ModVisible"].Value = costMod.Visible;
                commandAddCostMod.Parameters["@ModOrder"].Value = costModOrder;
                commandAddCostMod.Parameters["@Custom"].Value = costMod.Custom;
                commandAddCostMod.Parameters["@OverRide"].Value = costMod.Override;
                commandAddCostMod.Parameters["@ModOverrideType"].Value = Convert.ToInt32(costMod.ModOverrideType);
                // An empty or null item number is stored as NULL, and so is a negative SequenceID
                // below.
                if ((costMod.ModItemNumber != null) && costMod.ModItemNumber.Length > 0)
                {
                    commandAddCostMod.Parameters["@ModItemNumber"].Value = costMod.ModItemNumber;
                }
                else
                {
                    commandAddCostMod.Parameters["@ModItemNumber"].Value = DBNull.Value;
                }

                if (costMod.SequenceID >= 0)
                {
                    commandAddCostMod.Parameters["@SequenceID"].Value = costMod.SequenceID;
                }
                else
                {
                    commandAddCostMod.Parameters["@SequenceID"].Value = DBNull.Value;
                }

                commandAddCostMod.ExecuteNonQuery();
                // costModOrder counts from 0 in list order, the same way DiscountOrder does for
                // discounts.
                costModOrder += 1;
            }
        }
        #endregion
    }
}
