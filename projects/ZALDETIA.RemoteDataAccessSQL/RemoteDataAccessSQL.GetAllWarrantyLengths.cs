/*
 * Reads and writes warranties, warranty lengths, client-to-warranty links, line item warranties,
 * integration groups, product types, sales territories, template trees and quote payments in SQL
 * Server, mostly through stored procedures and a few text queries. Public overrides get their
 * connection from GetSqlConnection and dispose it on return. The private helpers that take a
 * SqlConnection run on the caller's connection, so they can take part in a larger load or save.
 * Saves and deletes of warranties, warranty lengths and product types then call
 * UpdateUsersLastServerUpdate on that same connection. Template loading recurses through option
 * quotes on one connection, and payment saving stores plain payments before refunds so refunds can
 * be linked to newly assigned payment IDs.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Data;
using System.Data.SqlClient;
using TormeVex;
using TormeVex.Quotation;

namespace ZALDETIA.RemoteDataAccessSQL
{
    public partial class RemoteDataAccessSQL : IDataAccess.ARemoteDataAccessSQL
    {
        #region Warranty Methods
        /// <summary>
        /// Runs the GetAllWarrantyLengths procedure and adds one WarrantyLength per returned row,
        /// handing SetData the reader positioned on that row; no rows gives an empty list, never
        /// null.
        /// </summary>
        public override WarrantyLengthList GetAllWarrantyLengths()
        {
            WarrantyLengthList cWarrantyLengths = new WarrantyLengthList();

            // The nested using blocks dispose the reader, then the command, then the connection,
            // even if SetData or a read throws partway through.
            using (SqlConnection pplusConn = GetSqlConnection())
            {
                using (SqlCommand pplusComm = new SqlCommand("GetAllWarrantyLengths", pplusConn))
                {
                    pplusComm.CommandTimeout = CommandTimeOut;
                    pplusComm.CommandType = CommandType.StoredProcedure;
                    using (SqlDataReader reader = pplusComm.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            WarrantyLength oWarrantyLength = new WarrantyLength();
                            oWarrantyLength.SetData(reader);
                            cWarrantyLengths.Add(oWarrantyLength);
                        }
                    }
                }
            }

            return cWarrantyLengths;
        }

        public override WarrantyLengthList GetWarrantyLengthsForWarranty(int WarrantyID)
        {
            WarrantyLengthList cWarrantyLengths = new WarrantyLengthList();
            using (SqlConnection pplusConn = GetSqlConnection())
            {
                using (SqlCommand pplusComm = new SqlCommand("GetWarrantyLengthsForWarranty", pplusConn))
                {
                    pplusComm.CommandTimeout = CommandTimeOut;
                    pplusComm.CommandType = CommandType.StoredProcedure;
                    pplusComm.Parameters.AddWithValue("@WarrantyID", WarrantyID);
                    using (SqlDataReader reader = pplusComm.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            WarrantyLength oWarrantyLength = new WarrantyLength();
                            oWarrantyLength.SetData(reader);
                            cWarrantyLengths.Add(oWarrantyLength);
                        }
                    }
                }
            }
            return cWarrantyLengths;
        }
        /// <summary>
        /// Inserts or updates through AddEditWarranty and returns the first column of the first
        /// result row. If the procedure returns no row, ExecuteScalar yields null and
        /// Convert.ToInt32(null) gives 0, so the caller receives 0.
        /// </summary>
        public override int UpdateWarranty(Warranty warranty)
        {
            int warrantyID = 0;
            using (SqlConnection pplusConn = GetSqlConnection())
            {
                using (SqlCommand pplusComm = new SqlCommand("AddEditWarranty", pplusConn))
                {
                    pplusComm.CommandTimeout = CommandTimeOut;
                    pplusComm.CommandType = CommandType.StoredProcedure;
                    pplusComm.Parameters.AddWithValue("@WarrantyID", warranty.ID);
                    pplusComm.Parameters.AddWithValue("@Name", warranty.Name);
                    pplusComm.Parameters.AddWithValue("@Code", warranty.Code);
                    // @ForAllClients and @Deleted are sent only when true. When false the
                    // parameter is left out and the procedure falls back on its own default; if it
                    // declares none, SQL Server raises an error about the missing parameter.
                    if (warranty.ForAllClients)
                    {
                        pplusComm.Parameters.AddWithValue("@ForAllClients", warranty.ForAllClients);
                    }
                    if (warranty.Deleted)
                    {
                        pplusComm.Parameters.AddWithValue("@Deleted", warranty.Deleted);
                    }
                    warrantyID = Convert.ToInt32(pplusComm.ExecuteScalar());
                }
                // This runs after the command's using block on the same connection, so it is
                // reached only when the save did not throw.
                UpdateUsersLastServerUpdate(pplusConn);
            }

            return warrantyID;
        }
        /// <summary>
        /// Sends every field except Deleted on each call and returns the ID that
        /// AddEditWarrantyLength selects, with the same null-to-0 rule as UpdateWarranty.
        /// </summary>
        public override int UpdateWarrantyLength(WarrantyLength warrantyLength)
        {
            int warrantyLengthID = 0;
            using (SqlConnection pplusConn = GetSqlConnection())
            {
                using (SqlCommand pplusComm = new SqlCommand("AddEditWarrantyLength", pplusConn))
                {
                    pplusComm.CommandTimeout = CommandTimeOut;
                    pplusComm.CommandType = CommandType.StoredProcedure;
                    pplusComm.Parameters.AddWithValue("@WarrantyLengthID", warrantyLength.ID);
                    pplusComm.Parameters.AddWithValue("@WarrantyID", warrantyLength.WarrantyID);
                    pplusComm.Parameters.AddWithValue("@Length", warrantyLength.Length);
                    pplusComm.Parameters.AddWithValue("@StartDate", warrantyLength.StartDate);
                    pplusComm.Parameters.AddWithValue("@StopDate", warrantyLength.StopDate);
                    pplusComm.Parameters.AddWithValue("@Status", warrantyLength.Status);
                    // As in UpdateWarranty, a false Deleted flag is omitted rather than sent as
                    // false.
                    if (warrantyLength.Deleted)
                    {
                        pplusComm.Parameters.AddWithValue("@Deleted", warrantyLength.Deleted);
                    }
                    warrantyLengthID = Convert.ToInt32(pplusComm.ExecuteScalar());
                }

                UpdateUsersLastServerUpdate(pplusConn);

            }
            return warrantyLengthID;
        }
        /// <summary>
        /// ExecuteNonQuery's affected-row count is discarded, so an ID that matches nothing
        /// completes without error here and still updates the user's last server update.
        /// </summary>
        public override void DeleteWarranty(int WarrantyID)
        {
            using (SqlConnection pplusConn = GetSqlConnection())
            {
                using (SqlCommand pplusComm = new SqlCommand("DeleteWarranty", pplusConn))
                {
                    pplusComm.CommandTimeout = CommandTimeOut;
                    pplusComm.CommandType = CommandType.StoredProcedure;
                    pplusComm.Parameters.AddWithValue("@WarrantyID", WarrantyID);
                    pplusComm.ExecuteNonQuery();
                }
                UpdateUsersLastServerUpdate(pplusConn);
            }
        }
        public override void DeleteWarrantyLength(int WarrantyLengthID)
        {
            using (SqlConnection pplusConn = GetSqlConnection())
            {
                using (SqlCommand pplusComm = new SqlCommand("DeleteWarrantyLength", pplusConn))
                {
                    pplusComm.CommandTimeout = CommandTimeOut;
                    pplusComm.CommandType = CommandType.StoredProcedure;
                    pplusComm.Parameters.AddWithValue("@WarrantyLengthID", WarrantyLengthID);
                    pplusComm.ExecuteNonQuery();
                }
                UpdateUsersLastServerUpdate(pplusConn);
            }
        }
        /// <summary>
        /// The lock on m_oLockObject serializes calls to this method on one instance, but only
        /// against other code that locks the same object. The connection is built from
        /// sDataBaseLocation and opened here instead of coming from GetSqlConnection. No
        /// CommandTimeout is set, so the ADO.NET default of 30 seconds applies.
        /// </summary>
        public override List<int> GetClientsToWarranties(System.Guid ClientID)
        {
            lock (m_oLockObject)
            {
                List<int> warrantyIDs = new List<int>();
                using (SqlConnection pplusConn = new SqlConnection())
                {
                    pplusConn.ConnectionString = sDataBaseLocation;
                    pplusConn.Open();
                    using (SqlCommand pplusComm = new SqlCommand("GetClientsToWarranties", pplusConn))
                    {
                        pplusComm.CommandType = CommandType.StoredProcedure;
                        pplusComm.Parameters.AddWithValue("@ClientID", ClientID);
                        using (SqlDataReader IDreader = pplusComm.ExecuteReader())
                        {
                            while (IDreader.Read())
                            {
                                // Only the first column is read, and NULL rows are skipped; rows
                                // 5, NULL, 9 produce the list [5, 9].
                                if (!IDreader.IsDBNull(0))
                                {
                                    warrantyIDs.Add(IDreader.GetInt32(0));
                                }
                            }
                        }
                    }
                }
                return warrantyIDs;
            }
        }
        /// <summary>
        /// Replaces a client's warranty links. All existing links are deleted first, then one row
        /// is inserted per ID, in list order. A null or empty list therefore leaves the client with
        /// no links. The delete and the inserts run on separate connections with no transaction, so
        /// a failed insert leaves the old links removed and the earlier inserts in place. Duplicate
        /// IDs in the list are each sent to the procedure.
        /// </summary>
        private void AddClientsToWarranties(System.Guid ClientID, List<int> lWarranties)
        {
            DeleteClientsToWarranties(ClientID);
            if (lWarranties != null && lWarranties.Count > 0)
            {
                using (SqlConnection pplusConn = new SqlConnection())
                {

                    pplusConn.ConnectionString = sDataBaseLocation;
                    pplusConn.Open();

                    foreach (int cWarranty in lWarranties)
                    {
                        // A new command is built for each ID so that the parameter collection
                        // holds exactly one @ClientID and one @WarrantyID per call.
                        using (SqlCommand pplusComm = new SqlCommand("AddClientsToWarranties", pplusConn))
                        {
                            pplusComm.CommandType = CommandType.StoredProcedure;
                            pplusComm.Parameters.AddWithValue("@ClientID", ClientID);
                            pplusComm.Parameters.AddWithValue("@WarrantyID", cWarranty);
                            pplusComm.ExecuteNonQuery();
                        }
                    }
                }
            }

        }
        /// <summary>
        /// Removes every client-to-warranty row for ClientID on its own freshly opened connection;
        /// AddClientsToWarranties calls it before inserting.
        /// </summary>
        private void DeleteClientsToWarranties(System.Guid ClientID)
        {
            using (SqlConnection pplusConn = new SqlConnection())
            {
                pplusConn.ConnectionString = sDataBaseLocation;
                pplusConn.Open();

                using (SqlCommand pplusComm = new SqlCommand("DeleteClientsToWarranties", pplusConn))
                {
                    pplusComm.CommandType = CommandType.StoredProcedure;
                    pplusComm.Parameters.AddWithValue("@ClientID", ClientID);
                    pplusComm.ExecuteNonQuery();
                }
            }

        }

        /// <summary>
        /// Appends the stored warranties to oLI.Warranties without clearing the list first, so two
        /// calls for the same line item give duplicate entries. The caller's connection stays open.
        /// Only the reader is disposed in the finally block, which frees the connection for the
        /// caller's next command, because a SqlConnection allows only one open reader unless MARS
        /// is enabled.
        /// </summary>
        private void LoadLineItemWarranties(Quotation.clsLineItem oLI, SqlConnection pplusConn)
        {
            SqlDataReader reader = null;

            try
            {
                SqlCommand pplusComm = new SqlCommand("LoadLineItemWarranties", pplusConn);

                pplusComm.CommandTimeout = CommandTimeOut;
                pplusComm.CommandType = CommandType.StoredProcedure;

                pplusComm.Parameters.AddWithValue("@LineItemID", oLI.LineItemID);

                reader = pplusComm.ExecuteReader();

                while (reader.Read())
                {
                    LineItemWarranty oWarranty = new LineItemWarranty();
                    oWarranty.SetData(reader);
                    oLI.Warranties.Add(oWarranty);
                }
            }
            finally
            {
                if (reader != null)
                    reader.Dispose();
            }
        }
        /// <summary>
        /// Delete-then-reinsert on the caller's connection. Every stored warranty row for the line
        /// item is removed, then each entry in oLI.Warranties is written with
        /// SaveLineItemWarranties. An empty Warranties list leaves the line item with no stored
        /// warranties.
        /// </summary>
        private void SaveLineItemWarranties(Quotation.clsLineItem oLI, SqlConnection pplusConn)
        {
            SqlCommand pplusComm = new SqlCommand("DeleteLineItemWarranties", pplusConn);
            pplusComm.CommandType = CommandType.StoredProcedure;
            pplusComm.Parameters.AddWithValue("@LineItemID", oLI.LineItemID);
            pplusComm.ExecuteNonQuery();

            foreach (LineItemWarranty oWarranty in oLI.Warranties)
            {
                // A fresh command is built each time round the loop, so parameters from the
                // previous warranty never carry over.
                pplusComm = new SqlCommand("SaveLineItemWarranties", pplusConn);
                pplusComm.CommandType = CommandType.StoredProcedure;

                pplusComm.Parameters.AddWithValue("@LineItemID", oLI.LineItemID);
                pplusComm.Parameters.AddWithValue("@WarrantyLengthID", oWarranty.WarrantyLengthID);
                pplusComm.Parameters.AddWithValue("@WarrantyID", oWarranty.WarrantyID);
                // Status is sent as its integer enum value.
                pplusComm.Parameters.AddWithValue("@Status", Convert.ToInt32(oWarranty.Status));
                pplusComm.Parameters.AddWithValue("@Payable", oWarranty.Payable);
                // Notes is sent only when it is neither null nor empty, so both cases reach the
                // procedure as an omitted parameter.
                if (oWarranty.Notes != null)
                {
                    if (oWarranty.Notes != string.Empty)
                    {
                        pplusComm.Parameters.AddWithValue("@Notes", oWarranty.Notes);
                    }
                }
                // DateTime.MinValue marks "no expiration date". In that case the parameter is
                // omitted and the procedure's default applies.
                if (oWarranty.ExpirationDate != DateTime.MinValue)
                {
                    pplusComm.Parameters.AddWithValue("@ExpirationDate", oWarranty.ExpirationDate);
                }

                pplusComm.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Plain text query sorted by GroupName on the server; rows with a NULL GroupName are
        /// skipped, so the list holds only non-null names, in that order.
        /// </summary>
        public override List<string> GetIntegrationGroups()
        {
            List<string> lGroups = new List<string>();

            using (SqlConnection pplusConn = GetSqlConnection())
            {

                SqlCommand pplusComm = new SqlCommand("SELECT GroupName FROM IntegrationGroups ORDER BY GroupName", pplusConn);
                pplusComm.CommandType = CommandType.Text;
                pplusComm.CommandTimeout = CommandTimeOut;
                using (SqlDataReader reader = pplusComm.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        if (reader["GroupName"] != DBNull.Value)
                        {
                            lGroups.Add(Convert.ToString(reader["GroupName"]));
                        }
                    }
                }
            }
            return lGroups;
        }
        #endregion

        #region Product Type
        /// <summary>
        /// Rows with a NULL Name are skipped. ProductTypeID goes through Convert.ToInt32 without a
        /// null check, so a row with a name but a NULL ID throws InvalidCastException.
        /// </summary>
        public override ProductTypeList GetProductTypes()
        {
            ProductTypeList cProductTypes = new ProductTypeList();

            using (SqlConnection pplusConn = GetSqlConnection())
            {

                SqlCommand pplusComm = new SqlCommand("GetAllProductTypes", pplusConn);
                pplusComm.CommandType = CommandType.StoredProcedure;
                pplusComm.CommandTimeout = CommandTimeOut;
                using (SqlDataReader reader = pplusComm.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        if (reader["Name"] != DBNull.Value)
                        {
                            cProductTypes.Add(new ProductType(Convert.ToInt32(reader["ProductTypeID"]), Convert.ToString(reader["Name"])));
                        }
                    }
                }
            }
            return cProductTypes;
        }

        /// <summary>
        /// The parameter, command type and timeout are set in one object initializer. Afterwards
        /// the three-argument UpdateUsersLastServerUpdate overload is called with true and null,
        /// unlike the one-argument call used by the warranty methods.
        /// </summary>
        public override void DeleteProductType(int ProductTypeID)
        {
            using (SqlConnection pplusConn = GetSqlConnection())
            {
                SqlCommand pplusComm = new SqlCommand("DeleteProductType", pplusConn)
                {
                    Parameters = { new SqlParameter("@ProductTypeID", ProductTypeID) },
                    CommandType = CommandType.StoredProcedure,
                    CommandTimeout = CommandTimeOut,
                };
                pplusComm.ExecuteNonQuery();
                UpdateUsersLastServerUpdate(pplusConn, true, null);
            }
        }

        /// <summary>
        /// Runs AddEditProductType with ExecuteNonQuery, so any ID the procedure returns is
        /// discarded. The ProductType object's ID is not updated after an insert.
        /// </summary>
        public override void SaveProductType(ProductType ProductType)
        {
            using (SqlConnection pplusConn = GetSqlConnection())
            {
                SqlCommand pplusComm = new SqlCommand("AddEditProductType", pplusConn)
                {
                    CommandTimeout = CommandTimeOut,
                    CommandType = CommandType.StoredProcedure,
                };
                pplusComm.Parameters.AddWithValue("@ProductTypeID", ProductType.ID);
                pplusComm.Parameters.AddWithValue("@Name", ProductType.Name);
                pplusComm.ExecuteNonQuery();
                UpdateUsersLastServerUpdate(pplusConn, true, null);
            }
        }
        #endregion

       
        /// <summary>
        /// Convert.ToString on DBNull returns an empty string, so rows whose Name is NULL or empty
        /// are both skipped. A SalesTerritory is still constructed for each row before the check
        /// and is dropped when skipped.
        /// </summary>
        public override SalesTerritoryList GetSalesTerritories()
        {
            SalesTerritoryList lSalesTerritories = new SalesTerritoryList();

            using (SqlConnection pplusConn = GetSqlConnection())
            {
                using (SqlCommand pplusComm = new SqlCommand("SELECT ID, Name FROM SalesTerritories ORDER BY Name ASC", pplusConn))
                {
                    pplusComm.CommandType = CommandType.Text;
                    pplusComm.CommandTimeout = CommandTimeOut;
                    using (SqlDataReader reader = pplusComm.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            SalesTerritory st = new SalesTerritory();
                            if (Convert.ToString(reader["Name"]) != string.Empty)
                            {
                                st.ID = Convert.ToInt32(reader["ID"]);
                                st.Name = Convert.ToString(reader["Name"]);
                                lSalesTerritories.Add(st);
                            }                            
                        }
                    }
                }
            }

            return lSalesTerritories;
        }

        /// <summary>
        /// Retrieves all of the information for a template.  It gets the template info and if the quote is a
        /// template it will also get the information for all of the options associated with the quote.
        /// </summary>
        public override TemplateInfo GetTemplateInfo(int templateID)
        {
            TemplateInfo oReturn = new TemplateInfo();

            // The template quote is loaded on its own through GetTemplateByID. The rest of the
            // tree is then filled on a single connection, so the recursive option loading reuses
            // it.
            oReturn.Template = this.GetTemplateByID(templateID);

            using (SqlConnection pplusConn = GetSqlConnection())
            {
                this.FillTemplateInfo(oReturn, pplusConn);
            }

            return oReturn;
        }
        /// <summary>
        /// Fills oInfo in a fixed order: quote name, line items, option child IDs, recursive fill
        /// of each option, then a sort. Each reader is closed before the next command runs, because
        /// a connection can have only one open reader unless MARS is enabled. The recursion starts
        /// only after the child-ID reader is closed, so the nested calls can open readers of their
        /// own.
        /// </summary>
        private void FillTemplateInfo(TemplateInfo oInfo, SqlConnection conn)
        {
            SqlDataReader reader;

            Quotation.Quote oTemplate = oInfo.Template;

            Guid gQuoteID = oTemplate.QuoteID;

            //get the quote name for the quote
            SqlCommand quoteNameCommand = new SqlCommand("SELECT QuoteName FROM Quotes WITH (NOLOCK) " +
                                "WHERE QuoteID = @QuoteID " +
                                "AND Status <> '" + Convert.ToInt32(Quotation.QuoteStatus.DELETED).ToString() + "'", conn)
            {
                CommandType = CommandType.Text,
                CommandTimeout = CommandTimeOut
            };
            // The quote ID is passed as a parameter, while the excluded DELETED status is inlined
            // as its integer in a quoted literal. If the quote is missing or deleted, no row
            // returns and QuoteName keeps its prior value. A NULL QuoteName would make the string
            // cast throw.
            quoteNameCommand.Parameters.AddWithValue("@QuoteID", gQuoteID);
            reader = quoteNameCommand.ExecuteReader();
            
            if (reader.Read())
            {
                oInfo.QuoteName = (string)reader["QuoteName"];
            }
            reader.Close();

            //get the line item info for all of the line items on the quote
            SqlCommand sqlCommand = new SqlCommand("GetLineItemsForQuote", conn);
            // Unlike the other queries, the quote ID goes to GetLineItemsForQuote in its string
            // form.
            sqlCommand.Parameters.AddWithValue("@QuoteID", gQuoteID.ToString());
            sqlCommand.CommandType = CommandType.StoredProcedure;
            sqlCommand.CommandTimeout = CommandTimeOut;
            reader = sqlCommand.ExecuteReader();

            while (reader.Read())
            {
                TemplateLineItemInfo oLineItemInfo = new TemplateLineItemInfo();

                // Both IDs are rebuilt from the columns' string form; a NULL column becomes an
                // empty string, and new Guid("") throws FormatException.
                oLineItemInfo.TemplateLineItemMasterID = new Guid(reader["LineItemMasterID"].ToString());

                oLineItemInfo.TemplateLineItemID = new Guid(reader["LineItemID"].ToString());

                // Combines the master and line numbers; LIMNumber 3 and LINumber 2 give "3 - 2".
                oLineItemInfo.LineNumber = reader["LIMNumber"].ToString() + " - " + reader["LINumber"].ToString();

                oLineItemInfo.Quantity = Convert.ToSingle(reader["Quantity"]);

                //respect what is in the compressed description and use that first if it exists
                if (reader["DescriptionComp"] != DBNull.Value)
                {
                    // The compressed column wins when both are present. If both are NULL,
                    // Description keeps its default.
                    byte[] bData = (byte[])reader["DescriptionComp"];
                    oLineItemInfo.Description = Zip.UnZipData(bData);
                }
                else if (reader["Description"] != DBNull.Value)
                {
                    oLineItemInfo.Description = reader["Description"].ToString();
                }

                // Convert.ToBoolean and Convert.ToSingle throw on DBNull, so IsContractAdjustment,
                // Quantity and RetentionPct must be non-null for each line item.
                oLineItemInfo.ContractAdjustment = Convert.ToBoolean(reader["IsContractAdjustment"]);

                oLineItemInfo.RetentionPct = Convert.ToSingle(reader["RetentionPct"]);

                // Every line item records the quote it was read from, so line items of options
                // carry the option's quote ID rather than the root template's.
                oLineItemInfo.TemplateQuoteID = gQuoteID;

                oInfo.LineItems.Add(oLineItemInfo);
            }
            reader.Close();

            //get all of the quotes that are children of this template.  we are talking about OPTIONS here
            SqlCommand childQuotesCommand = new SqlCommand("SELECT ChildQuoteID FROM QuotesToQuotes Q2Q WITH (NOLOCK) " +
                                "JOIN Quotes Q WITH (NOLOCK) On Q2Q.ChildQuoteID = Q.QuoteID " +
                                "WHERE Q2Q.ParentQuoteID = @ParentQuoteID " +
                                "AND Q.Status = '" + Convert.ToInt32(Quotation.QuoteStatus.TEMPLATE).ToString() + "' " +
                                "AND Q.ChildType = '" + Convert.ToInt32(Quotation.ChildQuoteTypes.OPTION_QUOTE).ToString() + "'", conn)
            {
                CommandType = CommandType.Text,
                CommandTimeout = CommandTimeOut
            };
            // Only children whose status equals TEMPLATE and whose ChildType equals OPTION_QUOTE
            // are returned; both integers are inlined as quoted literals next to the parameterized
            // parent ID.
            childQuotesCommand.Parameters.AddWithValue("@ParentQuoteID", gQuoteID);
            reader = childQuotesCommand.ExecuteReader();

            while (reader.Read())
            {
                TemplateInfo oOptionInfo = new TemplateInfo();
                // Only the option's QuoteID is set here; the recursive FillTemplateInfo call below
                // fills its name, line items and own options. GetTemplateByID is not called for
                // options.
                oOptionInfo.Template.QuoteID = new Guid(reader["ChildQuoteID"].ToString());
                oInfo.Options.Add(oOptionInfo);
            }
            reader.Close();

            //go through each of the options and get their info as well
            foreach (TemplateInfo oOptionInfo in oInfo.Options)
            {
                // Recursion ends only at quotes with no qualifying option children, so the depth
                // follows the option tree stored in QuotesToQuotes.
                FillTemplateInfo(oOptionInfo, conn);
            }

            //sort all of the options by quote name
            oInfo.Options.Sort(TemplateInfo.CompareTemplatesByQuoteName);

        }

        #region Payment Methods

        /// <summary>
        /// Saves in two passes so that refunds can be pointed at payments that have just received
        /// IDs. In the first pass each non-refund is saved. If it was new (PaymentID 0) and has a
        /// nonzero SourcePaymentID, every unsaved refund whose RefundedPaymentID equals that
        /// SourcePaymentID is repointed to the new PaymentID. Example: a new payment with
        /// SourcePaymentID 7 is saved and gets PaymentID 120, so a new refund with
        /// RefundedPaymentID 7 becomes 120 before the second pass saves all refunds.
        /// </summary>
        private void SaveQuotePayments(Guid gQuoteID, QuotePaymentList lPayments, SqlConnection pplusConn)
        {
            //save the complete payments first, then do the refunds (so we can make sure we have linked them correctly)
            foreach (QuotePayment oPayment in lPayments)
            {
                if (!oPayment.IsRefund)
                {
                    // PaymentID is checked before the save because SaveQuotePayment overwrites it
                    // with the ID the procedure returns.
                    bool bIsNew = oPayment.PaymentID == 0;
                    SaveQuotePayment(gQuoteID, oPayment, pplusConn);

                    //check to make sure that we don't have refunds with a source payment ID of 0, since this is an invalid state
                    if (bIsNew && oPayment.SourcePaymentID != 0)
                    {
                        foreach (QuotePayment oRefund in lPayments)
                        {
                            if (oRefund.PaymentID == 0 && oRefund.IsRefund && oPayment.SourcePaymentID == oRefund.RefundedPaymentID)
                            {
                                oRefund.RefundedPaymentID = oPayment.PaymentID;
                            }
                        }
                    }
                }
            }

            foreach (QuotePayment oPayment in lPayments)
            {
                if (oPayment.IsRefund)
                {
                    SaveQuotePayment(gQuoteID, oPayment, pplusConn);
                }
            }
        }

        /// <summary>
        /// Public entry point that wraps the private overload in its own connection; the connection
        /// is disposed after the returned ID is read.
        /// </summary>
        public override int SaveQuotePayment(Guid gQuoteID, QuotePayment oPayment)
        {
            using (SqlConnection pplusConn = GetSqlConnection())
            {
                return this.SaveQuotePayment(gQuoteID, oPayment, pplusConn);
            }
        }

        /// <summary>
        /// Writes one payment and stores the ID the procedure returns back into oPayment.PaymentID,
        /// which SaveQuotePayments relies on to relink refunds. Optional values are sent only when
        /// set: empty strings, DateTime.MinValue and card info without data all leave their
        /// parameters out. The (int) cast on ExecuteScalar throws when the procedure returns no row
        /// or a non-int value.
        /// </summary>
        private int SaveQuotePayment(Guid gQuoteID, QuotePayment oPayment, SqlConnection pplusConn)
        {
            SqlCommand pplusComm = new SqlCommand("SaveQuotePayment", pplusConn);

            pplusComm.CommandType = CommandType.StoredProcedure;
            pplusComm.CommandTimeout = CommandTimeOut;

            pplusComm.Parameters.AddWithValue("@PaymentID", oPayment.PaymentID);
            pplusComm.Parameters.AddWithValue("@QuoteID", gQuoteID);
            pplusComm.Parameters.AddWithValue("@Amount", oPayment.Amount);
            pplusComm.Parameters.AddWithValue("@Date", oPayment.Date);
            if (oPayment.RefundDate != DateTime.MinValue)
            {
                pplusComm.Parameters.AddWithValue("@RefundDate", oPayment.RefundDate);
            }
            pplusComm.Parameters.AddWithValue("@PaymentType", Convert.ToInt32(oPayment.PaymentType));
            if (!string.IsNullOrEmpty(oPayment.Description))
            {
                pplusComm.Parameters.AddWithValue("@Description", oPayment.Description);
            }
            // The card fields go as a group only when DataExists is true, and the card number is
            // sent as the value produced by EnCrypt.
            if (oPayment.CreditCardInfo.DataExists())
            {
                pplusComm.Parameters.AddWithValue("@CreditCardNumberEnc", EnCrypt(oPayment.CreditCardInfo.CardNumber));
                pplusComm.Parameters.AddWithValue("@CreditCardType", oPayment.CreditCardInfo.CardType);
                pplusComm.Parameters.AddWithValue("@CreditCardExpirationDate", oPayment.CreditCardInfo.ExpirationDate);
                pplusComm.Parameters.AddWithValue("@CreditCardNameOnCard", oPayment.CreditCardInfo.NameOnCard);
            }
            pplusComm.Parameters.AddWithValue("@PaymentStatus", Convert.ToInt32(oPayment.PaymentStatus));
            pplusComm.Parameters.AddWithValue("@VoidStatus", Convert.ToInt32(oPayment.VoidStatus));
            if (!string.IsNullOrEmpty(oPayment.PaymentTransactionID))
            {
                pplusComm.Parameters.AddWithValue("@PaymentTransactionID", oPayment.PaymentTransactionID);
            }
            if (!string.IsNullOrEmpty(oPayment.PaymentXMLData))
            {
                // The payment and refund XML are sent only when non-empty, each passed through
                // EnCrypt into its *Enc parameter; FillQuotePaymentFromDataReader reads them back
                // with DeCrypt.
                pplusComm.Parameters.AddWithValue("@PaymentXMLDataEnc", EnCrypt(oPayment.PaymentXMLData));
            }
            if (!string.IsNullOrEmpty(oPayment.RefundXMLData))
            {
                pplusComm.Parameters.AddWithValue("@RefundXMLDataEnc", EnCrypt(oPayment.RefundXMLData));
            }
            if (!string.IsNullOrEmpty(oPayment.CreditCardStreetAddress))
            {
                pplusComm.Parameters.AddWithValue("@CreditCardStreetAddress", oPayment.CreditCardStreetAddress);
            }
            if (!string.IsNullOrEmpty(oPayment.CreditCardZipCode))
            {
                pplusComm.Parameters.AddWithValue("@CreditCardZipCode", oPayment.CreditCardZipCode);
            }
            if (!string.IsNullOrEmpty(oPayment.ErrorMessage))
            {
                // The error message is stored compressed through Zip.ZipData, and read back with
                // Zip.UnZipData.
                pplusComm.Parameters.AddWithValue("@ErrorMessageComp", Zip.ZipData(oPayment.ErrorMessage));
            }
            if (oPayment.IsRefund)
            {
                // Sent only for refunds, after SaveQuotePayments may have replaced the value with
                // a newly saved payment's ID.
                pplusComm.Parameters.AddWithValue("@RefundedPaymentID", oPayment.RefundedPaymentID);
            }
            // Only approved payments send @PaymentComplete, stamped with the local DateTime.Now at
            // save time, so each re-save of an approved payment sends a new timestamp.
            if(oPayment.PaymentStatus == TransactionStatuses.SUCCESS_OR_APPROVED)
            {
                pplusComm.Parameters.AddWithValue("@PaymentComplete", DateTime.Now);
            }
            oPayment.PaymentID = (int)pplusComm.ExecuteScalar();

            return oPayment.PaymentID;
        }

        /// <summary>
        /// Loads a quote's payments on the caller's connection. Each payment's QuoteID is preset to
        /// gQuoteID and is overwritten only if the result set has a non-null QuoteID column.
        /// </summary>
        private QuotePaymentList LoadQuotePayments(Guid gQuoteID, SqlConnection pplusConn)
        {
            QuotePaymentList lPayments = new QuotePaymentList();

            SqlCommand pplusComm = new SqlCommand("LoadQuotePayments", pplusConn);

            // The parameter is typed explicitly as UniqueIdentifier rather than inferred by
            // AddWithValue.
            SqlParameter param = new SqlParameter("@QuoteID", SqlDbType.UniqueIdentifier);
            param.Value = gQuoteID;
            pplusComm.Parameters.Add(param);
            pplusComm.CommandType = CommandType.StoredProcedure;
            pplusComm.CommandTimeout = CommandTimeOut;

            using (SqlDataReader reader = pplusComm.ExecuteReader())
            {
                // Column names are collected once before reading rows.
                // FillQuotePaymentFromDataReader uses them to skip columns this procedure does not
                // return, because reader["name"] throws IndexOutOfRangeException for an absent
                // column.
                var columnNames = GetColumnNamesFromDataReader(reader);
                while (reader.Read())
                {
                    QuotePayment oPayment = new QuotePayment() { QuoteID = gQuoteID };
                    FillQuotePaymentFromDataReader(reader, oPayment, columnNames);
                    lPayments.Add(oPayment);
                }
            }

            return lPayments;
        }

        /// <summary>
        /// Unlike LoadQuotePayments, no QuoteID is preset, so each payment's QuoteID comes only
        /// from a returned QuoteID column.
        /// </summary>
        public override QuotePaymentList GetQuotePaymentsToRefundForClient(Guid clientID)
        {
            QuotePaymentList lPayments = new QuotePaymentList();

            using (SqlConnection pplusConn = GetSqlConnection())
            {
                using (SqlCommand pplusComm = new SqlCommand("GetQuotePaymentsToRefundForClient", pplusConn))
                {
                    pplusComm.CommandType = CommandType.StoredProcedure;
                    pplusComm.CommandTimeout = CommandTimeOut;
                    pplusComm.Parameters.AddWithValue("@ClientID", clientID);
                    using (SqlDataReader reader = pplusComm.ExecuteReader())
                    {
                        var columnNames = GetColumnNamesFromDataReader(reader);
                        while (reader.Read())
                        {
                            QuotePayment oPayment = new QuotePayment();
                            FillQuotePaymentFromDataReader(reader, oPayment, columnNames);
                            lPayments.Add(oPayment);
                        }
                    }
                }
            }
            return lPayments;
        }

        /// <summary>
        /// Maps one reader row onto a payment. Only RefundedPaymentID, RefundedQuoteID, QuoteID,
        /// QuoteNumber and IntegrationID are checked against columnNames. Every other column must
        /// exist in each result set passed here, or the indexer throws. PaymentID, Amount, Date,
        /// PaymentType, PaymentStatus and VoidStatus are read without a DBNull check, so a NULL in
        /// any of them makes Convert throw.
        /// </summary>
        private void FillQuotePaymentFromDataReader(SqlDataReader reader, QuotePayment payment, Dictionary<string, bool> columnNames)
        {
            payment.PaymentID = Convert.ToInt32(reader["PaymentID"]);
            payment.Amount = Convert.ToDecimal(reader["Amount"]);
            payment.Date = Convert.ToDateTime(reader["Date"]);
            if (reader["RefundDate"] != DBNull.Value)
            {
                payment.RefundDate = Convert.ToDateTime(reader["RefundDate"]);
            }
            // Enum columns are read as integers and cast to the enum without range checks, so an
            // unknown stored number becomes an undefined enum value.
            payment.PaymentType = (PaymentTypes)Convert.ToInt32(reader["PaymentType"]);
            if (reader["Description"] != DBNull.Value)
            {
                payment.Description = reader["Description"].ToString();
            }
            if (reader["CreditCardNumberEnc"] != DBNull.Value)
            {
                // Encrypted columns are read as byte arrays and passed to DeCrypt, the reverse of
                // the EnCrypt calls made when saving.
                payment.CreditCardNumber = DeCrypt((byte[])reader["CreditCardNumberEnc"]);
            }
            if (reader["CreditCardType"] != DBNull.Value)
            {
                payment.CreditCardType = (CreditCardTypes)Convert.ToInt32(reader["CreditCardType"]);
            }
            if (reader["CreditCardExpirationDate"] != DBNull.Value)
            {
                payment.CreditCardExpirationDate = reader["CreditCardExpirationDate"].ToString();
            }
            if (reader["CreditCardNameOnCard"] != DBNull.Value)
            {
                payment.NameOnCard = reader["CreditCardNameOnCard"].ToString();
            }
            payment.PaymentStatus = (TransactionStatuses)Convert.ToInt32(reader["PaymentStatus"]);
            payment.VoidStatus = (TransactionStatuses)Convert.ToInt32(reader["VoidStatus"]);
            if (reader["PaymentTransactionID"] != DBNull.Value)
            {
                payment.PaymentTransactionID = reader["PaymentTransactionID"].ToString();
            }
            if (reader["PaymentXMLDataEnc"] != DBNull.Value)
            {
                payment.PaymentXMLData = DeCrypt((byte[])reader["PaymentXMLDataEnc"]);
            }
            if (reader["RefundXMLDataEnc"] != DBNull.Value)
            {
                payment.RefundXMLData = DeCrypt((byte[])reader["RefundXMLDataEnc"]);
            }
            if (reader["CreditCardStreetAddress"] != DBNull.Value)
            {
                payment.CreditCardStreetAddress = reader["CreditCardStreetAddress"].ToString();
            }
            if (reader["CreditCardZipCode"] != DBNull.Value)
            {
                payment.CreditCardZipCode = reader["CreditCardZipCode"].ToString();
            }
            if (columnNames.ContainsKey("RefundedPaymentID") && reader["RefundedPaymentID"] != DBNull.Value)
            {
                // The direct (int), (decimal), (bool) and (string) casts here and below unbox the
                // raw column value, so they need those exact SQL types; for example, a bigint
                // RefundedPaymentID would throw InvalidCastException.
                payment.RefundedPaymentID = (int)reader["RefundedPaymentID"];
            }
            if (reader["AmountRemainingForRefund"] != DBNull.Value)
            {
                payment.AmountRemainingForRefund = (decimal)reader["AmountRemainingForRefund"];
            }
            if (columnNames.ContainsKey("RefundedQuoteID") && reader["RefundedQuoteID"] != DBNull.Value)
            {
                // The GUID is rebuilt from the column's string form, which works whether the
                // column comes back as a Guid or as text.
                payment.RefundedPaymentQuoteID = new Guid(Convert.ToString(reader["RefundedQuoteID"]));
            }
            if (columnNames.ContainsKey("QuoteID") && reader["QuoteID"] != DBNull.Value)
            {
                payment.QuoteID = new Guid(Convert.ToString(reader["QuoteID"]));
            }
            if (columnNames.ContainsKey("QuoteNumber") && reader["QuoteNumber"] != DBNull.Value)
            {
                payment.QuoteNumber = (string)reader["QuoteNumber"];
            }
            if (reader["HasRefund"] != DBNull.Value)
            {
                payment.HasRefund = (bool)reader["HasRefund"];
            }
            if (reader["ErrorMessageComp"] != DBNull.Value)
            {
                payment.ErrorMessage = Zip.UnZipData((byte[])reader["ErrorMessageComp"]);
            }
            if (columnNames.ContainsKey("IntegrationID") && reader["IntegrationID"] != DBNull.Value)
            {
                payment.IntegrationID = reader["IntegrationID"].ToString();
            }
        }
        #endregion
    }
}
