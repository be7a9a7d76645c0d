/*
 * Reads and changes quote data in a SQL Server database: it deletes purchase-order hold rows and
 * user links for a quote, and it loads the parent and child relationships between quotes. The
 * public loaders open their own connection from sDataBaseLocation and pass it to private
 * overloads, which need an already open connection. Those overloads run a stored procedure and map
 * each row into a QuoteRelationShip. For child quotes, the reader is closed before follow-up
 * queries run on the same connection, so that connection has only one open reader at a time.
 */
using TormeVex.Quotation;
using ZALDETIA.IDataAccess;
using System;
using System.Data;
using System.Data.SqlClient;
using System.Xml.Serialization;
using TormeVex.StockUnits;

namespace ZALDETIA.RemoteDataAccessSQL
{
    /// <summary>
    /// Implementation of IDataAccess using SQL databases.
    /// </summary>
    /// <remarks>ConnectionCategory - Remote - SQL
    /// </remarks>
    public partial class RemoteDataAccessSQL : ARemoteDataAccessSQL
    {
        private void UpdateOrderHolds(SqlConnection connection, clsQuotation quote)
        {
            // Nothing is deleted unless the quote asks for it, so calling this on every save
            // leaves holds in place by default.
            if (quote.RemoveOrderHolds)
            {
                using (SqlCommand c = new SqlCommand("DELETE FROM OrderHolds WHERE QuoteID = @QuoteID AND OrderHoldType = @OrderHoldType", connection))
                {
                    c.CommandType = CommandType.Text;
                    c.CommandTimeout = CommandTimeOut;
                    c.Parameters.AddWithValue("@QuoteID", quote.QuotationID);
                    // Only holds of the PO hold order type are removed; rows for the same quote
                    // with any other hold type remain.
                    c.Parameters.AddWithValue("@OrderHoldType", OrderHoldTypes.POHoldOrder);
                    c.ExecuteNonQuery();
                }
            }
        }

        #region Quote Relationships

        /// <summary>
        /// Load the Parent quotes for a child quote
        /// </summary>
        /// <param name="QuoteID"></param>
        /// <returns></returns>
        public override QuoteRelationShipList LoadParentQuotes(Guid QuoteID)
        {
            QuoteRelationShipList cQuotes = null;
            // The using block disposes the connection even if the open or the query throws, so
            // each public call costs one connection that is never shared with the caller.
            using (SqlConnection pplusConn = new SqlConnection())
            {
                pplusConn.ConnectionString = sDataBaseLocation;

                pplusConn.Open();

                cQuotes = LoadParentQuotes(QuoteID, pplusConn);
            }
            return cQuotes;
        }

        /// <summary>
        /// Remove Inspire User Quote relationship entries for quote that issbeing deleted, this is need to remove the users link between quote and exceleration
        /// </summary>
        /// <param name="connection">Existing Db connection</param>
        /// <param name="quoteId">Guid Id of the quote</param>
        private void RemoveInspireUserLinkageForDeletedQuote(SqlConnection connection, Guid quoteId)
        {
            // This runs on the caller's connection, so it joins whatever transaction or unit of
            // work that caller manages. A quote with no linkage rows deletes nothing and raises no
            // error.
            using (SqlCommand myCommand = connection.CreateCommand())
            {
                myCommand.CommandTimeout = CommandTimeOut;
                myCommand.Parameters.AddWithValue("@QuoteID", quoteId);
                myCommand.CommandText = "DELETE FROM InspireUsersToQuotes WHERE QuoteID = @QuoteID";
                myCommand.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Load the Parent quotes for a child quote
        /// </summary>
        /// <param name="QuoteID"></param>
        /// <param name="pplusConn"></param>
        /// <returns></returns>
        private QuoteRelationShipList LoadParentQuotes(Guid QuoteID, SqlConnection pplusConn)
        {
            QuoteRelationShipList cQuotes = new QuoteRelationShipList();

            using (SqlCommand myCommand = new SqlCommand("LoadParentQuotes", pplusConn))
            {

                myCommand.Parameters.AddWithValue("@QuoteID", QuoteID);

                myCommand.CommandType = CommandType.StoredProcedure;
                myCommand.CommandTimeout = CommandTimeOut;

                using (SqlDataReader dr = myCommand.ExecuteReader())
                {
                    QuoteRelationShip QuoteDataRow;
                    while (dr.Read())
                    {
                        // add the quote to the list

                        QuoteDataRow = new QuoteRelationShip();
                        // The quote asked about is the child of every returned row, so ChildID
                        // comes from the argument and only the parent is read from the data.
                        QuoteDataRow.ChildID = QuoteID;

                        // ParentQuoteID is cast without a DBNull check, so the procedure must
                        // never return a null parent for a row.
                        QuoteDataRow.ParentID = (Guid)dr["ParentQuoteID"];
                        if (dr["comment"] != System.DBNull.Value)
                            QuoteDataRow.Comment = (string)dr["comment"];
                        if (dr["Parentquotenumber"] != System.DBNull.Value)
                            QuoteDataRow.ParentQuoteNumber = (string)dr["Parentquotenumber"];
                        if (dr["Childquotenumber"] != System.DBNull.Value)
                            QuoteDataRow.ChildQuoteNumber = (string)dr["Childquotenumber"];
                        if (dr["ChildType"] != System.DBNull.Value)
                            QuoteDataRow.ChildType = (ChildQuoteTypes)Convert.ToInt32(dr["ChildType"]);
                        if (dr["QuoteName"] != System.DBNull.Value)
                            QuoteDataRow.ChildQuoteName = (string)dr["QuoteName"];
                        // The position is preset to 0 so that a null SortOrder gives 0 rather than
                        // keeping the default of a reused object.
                        QuoteDataRow.SortOrderPosition = 0;
                        if (dr["SortOrder"] != System.DBNull.Value)
                            QuoteDataRow.SortOrderPosition = Convert.ToInt32(dr["SortOrder"]);

                        cQuotes.Add(QuoteDataRow);
                    }
                    dr.Close();

                }
            }

            return cQuotes;
        }


        /// <summary>
        /// Load the child quotes for the specified Parent
        /// </summary>
        /// <param name="QuoteID"></param>
        /// <returns></returns>
        public override QuoteRelationShipList LoadChildQuotes(Guid QuoteID)
        {
            QuoteRelationShipList cQuotes = null;
            using (SqlConnection pplusConn = new SqlConnection())
            {
                pplusConn.ConnectionString = sDataBaseLocation;

                pplusConn.Open();

                // A null specific child means the procedure receives no @SpecificQuoteID
                // parameter, and every child of the parent is returned.
                cQuotes = LoadChildQuotes(QuoteID, null, pplusConn);
            }
            return cQuotes;
        }

        public override QuoteRelationShip LoadChildQuote(Guid ParentQuoteID, Guid ChildQuoteID)
        {
            QuoteRelationShipList cQuotes = null;
            using (SqlConnection pplusConn = new SqlConnection())
            {
                pplusConn.ConnectionString = sDataBaseLocation;

                pplusConn.Open();

                cQuotes = LoadChildQuotes(ParentQuoteID, ChildQuoteID, pplusConn);
            }
            // The relationship is returned only if exactly one row came back. For example, zero
            // rows (no such link) give null, and two rows with the same child also give null
            // rather than an arbitrary pick.
            return cQuotes.Count == 1 ? (QuoteRelationShip)cQuotes[0] : null;
        }

        /// <summary>
        /// Load the child quotes for the specified Parent
        /// </summary>
        /// <param name="QuoteID"></param>
        /// <param name="singleChild">the optional child guid if provided, only returns a single row</param>
        /// <param name="pplusConn">an existing both open and valid db connection for read</param>
        /// <returns></returns>
        private QuoteRelationShipList LoadChildQuotes(Guid QuoteID, Guid? singleChild, SqlConnection pplusConn)
        {
            QuoteRelationShipList cQuotes = new QuoteRelationShipList();

            using (SqlCommand myCommand = new SqlCommand("LoadChildQuotes", pplusConn))
            {

                myCommand.Parameters.AddWithValue("@QuoteID", QuoteID);

                // optional parameter used to only return a single row
                if (singleChild != null)
                {
                    // The parameter is added only when a child id is supplied, so the call with
                    // all children sends just @QuoteID.
                    myCommand.Parameters.AddWithValue("@SpecificQuoteID", singleChild.Value);
                }

                myCommand.CommandType = CommandType.StoredProcedure;
                myCommand.CommandTimeout = CommandTimeOut;

                using (SqlDataReader dr = myCommand.ExecuteReader())
                {
                    QuoteRelationShip QuoteDataRow;
                    while (dr.Read())
                    {
                        // add the quote to the list

                        QuoteDataRow = new QuoteRelationShip();
                        // This is the mirror of the parent loader: the child comes from each row
                        // and the parent is always the argument.
                        QuoteDataRow.ChildID = (Guid)dr["ChildQuoteID"];
                        QuoteDataRow.ParentID = QuoteID;

                        if (dr["comment"] != System.DBNull.Value)
                            QuoteDataRow.Comment = (string)dr["comment"];
                        if (dr["Parentquotenumber"] != System.DBNull.Value)
                            QuoteDataRow.ParentQuoteNumber = (string)dr["Parentquotenumber"];
                        if (dr["Childquotenumber"] != System.DBNull.Value)
                            QuoteDataRow.ChildQuoteNumber = (string)dr["Childquotenumber"];
                        if (dr["ChildType"] != System.DBNull.Value)
                            QuoteDataRow.ChildType = (ChildQuoteTypes)Convert.ToInt32(dr["ChildType"]);
                        if (dr["QuoteName"] != System.DBNull.Value)
                            QuoteDataRow.ChildQuoteName = (string)dr["QuoteName"];

                        // Money totals default to 0 when the column is null.
                        // TotalCustomerListPrice and TotalCustomerSubTotal below get no such
                        // preset and keep whatever the new object starts with.
                        QuoteDataRow.TotalCustomerPrice = 0;
                        if (dr["TotalCustomerPrice"] != System.DBNull.Value)
                            QuoteDataRow.TotalCustomerPrice = Convert.ToDecimal(dr["TotalCustomerPrice"]);
                        // Status has no null check, so the procedure must always supply it;
                        // Convert.ToInt32 on DBNull throws.
                        QuoteDataRow.Status = (QuoteStatus)Convert.ToInt32(dr["Status"]);
                        QuoteDataRow.TotalCustomerDiscountAmount = 0;
                        if (dr["TotalCustomerQuoteDiscount"] != System.DBNull.Value)
                            QuoteDataRow.TotalCustomerDiscountAmount = Convert.ToDecimal(dr["TotalCustomerQuoteDiscount"]);

                        QuoteDataRow.SortOrderPosition = 0;
                        if (dr["SortOrder"] != System.DBNull.Value)
                            QuoteDataRow.SortOrderPosition = Convert.ToInt32(dr["SortOrder"]);

                        // ToString turns the value into text whatever its SQL type, so a numeric
                        // or character column both fit the string property.
                        if (dr["IntegrationStatus"] != System.DBNull.Value)
                            QuoteDataRow.IntegrationStatus = dr["IntegrationStatus"].ToString();

                        if (dr["TotalCustomerListPrice"] != System.DBNull.Value)
                            QuoteDataRow.TotalCustomerListPrice = Convert.ToDecimal(dr["TotalCustomerListPrice"]);
                        if (dr["TotalCustomerSubTotal"] != System.DBNull.Value)
                            QuoteDataRow.TotalCustomerSubTotal = Convert.ToDecimal(dr["TotalCustomerSubTotal"]);

                        cQuotes.Add(QuoteDataRow);
                    }
                    dr.Close();

                }
            }

            // These loops run after the reader is closed and reuse the open connection. Each child
            // adds two round-trips. For example, three children cost 1 + 3 + 3 = 7 commands in
            // total.
            foreach (QuoteRelationShip q in cQuotes)
            {
                q.NumberOfPackages = GetQuoteLineGroupsCount(q.ChildID, pplusConn);
            }
            foreach (QuoteRelationShip q in cQuotes)
            {
                // Discounts are loaded per child with the same connection, so the connection must
                // still be open here; the public wrapper keeps it open until this method returns.
                q.Discounts = LoadQuoteDiscounts(q.ChildID, pplusConn);
            }

            return cQuotes;
        }

        private int GetQuoteLineGroupsCount(Guid quoteID, SqlConnection pplusConn)
        {
            int retVal = 0;

            // COUNT(*) returns a single row even when the quote has no groups, so a quote without
            // packages yields 0. This command sets no CommandTimeout, so it uses the SqlCommand
            // default rather than CommandTimeOut.
            using (SqlCommand myCommand = new SqlCommand("SELECT COUNT(*) FROM QuoteLineGroups WHERE QuoteID = @QuoteID", pplusConn))
            {
                myCommand.Parameters.AddWithValue("@QuoteID", quoteID);
                myCommand.CommandType = CommandType.Text;

                using (SqlDataReader dr = myCommand.ExecuteReader())
                {
                    // The initial 0 is kept only if no row is read at all, which COUNT(*) does not
                    // produce.
                    if (dr.Read())
                        retVal = Convert.ToInt32(dr[0]);
                }
            }

            return retVal;
        }

        #endregion
    }
}
