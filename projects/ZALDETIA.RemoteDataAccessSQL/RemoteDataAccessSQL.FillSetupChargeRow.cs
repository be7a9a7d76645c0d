/*
 * Writes the parts of a saved quote that live outside its main row (setup-charge rows and their
 * line-item links, parent/child quote links and manually applied customer price items), and reads
 * and clears line-item-master hash codes. Most save helpers take a caller's open SqlConnection and
 * replace related rows by deleting the existing ones and inserting the current ones from the
 * in-memory quote. The public readers and updaters each open and dispose their own connection. The
 * Post methods build an XML message with XmlWriter and hand it to PostMessageForQuote while
 * holding m_oLockObject, so posts from one instance run one at a time.
 */
#region

using System;
using TormeVex;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Text;
using System.Windows.Forms;
using System.Xml;
using System.Linq;
using WeltaRia.WebCommon;
using System.Globalization;
using TormeVex.Quotation;

#endregion

namespace ZALDETIA.RemoteDataAccessSQL
{
    public partial class RemoteDataAccessSQL : IDataAccess.ARemoteDataAccessSQL
    {
        /// <summary>
        /// Copies a setup charge into a DataRow that the caller supplies and saves, column for
        /// column. Booleans become 0 or 1 through Convert.ToInt32, and enum-typed values are cast
        /// to int. QuoteID comes from the parameter rather than from the charge.
        /// </summary>
        private void FillSetupChargeRow(SetupCharge q, Guid QuoteID, DataRow myDataRow)
        {
            myDataRow["SetupChargeID"] = q.SetupChargeID;
            myDataRow["QuoteID"] = QuoteID;
            myDataRow["Name"] = q.Name;
            // A null, empty or whitespace-only description is never assigned, so the column keeps
            // whatever the row already held; for a fresh NewRow that is its default, usually
            // DBNull.
            if (q.Description != null && q.Description.Trim().Length > 0)
            {
                myDataRow["Description"] = q.Description;
            }
            myDataRow["ListPrice"] = q.ListPrice;
            myDataRow["DealerPrice"] = q.DealerPrice;
            myDataRow["CustomerPrice"] = q.CustomerPrice;
            myDataRow["MarkupPct"] = q.MarkupPct;
            myDataRow["MarkupAmt"] = q.MarkupAmt;
            myDataRow["DealerMarkupPct"] = q.DealerMarkupPct;
            myDataRow["DealerMarkupAmt"] = q.DealerMarkupAmt;
            myDataRow["FreightCharge"] = q.FreightCharge;
            myDataRow["FreightPct"] = q.FreightPct;
            myDataRow["LaborBucketAmt"] = q.LaborBucketAmt;
            myDataRow["LaborBucketPct"] = q.LaborBucketPct;
            myDataRow["LaborTaxable"] = Convert.ToInt32(q.LaborTaxable);
            myDataRow["FreightTaxable"] = Convert.ToInt32(q.FreightTaxable);
            myDataRow["TwoStepMarkupPct"] = q.TwoStepMarkupPct;
            myDataRow["TwoStepMarkupAmt"] = q.TwoStepMarkupAmt;
            myDataRow["TwoStepPrice"] = q.TwoStepPrice;
            myDataRow["Tax1"] = q.Tax1;
            myDataRow["Tax2"] = q.Tax2;
            myDataRow["Tax3"] = q.Tax3;
            myDataRow["Tax4"] = q.Tax4;
            myDataRow["OriginalDealerPrice"] = q.OriginalDealerPrice;
            myDataRow["OverrideDealerPrice"] = Convert.ToInt32(q.OverrideDealerPrice);
            myDataRow["Custom"] = Convert.ToInt32(q.Custom);
            myDataRow["DealerFreight"] = q.DealerFreight;
            myDataRow["DealerHandling"] = q.DealerHandling;
            myDataRow["DealerMisc"] = q.DealerMisc;
            myDataRow["CustomSetupChargeID"] = q.CustomSetupChargeID;
            myDataRow["CustomSetupChargeType"] = (int)q.CustomSetupChargeType;
            myDataRow["CustomSetupChargeEdited"] = q.CustomSetupChargeEdited;
            myDataRow["DealerFreightTaxable"] = (int)q.DealerFreightTaxable;
            myDataRow["DealerHandlingTaxable"] = (int)q.DealerHandlingTaxable;
            myDataRow["DealerMiscTaxable"] = (int)q.DealerMiscTaxable;
            myDataRow["DealerTaxable"] = (int)q.DealerTaxable;
            // The column name and the property name differ here: the row's SurtaxAmount takes the
            // charge's TotalSurtaxAmt.
            myDataRow["SurtaxAmount"] = q.TotalSurtaxAmt;
            myDataRow["BrandID"] = q.BrandID;
            myDataRow["ProductCode"] = q.ProductCode;
            // Guid.Empty means no dealer vendor and is stored as SQL NULL, so readers must treat
            // NULL, not an all-zero GUID, as the absent case.
            if (q.DealerVendorID == Guid.Empty)
                myDataRow["DealerVendorID"] = DBNull.Value;
            else
                myDataRow["DealerVendorID"] = q.DealerVendorID;
        }

        /// <summary>
        /// Replaces the full set of line-item links for one setup charge: every existing link row
        /// is deleted first and one row is then inserted per entry in alLines. An empty list
        /// therefore leaves the charge with no links. Both statements run on the caller's
        /// connection, in whatever transaction state it has.
        /// </summary>
        private void SaveSetupChargeToLineItems(Guid SetupChargeID, SetupChargeLineItemList alLines, SqlConnection conn)
        {
            //Delete any line items that exist.
            SqlCommand czap = new SqlCommand("delete from QuoteSetupChargesToLineItems where setupchargeid = @SetupChargeID", conn);
            // The delete has to finish before the inserts, or links carried over from an earlier
            // save would remain next to the new ones.
            czap.Parameters.Add("@SetupChargeID", SqlDbType.UniqueIdentifier).Value = SetupChargeID;
            czap.ExecuteNonQuery();

            //Insert new line items.
            string cmd = "Select * from QuoteSetupChargesToLineItems where 1=0";
            // The "where 1=0" select returns no rows but gives the adapter the table's schema,
            // which the command builder needs to produce its INSERT statement.
            SqlCommand cSetupChargesToLineItems = new SqlCommand(cmd, conn);
            cSetupChargesToLineItems.CommandTimeout = CommandTimeOut;
            cSetupChargesToLineItems.CommandType = CommandType.Text;
            SqlDataAdapter aSetupChargesToLineItems = new SqlDataAdapter(cSetupChargesToLineItems);
            DataSet dsSetupChargesToLineItems = new DataSet();
            SqlCommandBuilder cbSetupChargesToLineItems = new SqlCommandBuilder(aSetupChargesToLineItems);
            // AddWithKey brings in the primary key along with the columns, which SqlCommandBuilder
            // needs in order to generate commands for the table.
            aSetupChargesToLineItems.MissingSchemaAction = MissingSchemaAction.AddWithKey;
            // The table is empty after this fill, so every row added below is in the Added state
            // and becomes an insert.
            aSetupChargesToLineItems.Fill(dsSetupChargesToLineItems, "QuoteSetupChargesToLineItems");
            foreach (SetupChargeLineItem li in alLines)
            {
                DataRow row = dsSetupChargesToLineItems.Tables[0].NewRow();
                row["SetupChargeID"] = SetupChargeID;
                row["LineItemID"] = li.LineItemID;
                dsSetupChargesToLineItems.Tables[0].Rows.Add(row);
                // Update runs inside the loop. Each call inserts only the rows still marked Added
                // and then accepts them, so every pass sends exactly the one row added in that
                // pass. With three line items the database sees three separate inserts.
                aSetupChargesToLineItems.Update(dsSetupChargesToLineItems, "QuoteSetupChargesToLineItems");
            }
        }

        /// <summary>
        /// Rewrites the links in which this quote is the parent: all stored child links go first,
        /// then the quote's current ChildQuotes are inserted, so a child dropped from the list
        /// loses its link.
        /// </summary>
        private void UpdateQuoteChildren(clsQuotation oQD, SqlConnection pplusConn, DateTime quoteLastModified)
        {
            DeleteExistingQuoteChildren(oQD.QuotationID, pplusConn);
            // When there are no children, the delete alone runs and the quote ends with no stored
            // child links.
            if (oQD.ChildQuotes.Count > 0)
            {
                AddQuotesToQuotes(oQD.ChildQuotes, pplusConn, quoteLastModified);
            }
        }

        /// <summary>
        /// Removes every quotestoquotes row where the given quote is the parent. Rows where it is
        /// the child are untouched; DeleteExistingQuoteParents handles those.
        /// </summary>
        private void DeleteExistingQuoteChildren(Guid ParentID, SqlConnection pplusConn)
        {
            string cmd = "delete from quotestoquotes where parentquoteid = @ParentQuoteID";
            SqlCommand czap = new SqlCommand(cmd, pplusConn);
            SqlParameter Param;
            Param = new SqlParameter("@ParentQuoteID", SqlDbType.UniqueIdentifier);
            Param.Value = ParentID;
            czap.Parameters.Add(Param);
            czap.CommandTimeout = CommandTimeOut;
            czap.ExecuteNonQuery();
        }

        /// <summary>
        /// The counterpart of DeleteExistingQuoteChildren, keyed on the child column, so it removes
        /// the links to every parent of the given quote.
        /// </summary>
        private void DeleteExistingQuoteParents(Guid ChildID, SqlConnection pplusConn)
        {
            string cmd = "delete from quotestoquotes where childquoteid = @ChildQuoteID";
            SqlCommand czap = new SqlCommand(cmd, pplusConn);
            SqlParameter Param;
            Param = new SqlParameter("@ChildQuoteID", SqlDbType.UniqueIdentifier);
            Param.Value = ChildID;
            czap.Parameters.Add(Param);
            czap.CommandTimeout = CommandTimeOut;
            czap.ExecuteNonQuery();
        }

        /// <summary>
        /// Same delete-then-insert pattern as UpdateQuoteChildren, but from the child side: the
        /// stored parent links are cleared and ParentQuotes are written back.
        /// </summary>
        private void UpdateQuoteParents(clsQuotation oQD, SqlConnection pplusConn, DateTime quoteLastModified)
        {
            DeleteExistingQuoteParents(oQD.QuotationID, pplusConn);
            if (oQD.ParentQuotes.Count > 0)
            {
                AddQuotesToQuotes(oQD.ParentQuotes, pplusConn, quoteLastModified);
            }
        }

        /// <summary>
        /// Brings QuoteManualCustomerPriceItems in line with the quote's CustomerPriceItems. It
        /// reads the stored item IDs as strings, inserts each manually applied item not yet stored,
        /// and deletes each stored item that is gone from the quote or no longer manually applied.
        /// Items that are stored and still manual are left as they are.
        /// </summary>
        private void UpdatePriceItems(clsQuotation oQD, SqlConnection pplusConn)
        {
            string cmd = "select * from QuoteManualCustomerPriceItems where quoteid = @QuoteID";
            SqlCommand czap = new SqlCommand(cmd, pplusConn);
            SqlParameter Param;
            Param = new SqlParameter("@QuoteID", SqlDbType.UniqueIdentifier);
            Param.Value = oQD.QuotationID;
            czap.Parameters.Add(Param);
            czap.CommandTimeout = CommandTimeOut;

            var existingItems = new List<string>();
            using (var reader = czap.ExecuteReader())
            {
                // Reading ends at the last row or at the first row whose first column is NULL,
                // whichever is reached first. Rows after that point are not collected.
                while (reader.Read() && reader.IsDBNull(0) == false)
                {
                    // IDs are held as strings so they can be compared with cpItem.ID.ToString()
                    // below, and converted back with Convert.ToInt32 when a delete is needed.
                    existingItems.Add(Convert.ToString(reader["CustomerPriceItemID"]));
                }
                reader.Close();
            }

            foreach (CustomerPriceItem cpItem in oQD.CustomerPriceItems)
            {
                // FirstOrDefault over strings returns null when no match exists. An item is
                // inserted only when it is absent from the stored list and ManuallyApplied is
                // true; for example, stored {"5"} with a manual item 7 inserts 7 and skips 5.
                if (existingItems.FirstOrDefault(i => i == cpItem.ID.ToString()) == null && cpItem.ManuallyApplied)
                {
                    using (SqlCommand insert = new SqlCommand("AddQuoteManualCustomerPriceItem", pplusConn))
                    {
                        insert.CommandType = CommandType.StoredProcedure;

                        insert.Parameters.Add("@ID", SqlDbType.UniqueIdentifier);
                        insert.Parameters.Add("@QuoteID", SqlDbType.UniqueIdentifier);
                        insert.Parameters.Add("@CustomerPriceItemID", SqlDbType.Int);

                        // Each inserted row gets a new GUID key here; the price item itself is
                        // identified by the integer @CustomerPriceItemID.
                        insert.Parameters["@ID"].Value = Guid.NewGuid();
                        insert.Parameters["@QuoteID"].Value = oQD.QuotationID;
                        insert.Parameters["@CustomerPriceItemID"].Value = cpItem.ID;

                        insert.ExecuteNonQuery();
                    }
                }
            }

            // This second pass goes over the IDs that were stored before the inserts above, so
            // rows inserted during this call are never deleted in the same call.
            foreach (string item in existingItems)
            {
                CustomerPriceItem newItem = oQD.CustomerPriceItems.FirstOrDefault(cpi => cpi.ID.ToString() == item);
                // Continuing the example, stored "5" is deleted when item 5 is missing from
                // CustomerPriceItems or is present with ManuallyApplied false.
                if (newItem == null || newItem.ManuallyApplied == false)
                {
                    using (SqlCommand delete = new SqlCommand("delete from QuoteManualCustomerPriceItems where quoteid = @QuoteID and CustomerPriceItemID = @CustomerPriceItemID", pplusConn))
                    {
                        delete.CommandType = CommandType.Text;
                        delete.CommandTimeout = CommandTimeOut;

                        // The delete is keyed on both the price item ID and the quote ID.
                        delete.Parameters.Add("@QuoteID", SqlDbType.UniqueIdentifier).Value = oQD.QuotationID;
                        delete.Parameters.Add("@CustomerPriceItemID", SqlDbType.Int);

                        // The stored string came from Convert.ToString of the column, so it
                        // converts back to the same integer used by the delete statement.
                        delete.Parameters["@CustomerPriceItemID"].Value = Convert.ToInt32(item);

                        delete.ExecuteNonQuery();
                    }
                }

            }
        }

        /// <summary>
        /// Inserts one quotestoquotes row per distinct parent/child pair through the
        /// AddQuoteToQuote procedure. The parameters are declared once and their values are
        /// overwritten on each pass, so a single command object serves every row. quoteLastModified
        /// is bound once and is the same for all rows.
        /// </summary>
        private void AddQuotesToQuotes(QuoteRelationShipList relationships, SqlConnection pplusConn, DateTime quoteLastModified)
        {
            string cmd = "AddQuoteToQuote";
            using (SqlCommand cqoq = new SqlCommand(cmd, pplusConn))
            {
                cqoq.CommandType = CommandType.StoredProcedure;
                // Only the Add calls matter here; the param variable is reassigned each time and
                // never read afterwards.
                SqlParameter param = cqoq.Parameters.Add("@ParentQuoteID", SqlDbType.UniqueIdentifier);
                param = cqoq.Parameters.Add("@ChildQuoteID", SqlDbType.UniqueIdentifier);
                param = cqoq.Parameters.Add("@Comment", SqlDbType.Text);
                param = cqoq.Parameters.Add("@ParentQuoteNumber", SqlDbType.VarChar);
                param = cqoq.Parameters.Add("@ChildQuoteNumber", SqlDbType.VarChar);
                param = cqoq.Parameters.Add("@SortOrder", SqlDbType.Int);
                // SmallDateTime holds values to the minute, so SQL Server rounds any seconds in
                // quoteLastModified to the nearest minute.
                cqoq.Parameters.Add("@QuoteLastModified", SqlDbType.SmallDateTime).Value = quoteLastModified;

                // Holds the pairs already inserted during this call, so a pair listed twice
                // produces only one row.
                List<string> existingParentChildRelationships = new List<string>();
                foreach (QuoteRelationShip qqr in relationships)
                {
                    // The key joins the two GUID strings. Each GUID string has a fixed length of
                    // 36 characters, so the 72-character key maps to exactly one pair and two
                    // different pairs cannot collide.
                    if (!existingParentChildRelationships.Contains(qqr.ParentID.ToString() + qqr.ChildID.ToString()))
                    {
                        existingParentChildRelationships.Add(qqr.ParentID.ToString() + qqr.ChildID.ToString());
                        cqoq.Parameters["@ParentQuoteID"].Value = qqr.ParentID;
                        cqoq.Parameters["@ChildQuoteID"].Value = qqr.ChildID;
                        // Null and empty comments and quote numbers are both sent as SQL NULL, so
                        // an empty string is never stored in these columns.
                        if (string.IsNullOrEmpty(qqr.Comment))
                            cqoq.Parameters["@Comment"].Value = DBNull.Value;
                        else
                            cqoq.Parameters["@Comment"].Value = qqr.Comment;
                        if (string.IsNullOrEmpty(qqr.ParentQuoteNumber))
                            cqoq.Parameters["@ParentQuoteNumber"].Value = DBNull.Value;
                        else
                            cqoq.Parameters["@ParentQuoteNumber"].Value = qqr.ParentQuoteNumber;
                        if (string.IsNullOrEmpty(qqr.ChildQuoteNumber))
                            cqoq.Parameters["@ChildQuoteNumber"].Value = DBNull.Value;
                        else
                            cqoq.Parameters["@ChildQuoteNumber"].Value = qqr.ChildQuoteNumber;
                        cqoq.Parameters["@SortOrder"].Value = qqr.SortOrderPosition;
                        cqoq.ExecuteNonQuery();
                    }
                }
            }
        }

        /// <summary>
        /// Calls the UpdateQuoteLastModified procedure for one quote on a connection taken from
        /// GetSqlConnection.
        /// </summary>
        public override void UpdateQuoteLastModified(Guid quoteID, DateTime quoteLastModified)
        {
            using (SqlConnection conn = this.GetSqlConnection())
            {
                using (SqlCommand Cmd = this.CreateCommand(conn, "UpdateQuoteLastModified", CommandType.StoredProcedure))
                {
                    Cmd.Parameters.AddWithValue("@QuoteID", quoteID);
                    // DateTime.MinValue means no timestamp is supplied. The procedure then
                    // receives no @LastModified parameter at all; the value would also fall
                    // outside the smalldatetime range, which starts in 1900.
                    if (quoteLastModified != DateTime.MinValue)
                        Cmd.Parameters.Add("@LastModified", SqlDbType.SmallDateTime).Value = quoteLastModified;
                    Cmd.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Returns one hash column of a line item master as a string, or an empty string when the
        /// row is missing or the column is NULL. The column is picked by type.
        /// </summary>
        public override String GetLineItemMasterHashCode(LineItemMasterHashCodeTypes type, Guid LineItemMasterID)
        {
            String sHashCode = String.Empty;
            using (SqlConnection pplusConn = new SqlConnection(this.sDataBaseLocation))
            {
                pplusConn.Open();
                // The enum value is concatenated straight into the select list, so its string
                // form, normally the member name, has to match a LineItemMaster column name.
                // NOLOCK reads without taking shared locks, so the value may come from uncommitted
                // changes.
                String sSql = "Select " + type + " from LineItemMaster with (NOLOCK) where LineItemMasterID = @LineItemMasterID";
                using (SqlCommand cUpdate = new SqlCommand(sSql, pplusConn))
                {
                    SqlParameter Param = new SqlParameter("@LineItemMasterID", SqlDbType.UniqueIdentifier);
                    Param.Value = LineItemMasterID;
                    cUpdate.Parameters.Add(Param);
                    cUpdate.CommandType = CommandType.Text;
                    cUpdate.CommandTimeout = CommandTimeOut;
                    using (SqlDataReader reader = cUpdate.ExecuteReader())
                    {
                        if (reader.Read())
                        {
                            if (!reader.IsDBNull(0))
                            {
                                // GetString expects the column to hold character data; a column of
                                // another type would make this call throw.
                                sHashCode = reader.GetString(0);
                            }
                        }
                        reader.Close();
                    }
                }
            }

            return sHashCode;
        }

        /// <summary>
        /// Sets integrationhashcode to NULL on every line item master belonging to the quote. A
        /// quote with no line item masters is left unchanged and raises no error.
        /// </summary>
        public override void UpdateLineItemMasterIntegrationHashCodeToNullForQuote(Guid quoteID)
        {
            using (SqlConnection pplusConn = new SqlConnection(this.sDataBaseLocation))
            {
                pplusConn.Open();
                String sSql = "update lineitemmaster set integrationhashcode = null where quoteid = @quoteID";
                using (SqlCommand cUpdate = new SqlCommand(sSql, pplusConn))
                {
                    SqlParameter Param = new SqlParameter("@quoteID", SqlDbType.UniqueIdentifier);
                    Param.Value = quoteID;
                    cUpdate.Parameters.Add(Param);
                    cUpdate.CommandType = CommandType.Text;
                    cUpdate.CommandTimeout = CommandTimeOut;
                    cUpdate.ExecuteNonQuery();
                }
            }
        }
        /// <summary>
        /// Sets the senttobackendsystem flag, stored as 0 or 1, on every line item reached from the
        /// quote through lineitemmaster and quotes.
        /// </summary>
        public override void UpdateLineItemMasterSentToBackendSystemForQuote(Guid quoteID, bool sentToBackendSystem)
        {
            using (SqlConnection pplusConn = this.GetSqlConnection())
            {
                System.Text.StringBuilder sSql = new System.Text.StringBuilder();
                sSql.AppendLine("update lineitems ");
                sSql.AppendLine("set senttobackendsystem = @SentToBackendSystem ");
                // The subquery selects the target lineitemids through the joins, and the outer
                // update then changes those rows by ID.
                sSql.AppendLine("where lineitemid in (select lineitemid from lineitems ");
                sSql.AppendLine("inner join lineitemmaster on lineitemmaster.lineitemmasterid = lineitems.lineitemmasterid ");
                sSql.AppendLine("inner join quotes on quotes.quoteid = lineitemmaster.quoteid ");
                sSql.AppendLine("where quotes.quoteid = @quoteID) ");
                using (SqlCommand cUpdate = new SqlCommand(sSql.ToString(), pplusConn))
                {
                    cUpdate.Parameters.AddWithValue("@SentToBackendSystem", Convert.ToInt32(sentToBackendSystem));
                    cUpdate.Parameters.AddWithValue("@quoteID", quoteID);
                    cUpdate.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Opens its own connection for the connection-taking overload below. The using block
        /// closes it when the result returns.
        /// </summary>
        public LineItemMasterHashCode GetLineItemMasterHashCode(Guid LineItemMasterID)
        {
            using (SqlConnection pplusConn = new SqlConnection(this.sDataBaseLocation))
            {
                pplusConn.Open();
                return GetLineItemMasterHashCode(LineItemMasterID, pplusConn);
            }
        }

        /// <summary>
        /// Reads the three hash columns of one line item master on the caller's connection. When no
        /// row matches, the returned object is left as newly constructed, with LineItemMasterID
        /// never assigned.
        /// </summary>
        public LineItemMasterHashCode GetLineItemMasterHashCode(Guid LineItemMasterID, SqlConnection pplusConn)
        {
            LineItemMasterHashCode HashCode = new LineItemMasterHashCode();

            String sSql = "Select LineItemMasterID, HashCode, HashCodeNoLineItemNumbers, HashCodeLineItemNumbers from LineItemMaster " +
                          "where LineItemMasterID = @LineItemMasterID";
            using (SqlCommand cLookup = new SqlCommand(sSql, pplusConn))
            {
                SqlParameter Param = new SqlParameter("@LineItemMasterID", SqlDbType.UniqueIdentifier);
                Param.Value = LineItemMasterID;
                cLookup.Parameters.Add(Param);
                cLookup.CommandType = CommandType.Text;
                cLookup.CommandTimeout = CommandTimeOut;
                using (SqlDataReader oDataReader = cLookup.ExecuteReader())
                {
                    if (oDataReader.Read())
                    {
                        // Columns are read by position, so their order must match the select list:
                        // ID, HashCode, HashCodeNoLineItemNumbers, HashCodeLineItemNumbers.
                        HashCode.LineItemMasterID = oDataReader.GetGuid(0);
                        if (!oDataReader.IsDBNull(1))
                            HashCode.HashCode = oDataReader.GetString(1);
                        if (!oDataReader.IsDBNull(2))
                            HashCode.HashCodeNoLineItemNumbers = oDataReader.GetString(2);
                        // The HashCodeLineItemNumbers column is stored in the HashCodeLineNumbers
                        // property.
                        if (!oDataReader.IsDBNull(3))
                            HashCode.HashCodeLineNumbers = oDataReader.GetString(3);
                    }
                }
            }

            return HashCode;
        }

        /// <summary>
        /// Gets the same three hash values as GetLineItemMasterHashCode, but from the
        /// GetLineItemMasterHashCodeEntry procedure. Its result set has the hashes at positions 0
        /// to 2, with no ID column.
        /// </summary>
        public override LineItemMasterHashCode GetHashCodeEntryForLineItemMaster(Guid LineItemMasterID)
        {

            LineItemMasterHashCode HashCode = new LineItemMasterHashCode();
            using (SqlConnection cnTransaction = new SqlConnection())
            {
                cnTransaction.ConnectionString = this.sDataBaseLocation;
                cnTransaction.Open();
                using (SqlCommand cLookup = new SqlCommand("GetLineItemMasterHashCodeEntry", cnTransaction))
                {
                    cLookup.CommandType = CommandType.StoredProcedure;
                    cLookup.CommandTimeout = CommandTimeOut;
                    cLookup.Parameters.AddWithValue("@LineItemMasterID", LineItemMasterID);
                    using (SqlDataReader reader = cLookup.ExecuteReader())
                    {
                        if (reader.Read())
                        {
                            // The ID is copied from the argument and set only when a row came
                            // back, so an unset ID tells the caller that no entry was found.
                            HashCode.LineItemMasterID = LineItemMasterID;
                            if (!reader.IsDBNull(0))
                                HashCode.HashCode = reader.GetString(0);
                            if (!reader.IsDBNull(1))
                                HashCode.HashCodeNoLineItemNumbers = reader.GetString(1);
                            if (!reader.IsDBNull(2))
                                HashCode.HashCodeLineNumbers = reader.GetString(2);
                        }
                    }
                }
            }
            return HashCode;
        }
        /// <summary>
        /// Builds one hash-code entry for each line item master of the quote, in the order the
        /// server returns them. A quote with no masters gives an empty list.
        /// </summary>
        public override LineItemMasterHashCodeList GetHashCodesForQuote(Guid QuoteID)
        {
            LineItemMasterHashCodeList HashCodes = new LineItemMasterHashCodeList();
            using (SqlConnection cnTransaction = new SqlConnection())
            {
                cnTransaction.ConnectionString = this.sDataBaseLocation;
                cnTransaction.Open();
                String sSql = "Select LineItemMasterID, HashCode, HashCodeNoLineItemNumbers, HashCodeLineItemNumbers from LineItemMaster " +
                              "where QuoteID = @QuoteID";
                using (SqlCommand cLookup = new SqlCommand(sSql, cnTransaction))
                {
                    SqlParameter Param = new SqlParameter("@QuoteID", SqlDbType.UniqueIdentifier);
                    Param.Value = QuoteID;
                    cLookup.Parameters.Add(Param);
                    cLookup.CommandType = CommandType.Text;
                    cLookup.CommandTimeout = CommandTimeOut;
                    using (SqlDataReader oDataReader = cLookup.ExecuteReader())
                    {
                        while (oDataReader.Read())
                        {
                            // A new object is made for each row. Reusing a single instance would
                            // fill the list with references to the last row.
                            LineItemMasterHashCode HashCode = new LineItemMasterHashCode();
                            HashCode.LineItemMasterID = oDataReader.GetGuid(0);
                            if (!oDataReader.IsDBNull(1))
                                HashCode.HashCode = oDataReader.GetString(1);
                            if (!oDataReader.IsDBNull(2))
                                HashCode.HashCodeNoLineItemNumbers = oDataReader.GetString(2);
                            if (!oDataReader.IsDBNull(3))
                                HashCode.HashCodeLineNumbers = oDataReader.GetString(3);
                            HashCodes.Add(HashCode);
                        }
                    }
                }
            }
            return HashCodes;
        }

        /// <summary>
        /// Opens a dedicated connection, asks the server for its time through the overload below,
        /// and disposes the connection when the call returns.
        /// </summary>
        public override DateTime GetServerTime()
        {
            using (SqlConnection pplusConn = new SqlConnection(this.sDataBaseLocation))
            {
                pplusConn.Open();
                return GetServerTime(pplusConn);
            }
        }

        /// <summary>
        /// Uses the GetServerTime procedure so the timestamp comes from the database server rather
        /// than the local clock.
        /// </summary>
        public DateTime GetServerTime(SqlConnection pplusConn)
        {
            // DateTime.MaxValue is what the caller gets when the procedure returns no rows.
            DateTime ServerDateTime = DateTime.MaxValue;
            using (SqlCommand cLookup = new SqlCommand("GetServerTime", pplusConn))
            {
                cLookup.CommandType = CommandType.StoredProcedure;
                cLookup.CommandTimeout = CommandTimeOut;
                using (SqlDataReader oDataReader = cLookup.ExecuteReader())
                {
                    // When several rows come back, each one overwrites the last, so the final
                    // row's value is returned.
                    while (oDataReader.Read())
                    {
                        ServerDateTime = oDataReader.GetDateTime(0);
                    }
                }
            }
            return ServerDateTime;
        }

        /// <summary>
        /// Builds the verification-fields message and posts it for the quote on a new connection,
        /// under the instance lock. The post is attributed to this.UserID.
        /// </summary>
        public override void PostUpdateQuoteVerificationFieldsMssage(Guid QuoteID, string QuoteNumber, Guid VerificationStatusModifiedUserID, Guid VerificationCompletedUserID, QuoteVerificationStatuses VerificationStatus, DateTime LastServerUpdate)
        {
            lock (this.m_oLockObject)
            {
                using (SqlConnection pplusConn = new SqlConnection())
                {
                    pplusConn.ConnectionString = this.sDataBaseLocation;
                    pplusConn.Open();
                    // The message is built inside the lock, after the connection is open. If the
                    // open throws, nothing is built and nothing is posted.
                    string QuoteData = this.CreateUpdateQuoteVerificationFieldsMessage(QuoteID, QuoteNumber, VerificationStatusModifiedUserID, VerificationCompletedUserID, VerificationStatus, LastServerUpdate);
                    this.PostMessageForQuote(QuoteID, QuoteData, "Quote " + QuoteNumber + " updated verification fields", true, false, this.UserID, pplusConn);
                }
            }
        }

        /// <summary>
        /// Returns the XML for an "updatequote" message. The root holds messagedata, with the user
        /// text and an updatedatabase/quote block of verification fields, followed by the
        /// backgroundprocessing and displaymessagetouser flags, here "true" and "false".
        /// </summary>
        private string CreateUpdateQuoteVerificationFieldsMessage(Guid QuoteID, string QuoteNumber, Guid VerificationStatusModifiedUserID, Guid VerificationCompletedUserID, QuoteVerificationStatuses VerificationStatus, DateTime LastServerUpdate)
        {
            StringBuilder sb = new StringBuilder();
            // The writer sends its output into sb, so sb holds the complete document only after
            // the Flush and Close at the end.
            XmlWriter writer = XmlWriter.Create(sb, XmlSettingHelper.GetSettings());

            writer.WriteStartElement("ZALDETIAMessage");
            writer.WriteAttributeString("type", "updatequote");

            // With the invariant culture, the timestamp below uses the same digits and separators
            // whatever the machine's regional settings.
            IFormatProvider culture = CultureInfo.InvariantCulture;

            writer.WriteStartElement("messagedata", null);
            writer.WriteStartElement("usermessage", null);
            writer.WriteString("Quote " + QuoteNumber + " updated verification fields");
            writer.WriteEndElement();
            writer.WriteStartElement("updatedatabase", null);
            writer.WriteStartElement("quote", null);
            writer.WriteStartElement("quoteid", null);
            writer.WriteString(QuoteID.ToString());
            writer.WriteEndElement();
            writer.WriteStartElement("quotenumber", null);
            writer.WriteString(QuoteNumber);
            writer.WriteEndElement();
            writer.WriteStartElement("quoteverificationstatus", null);
            // The status is written as its underlying integer, not its name; an enum member with
            // value 2 is written as "2".
            writer.WriteString(Convert.ToInt32(VerificationStatus).ToString());
            writer.WriteEndElement();
            writer.WriteStartElement("quoteverificationcompleteduserid", null);
            writer.WriteString(VerificationCompletedUserID.ToString());
            writer.WriteEndElement();
            writer.WriteStartElement("quoteverificationstatusmodifieduserid", null);
            writer.WriteString(VerificationStatusModifiedUserID.ToString());
            writer.WriteEndElement();
            writer.WriteStartElement("LastServerUpdate", null);
            // The 24-hour pattern gives text such as 2001-02-03 14:05:06, without fractional
            // seconds or a time zone offset.
            writer.WriteString(LastServerUpdate.ToString("yyyy-MM-dd HH:mm:ss", culture));
            writer.WriteEndElement();
            // These three calls close quote, updatedatabase and messagedata in turn, so the two
            // flags below become direct children of the root element.
            writer.WriteEndElement();
            writer.WriteEndElement();
            writer.WriteEndElement();

            writer.WriteStartElement("backgroundprocessing", null);
            writer.WriteString("true");
            writer.WriteEndElement();
            writer.WriteStartElement("displaymessagetouser", null);
            writer.WriteString("false");
            writer.WriteEndElement();

            writer.WriteEndElement();

            // Close also ends any elements still open. Flush pushes the buffered text into sb
            // before it is read.
            writer.Flush();
            writer.Close();
            return sb.ToString();
        }

        /// <summary>
        /// Posts a pending-verification message for the quote, attributed to the UserID argument
        /// rather than the instance's user. The post is serialized by the same lock as the other
        /// Post methods.
        /// </summary>
        public override void PostQuotePendingVerificationMessage(Guid QuoteID, string QuoteNumber, DateTime LastServerUpdate, Guid UserID)
        {
            lock (this.m_oLockObject)
            {
                using (SqlConnection pplusConn = new SqlConnection())
                {
                    pplusConn.ConnectionString = this.sDataBaseLocation;
                    pplusConn.Open();
                    string QuoteData = this.CreateQuotePendingVerificationMessage(QuoteID, QuoteNumber, LastServerUpdate);
                    this.PostMessageForQuote(QuoteID, QuoteData, "Quote " + QuoteNumber + " is now pending verification", true, true, UserID, pplusConn);
                }
            }
        }

        /// <summary>
        /// Builds a "pendingverification" message with the same layout as the verification-fields
        /// message. The quote block carries a status element set to QuoteStatus.PendingVerification
        /// as an integer, and both flags are "true". The usermessage text ends with a period; the
        /// subject passed to PostMessageForQuote does not.
        /// </summary>
        private string CreateQuotePendingVerificationMessage(Guid QuoteID, string QuoteNumber, DateTime LastServerUpdate)
        {
            StringBuilder sb = new StringBuilder();
            XmlWriter writer = XmlWriter.Create(sb, XmlSettingHelper.GetSettings());

            writer.WriteStartElement("ZALDETIAMessage");
            writer.WriteAttributeString("type", "pendingverification");

            IFormatProvider culture = CultureInfo.InvariantCulture;

            writer.WriteStartElement("messagedata", null);
            writer.WriteStartElement("usermessage", null);
            writer.WriteString("Quote " + QuoteNumber + " is now pending verification.");
            writer.WriteEndElement();
            writer.WriteStartElement("updatedatabase", null);
            writer.WriteStartElement("quote", null);
            writer.WriteStartElement("quoteid", null);
            writer.WriteString(QuoteID.ToString());
            writer.WriteEndElement();
            writer.WriteStartElement("quotenumber", null);
            writer.WriteString(QuoteNumber);
            writer.WriteEndElement();
            writer.WriteStartElement("status", null);
            // The status is fixed by this method, so the message always reports
            // PendingVerification, whatever status the quote has in memory.
            writer.WriteString(Convert.ToInt32(QuoteStatus.PendingVerification).ToString());
            writer.WriteEndElement();
            writer.WriteStartElement("LastServerUpdate", null);
            writer.WriteString(LastServerUpdate.ToString("yyyy-MM-dd HH:mm:ss", culture));
            writer.WriteEndElement();
            writer.WriteEndElement();
            writer.WriteEndElement();
            writer.WriteEndElement();

            writer.WriteStartElement("backgroundprocessing", null);
            writer.WriteString("true");
            writer.WriteEndElement();
            writer.WriteStartElement("displaymessagetouser", null);
            writer.WriteString("true");
            writer.WriteEndElement();

            writer.WriteEndElement();

            writer.Flush();
            writer.Close();
            return sb.ToString();
        }

        /// <summary>
        /// Builds a verification-complete message from the quote's number and verification user IDs
        /// and posts it under the instance lock. The post is attributed to this.gUserID.
        /// </summary>
        public override void PostQuoteVerificationCompleteMessage(clsQuotation Quote)
        {
            lock (this.m_oLockObject)
            {
                using (SqlConnection pplusConn = new SqlConnection())
                {
                    pplusConn.ConnectionString = this.sDataBaseLocation;
                    pplusConn.Open();
                    // The LastServerUpdate value comes from GetLastUpdateTime for the quote's ID,
                    // not from the clsQuotation object, and is looked up while the lock is held.
                    string QuoteData = this.CreateQuoteVerificationCompleteMessage(Quote.QuotationID, Quote.UserQuoteNumber, Quote.QuoteVerificationCompletedUserID, Quote.QuoteVerificationStatusModifiedUserID, this.GetLastUpdateTime(Quote.QuotationID));
                    this.PostMessageForQuote(Quote.QuotationID, QuoteData, "Quote " + Quote.UserQuoteNumber + " has been verified", true, true, this.gUserID, pplusConn);
                }
            }
        }
    }
}
