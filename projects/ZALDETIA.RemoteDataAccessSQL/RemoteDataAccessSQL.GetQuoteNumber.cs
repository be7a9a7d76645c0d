/*
 * Reads and writes quote-related rows in SQL Server for one part of the RemoteDataAccessSQL
 * data-access class. It covers quote numbers, lightweight quote summaries, soft deletion,
 * recursive line-item-master deletion, per-client flags, and the full load of a quote with its
 * dependent data. Several public methods serialize on the shared m_oLockObject, and most commands
 * take their timeout from CommandTimeOut. The full quote load first picks a schema-specific loader
 * and then fills each dependent collection over one shared open connection. The private helpers at
 * the end build connections and commands, and an optional snapshot-isolation transaction scope
 * whose isolation level the caller resets with ResetIsolationLevel.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Data.SqlClient;
using System.Transactions;
using System.Data;


using TormeVex;
using TormeVex.Quotation;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.IDataAccess;
using TormeVex.Scheduling;




namespace ZALDETIA.RemoteDataAccessSQL
{
    public partial class RemoteDataAccessSQL : ARemoteDataAccessSQL
    {
        /// <summary>
        /// Returns the QuoteNumber column for the given quote, or an empty string when the ID is
        /// Guid.Empty, no row matches, or the stored value is NULL.
        /// </summary>
        public override string GetQuoteNumber(Guid QuoteID)
        {

            // Holding the shared lock means this lookup never runs at the same time as other
            // locked members of the same instance.
            lock (m_oLockObject)
            {
                // Guid.Empty is treated as "no quote" and answered without opening a connection.
                if (QuoteID != Guid.Empty)
                {
                    string QuoteNumber = String.Empty;

                    // Uses the m_sFENMEROConnectionNoEnlist connection string rather than
                    // sDataBaseLocation, which most other methods in this class use.
                    using (SqlConnection oConnection = new SqlConnection(m_sFENMEROConnectionNoEnlist))
                    {
                        oConnection.Open();

                        // The NOLOCK hint reads without taking shared locks, so the lookup is not
                        // blocked by writers but may see uncommitted data.
                        using (SqlCommand cmd = new SqlCommand("SELECT QuoteNumber FROM Quotes WITH (NOLOCK) WHERE QuoteID = @QuoteID", oConnection))
                        {
                            SqlParameter par = new SqlParameter("@QuoteID", SqlDbType.UniqueIdentifier);
                            par.Value = QuoteID;
                            cmd.Parameters.Add(par);

                            cmd.CommandTimeout = CommandTimeOut;
                            cmd.CommandType = CommandType.Text;

                            using (SqlDataReader reader = cmd.ExecuteReader())
                            {

                                // Only the first row is read; a missing row or a NULL column
                                // leaves QuoteNumber as the empty string set above.
                                if (reader.Read() && !reader.IsDBNull(0))
                                {
                                    QuoteNumber = reader.GetString(0);
                                }

                                reader.Close();
                            }
                        }
                    }
                    return QuoteNumber;
                }
                else
                {
                    return String.Empty;
                }
            }
        }

        /// <summary>
        /// Builds "SELECT [TOP n] &lt;fixed column list&gt; " followed by the caller's
        /// FROM/WHERE/ORDER text, runs it, and maps each row into a QuoteLimitedInfo.
        /// FromWhereOrder must start with the FROM clause, because nothing is inserted between the
        /// column list and it. Callers are expected to hold m_oLockObject.
        /// </summary>
        private QuoteLimitedInfoList GetQuoteLimitedInfoList(string FromWhereOrder, int MaxCount, params SqlParameter[] parameters)
        {
            QuoteLimitedInfoList oList = new QuoteLimitedInfoList();

            string SubText;
            // A negative MaxCount means no row limit. Zero or a positive value adds TOP, so for
            // example 25 yields "SELECT TOP 25" and 0 yields "SELECT TOP 0", which returns no
            // rows.
            if (MaxCount < 0)
            {
                SubText = "SELECT ";
            }
            else
            {
                SubText = "SELECT TOP " + MaxCount.ToString();
            }


            string fieldSection = " Quotes.QuoteID, Quotes.QuoteName, Quotes.ProjectName, Quotes.status, Quotes.quotelocation, Quotes.quotenumber, Quotes.errorstatus, Quotes.FlagStatus, Quotes.readonly, Quotes.HasNoManufacturerLines, Quotes.HasLinesThatHaveNotBeenOrdered, Quotes.IsInvoiced, Quotes.ChildType, Quotes.EarliestLRD, Quotes.AllLinesPastLRD, Quotes.ManufacturingStatus, Quotes.PONumber, Quotes.CreationDate, Quotes.QuoteType, Quotes.TotalDealerPrice, Quotes.TotalTwoStepPrice, Quotes.TotalCustomerPrice, ";

            // MAX(1) over the QuotesToQuotes links returns 1 when the quote is a parent of at
            // least one row and NULL when it has none. This is why HasChildQuotes is null-checked
            // below rather than read as a plain bit.
            fieldSection = fieldSection + "HasChildQuotes = (SELECT MAX(1) FROM QuotesToQuotes WITH (NOLOCK) WHERE QuotesToQuotes.ParentQuoteID = Quotes.QuoteID) ";
            fieldSection = fieldSection + ", Quotes.Opportunity ";

            using (SqlConnection conn = new SqlConnection(sDataBaseLocation))
            {
                conn.Open();

                // The statement is plain concatenation, so the field section's leading space is
                // what separates "TOP n" from the first column name.
                SqlCommand cmd = new SqlCommand(SubText + fieldSection + FromWhereOrder, conn);
                // Parameters are optional; a null array adds none, which only works if
                // FromWhereOrder references no @ parameters.
                if (parameters != null)
                {
                    cmd.Parameters.AddRange(parameters);
                }
                using (SqlDataReader reader = cmd.ExecuteReader())
                {

                    while (reader.Read())
                    {
                        QuoteLimitedInfo oInfo = new QuoteLimitedInfo();

                        // QuoteID, Status and QuoteLocation are cast without a DBNull check, so a
                        // NULL in any of them throws InvalidCastException and aborts the whole
                        // list.
                        oInfo.QuoteID = (Guid)reader["QuoteID"];
                        oInfo.Status = (QuoteStatus)reader["Status"];
                        oInfo.Location = (QuoteLocations)reader["QuoteLocation"];

                        // Column names are looked up by name; SqlDataReader falls back to
                        // case-insensitive matching, so "QuoteName" finds the lowercase column
                        // names used in the SELECT.
                        if (reader["QuoteName"] != System.DBNull.Value)
                        {
                            oInfo.QuoteName = (string)reader["QuoteName"];
                        }

                        if (reader["ProjectName"] != System.DBNull.Value)
                        {
                            oInfo.ProjectName = (string)reader["ProjectName"];
                        }
                        if (reader["QuoteNumber"] != System.DBNull.Value)
                        {
                            oInfo.QuoteNumber = (string)reader["QuoteNumber"];
                        }

                        if (reader["ErrorStatus"] != System.DBNull.Value)
                        {
                            // ErrorStatus is narrowed to Int16 before the enum cast, so a stored
                            // value outside -32768..32767 raises OverflowException.
                            oInfo.QuoteError = (QuoteErrors)Convert.ToInt16(reader["ErrorStatus"]);
                        }
                        if (reader["FlagStatus"] != System.DBNull.Value)
                        {
                            oInfo.QuoteFlag = (QuoteFlags)Convert.ToInt32(reader["FlagStatus"]);
                        }
                        if (reader["ReadOnly"] != System.DBNull.Value)
                        {
                            // The direct (int) cast requires ReadOnly to arrive as a SQL int; any
                            // nonzero value becomes true.
                            oInfo.ReadOnly = Convert.ToBoolean((int)reader["ReadOnly"]);
                        }

                        if (reader["HasLinesThatHaveNotBeenOrdered"] != System.DBNull.Value)
                        {
                            oInfo.HasLinesThatHaveNotBeenOrdered= Convert.ToBoolean(reader["HasLinesThatHaveNotBeenOrdered"]);
                        }

                        if (reader["HasNoManufacturerLines"] != System.DBNull.Value)
                        {
                            oInfo.HasNoManufacturerLines= Convert.ToBoolean(reader["HasNoManufacturerLines"]);
                        }

                        if (reader["ChildType"] != System.DBNull.Value)
                        {
                            oInfo.ChildType= (ChildQuoteTypes)Convert.ToInt32(reader["ChildType"]);
                        }
                        if (reader["IsInvoiced"] != System.DBNull.Value)
                        {
                            // IsInvoiced goes through Int32 first, so any nonzero numeric value
                            // maps to Invoiced = true.
                            oInfo.Invoiced = Convert.ToBoolean(Convert.ToInt32(reader["IsInvoiced"]));
                        }
                        if (reader["EarliestLRD"] != System.DBNull.Value)
                        {
                            oInfo.EarliestLRD = Convert.ToDateTime(reader["EarliestLRD"]);
                        }

                        if (reader["AllLinesPastLRD"] != System.DBNull.Value)
                        {
                            oInfo.AllLinesPastLRD = Convert.ToBoolean(reader["AllLinesPastLRD"]);
                        }

                        // A NULL here means the subquery found no child links, so HasChildQuotes
                        // keeps its default value.
                        if (reader["HasChildQuotes"] != System.DBNull.Value)
                        {
                            oInfo.HasChildQuotes = Convert.ToBoolean(reader["HasChildQuotes"]);
                        }

                        if (reader["ManufacturingStatus"] != System.DBNull.Value)
                        {
                            oInfo.ManufacturingStatus = (ScheduledStatus)Convert.ToInt32(reader["ManufacturingStatus"]);
                        }

                        if (reader["PONumber"] != System.DBNull.Value)
                        {
                            oInfo.PONumber = (string)reader["PONumber"];
                        }

                        if (reader["CreationDate"] != System.DBNull.Value)
                        {
                            oInfo.CreationDate = Convert.ToDateTime(reader["CreationDate"]);
                        }

                        if (reader["QuoteType"] != System.DBNull.Value)
                        {
                            oInfo.QuoteType= (QuoteTypes)Convert.ToInt32(reader["QuoteType"]);
                        }

                        if (reader["TotalDealerPrice"] != System.DBNull.Value)
                        {
                            oInfo.TotalDealerPrice = Convert.ToDouble(reader["TotalDealerPrice"]);
                        }

                        if (reader["TotalTwoStepPrice"] != System.DBNull.Value)
                        {
                            oInfo.TotalTwoStepPrice = Convert.ToDouble(reader["TotalTwoStepPrice"]);
                        }
                        if (reader["TotalCustomerPrice"] != System.DBNull.Value)
                        {
                            oInfo.TotalCustomerPrice = Convert.ToDouble(reader["TotalCustomerPrice"]);
                        }

                        if (reader["Opportunity"] != System.DBNull.Value)
                        {
                            oInfo.OpportunityID = (string)reader["Opportunity"];
                        }

                        // Rows are appended in the order the reader returns them, which follows
                        // whatever ORDER BY the caller supplied.
                        oList.Add(oInfo);
                    }
                }
            }
            return oList;
        }



        /// <summary>
        /// Returns summaries of the quotes whose ProjectName equals projectName, excluding any
        /// quote IDs listed in quoteIDsToSkip. The result is capped at maxNum rows when maxNum is
        /// positive.
        /// </summary>
        public override QuoteLimitedInfoList GetQuoteLimitedInfo(string projectName, int maxNum, List<Guid> quoteIDsToSkip)
        {
            System.Text.StringBuilder oSb = new System.Text.StringBuilder();

            // Maps "no limit" onto the helper's negative convention: maxNum 10 gives TOP 10, while
            // maxNum 0 or -3 gives -1 and therefore no TOP clause.
            int iMaxCount = maxNum > 0 ?  maxNum : -1;

            lock (m_oLockObject)
            {
                oSb.Append("FROM Quotes WHERE projectName = @ProjectName ");
                SqlParameter parProjectName = new SqlParameter("@ProjectName", SqlDbType.NVarChar);
                // A null project name is sent as an empty string, so it matches only quotes whose
                // ProjectName is exactly empty, not NULL ones.
                parProjectName.Value = projectName ?? String.Empty;

                //do not return these quotes
                if (quoteIDsToSkip != null && quoteIDsToSkip.Count > 0)
                {
                    // Each skipped ID is written as a quoted string literal inside the list. For
                    // example, two IDs a and b produce "AND QuoteID NOT IN ( 'a' , 'b' ) ".
                    oSb.Append("AND QuoteID NOT IN (");

                    bool bFirst = true;
                    foreach (Guid oItem in quoteIDsToSkip)
                    {
                        if (!bFirst)
                        {
                            oSb.Append(", '" + oItem.ToString() + "' ");
                        }
                        else
                        {
                            // Flipping the flag after the first element makes every later ID get a
                            // leading comma.
                            bFirst = !bFirst;
                            oSb.Append(" '" + oItem.ToString() + "' ");
                        }
                    }
                    oSb.Append(") ");
                }

                // The NOT IN list is embedded in the text itself, so @ProjectName is the only
                // parameter passed.
                return GetQuoteLimitedInfoList(oSb.ToString(), iMaxCount, parProjectName);
            }


        }
        /// <summary>
        /// Loads one quote's summary by ID and, when AddQuoteChildren is true and the quote has
        /// child links, also loads its children. An unknown ID returns a fresh object whose Status
        /// is eCreated and whose other fields keep their defaults.
        /// </summary>
        public override QuoteLimitedInfo GetQuoteLimitedInfo(Guid QuoteID, bool AddQuoteChildren)
        {
            QuoteLimitedInfo oInfo = new QuoteLimitedInfo();

            // bDataRead records whether any row came back, so the child lookup below is skipped
            // for a missing quote.
            bool bDataRead = false;
            lock (m_oLockObject)
            {
                using (SqlConnection conn = new SqlConnection())
                {
                    conn.ConnectionString = sDataBaseLocation;
                    conn.Open();
                    using (SqlCommand cmd = new SqlCommand("Select QuoteID, QuoteName, ProjectName, status, quotelocation, quotenumber, errorstatus, readonly, ManufacturingStatus, " +
                                                        "PONumber, CreationDate, QuoteType, TotalDealerPrice, TotalTwoStepPrice, TotalCustomerPrice, " +
                                                        "Opportunity, " +
                                                        "haschildquotes = (SELECT MAX(1) FROM QuotesToQuotes WITH (NOLOCK) WHERE QuotesToQuotes.ParentQuoteID = Quotes.QuoteID) " +
                                                        "from Quotes where QuoteID = @QuoteID order by ProjectName", conn))
                    {
                        // The ID is bound as a typed uniqueidentifier parameter, so no string
                        // conversion takes place.
                        cmd.Parameters.Add("@QuoteID", SqlDbType.UniqueIdentifier).Value = QuoteID;
                        cmd.CommandTimeout = RemoteDataAccessSQL.CommandTimeOut;
                        cmd.CommandType = CommandType.Text;

                        //set default values
                        oInfo.Status = QuoteStatus.eCreated;

                        using (SqlDataReader reader = cmd.ExecuteReader())
                        {


                            // Each row overwrites the same object, so if several rows matched, the
                            // values of the last one read would remain.
                            while (reader.Read())
                            {
                                bDataRead = true;

                                oInfo.QuoteID = (Guid)reader["QuoteID"];

                                if (reader["QuoteName"] != System.DBNull.Value)
                                {
                                    oInfo.QuoteName = (string)reader["QuoteName"];
                                }

                                if (reader["ProjectName"] != System.DBNull.Value)
                                {
                                    oInfo.ProjectName = (string)reader["ProjectName"];
                                }
                                if (reader["QuoteNumber"] != System.DBNull.Value)
                                {
                                    oInfo.QuoteNumber = (string)reader["QuoteNumber"];
                                }

                                if (reader["ErrorStatus"] != System.DBNull.Value)
                                {
                                    oInfo.QuoteError = (QuoteErrors)Convert.ToInt16(reader["ErrorStatus"]);
                                }

                                if (reader["ReadOnly"] != System.DBNull.Value)
                                {
                                    oInfo.ReadOnly = Convert.ToBoolean((int)reader["ReadOnly"]);
                                }

                                // Status and QuoteLocation are cast without a null check, so a
                                // NULL in either column throws and overrides the eCreated default.
                                oInfo.Status = (QuoteStatus)reader["Status"];

                                oInfo.Location = (QuoteLocations)reader["QuoteLocation"];

                                if (reader["HasChildQuotes"] != System.DBNull.Value)
                                {
                                    oInfo.HasChildQuotes = Convert.ToBoolean(reader["HasChildQuotes"]);
                                }

                                if (reader["ManufacturingStatus"] != System.DBNull.Value)
                                {
                                    oInfo.ManufacturingStatus = (ScheduledStatus)Convert.ToInt32(reader["ManufacturingStatus"]);
                                }

                                if (reader["PONumber"] != System.DBNull.Value)
                                {
                                    oInfo.PONumber= (string)reader["PONumber"];
                                }

                                if (reader["CreationDate"] != System.DBNull.Value)
                                {
                                    oInfo.CreationDate = Convert.ToDateTime(reader["CreationDate"]);
                                }

                                if (reader["QuoteType"] != System.DBNull.Value)
                                {
                                    oInfo.QuoteType= (QuoteTypes)Convert.ToInt32(reader["QuoteType"]);
                                }

                                if (reader["TotalDealerPrice"] != System.DBNull.Value)
                                {
                                    oInfo.TotalDealerPrice = Convert.ToDouble(reader["TotalDealerPrice"]);
                                }

                                if (reader["TotalTwoStepPrice"] != System.DBNull.Value)
                                {
                                    oInfo.TotalTwoStepPrice = Convert.ToDouble(reader["TotalTwoStepPrice"]);
                                }
                                if (reader["TotalCustomerPrice"] != System.DBNull.Value)
                                {
                                    oInfo.TotalCustomerPrice = Convert.ToDouble(reader["TotalCustomerPrice"]);
                                }

                                if (reader["Opportunity"] != System.DBNull.Value)
                                {
                                    oInfo.OpportunityID= (string)reader["Opportunity"];
                                }
                            }

                            reader.Close();
                            conn.Close();
                        }
                    }
                }
            }
            //Get Child Quotes if required
            if (bDataRead && AddQuoteChildren)
            {
                // HasChildQuotes is true only when the subquery returned 1. GetQuoteChildren runs
                // after the lock is released, so it is not serialized with the summary read.
                if (oInfo.HasChildQuotes)
                {
                    oInfo.Children = this.GetQuoteChildren(QuoteID);
                }
            }

            return oInfo;
        }

        /// <summary>
        /// Runs the GetPKVersionComment stored procedure and returns the first column of its first
        /// row as a string. An empty string is returned when there is no row or the value is NULL.
        /// </summary>
        public override string GetPKVersionComment(Guid VersionID)
        {
            string sComment = string.Empty;

            using (SqlConnection conn = new SqlConnection())
            {
                conn.ConnectionString = sDataBaseLocation;
                conn.Open();

                using (SqlCommand cmd = new SqlCommand("GetPKVersionComment", conn))
                {
                    cmd.Parameters.AddWithValue("@VersionID", VersionID);
                    cmd.CommandTimeout = CommandTimeOut;
                    cmd.CommandType = CommandType.StoredProcedure;

                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {

                        // Any rows after the first are ignored.
                        if (reader.Read())
                        {
                            if (!reader.IsDBNull(0))
                            {
                                sComment = reader.GetString(0);
                            }
                        }

                        reader.Close();
                        conn.Close();
                    }
                }
            }
            return sComment;
        }

        /// <summary>
        /// Soft-deletes a quote by setting its Status to the integer value of QuoteStatus.eDeleted;
        /// the row itself stays in the table.
        /// </summary>
        public override bool DeleteQuote(Guid quoteID)
        {
            string sSQLStatement = "UPDATE dbo.Quotes SET Status = @QuoteStatus WHERE QuoteID = @QuoteID";
            using (SqlConnection conn = new SqlConnection(this.sDataBaseLocation))
            {
                using (SqlCommand cmd = new SqlCommand(sSQLStatement, conn))
                {

                    conn.Open();
                    cmd.CommandTimeout = RemoteDataAccessSQL.CommandTimeOut;

                    cmd.Parameters.AddWithValue("@QuoteStatus", Convert.ToInt32(QuoteStatus.eDeleted));
                    cmd.Parameters.AddWithValue("@QuoteID", quoteID);
                    // The affected-row count is not checked, so the method returns true even when
                    // no quote has the given ID.
                    cmd.ExecuteNonQuery();
                }
            }
            return true;
        }

        /// <summary>
        /// QuoteID is accepted to satisfy the overridden signature, but only the line item master
        /// ID is used.
        /// </summary>
        public override bool DeleteLineItemMaster(Guid oIMid, Guid QuoteID)
        {
            return this.DeleteLineItemMaster(oIMid);
        }

        /// <summary>
        /// Opens a dedicated connection and deletes the master without walking into its child
        /// masters.
        /// </summary>
        private bool DeleteLineItemMaster(Guid oIMid)
        {

            using (SqlConnection conn = new SqlConnection(this.sDataBaseLocation))
            {
                conn.Open();
                return DeleteLineItemMaster(conn, oIMid, false);
            }
        }

        /// <summary>
        /// Deletes a line item master's related data and line items on the supplied open
        /// connection. When deleteChildren is true, child masters are deleted first, recursively,
        /// in depth-first order. For example, for master A with children B and C, where B has child
        /// D, the order is D, B, C, then A.
        /// </summary>
        private bool DeleteLineItemMaster(SqlConnection pplusConn, Guid lineItemMasterID, bool deleteChildren)
        {
            if (deleteChildren)
            {
                List<Guid> childLineItemMasterIDs = new List<Guid>();
                // All child IDs are gathered into a list before any recursion, because the reader
                // must be closed before further commands can run on the same connection.
                using (SqlCommand cmd = new SqlCommand("select lineitemmasterid from lineitemmaster where parentlineitemmasterid = @ParentLineItemMasterID", pplusConn))
                {
                    SqlParameter parParentLineMasterID = new SqlParameter("@ParentLineItemMasterID", SqlDbType.UniqueIdentifier);
                    parParentLineMasterID.Value = lineItemMasterID;
                    cmd.Parameters.Add(parParentLineMasterID);

                    cmd.CommandTimeout = RemoteDataAccessSQL.CommandTimeOut;
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            childLineItemMasterIDs.Add(reader.GetGuid(0));
                        }
                    }
                }

                // Each child recursion passes true, so grandchildren at any depth are removed
                // before their parents.
                foreach (Guid childLineItemMasterID in childLineItemMasterIDs)
                {
                    this.DeleteLineItemMaster(pplusConn, childLineItemMasterID, true);
                }
            }

            // CreateCommand supplies the standard timeout and binds the command to the caller's
            // connection.
            using (SqlCommand cmd = CreateCommand(pplusConn, "DeleteLineItemMasterRelatedData", CommandType.StoredProcedure))
            {

                cmd.Parameters.Add("@LineItemMasterID", SqlDbType.UniqueIdentifier).Value = lineItemMasterID;
                cmd.ExecuteNonQuery();
            }

            // The line items themselves are removed after the related data; the two null arguments
            // are passed through unchanged to DeleteLineItemsForMaster.
            DeleteLineItemsForMaster(lineItemMasterID, null, null, pplusConn);

            return true;
        }




        /// <summary>
        /// Determines if a client requires quote verification to release a quote to production.
        /// </summary>
        /// <param name="ClientID"></param>
        /// <returns>bool - Returns if a quote is marked to be verified.</returns>
        public override bool IsQuoteVerificationRequiredForClient(Guid ClientID)
        {
            lock (m_oLockObject)
            {
                bool bIsMarkupTypeSet = false;  //Assume false unless Value is explicitly found int db.

                using (SqlConnection oConnection = new SqlConnection(sDataBaseLocation))
                {
                    oConnection.Open();

                    using (SqlCommand cmd = new SqlCommand("IsQuoteVerificationRequiredForClient", oConnection))
                    {
                        cmd.CommandType = CommandType.StoredProcedure;

                        // The parameter is added without a value and then assigned by index 0,
                        // which is valid because it is the only parameter.
                        cmd.Parameters.Add("@ClientID", SqlDbType.UniqueIdentifier);
                        cmd.Parameters[0].Value = ClientID;

                        cmd.CommandTimeout = RemoteDataAccessSQL.CommandTimeOut;

                        using (SqlDataReader reader = cmd.ExecuteReader())
                        {

                            if (reader.Read())
                            {
                                if (reader["RequireQuoteVerification"] != System.DBNull.Value)
                                {
                                    // The value is converted through Int32, so any nonzero result
                                    // means verification is required; a missing row or NULL leaves
                                    // the false default.
                                    bIsMarkupTypeSet = System.Convert.ToBoolean(System.Convert.ToInt32(reader["RequireQuoteVerification"]));
                                }
                            }

                            reader.Close();
                            oConnection.Close();
                        }
                    }
                }
                return bIsMarkupTypeSet;
            }
        }

        /// <summary>
        /// Runs the LinesNeedEngineering stored procedure for a quote and line item master and
        /// interprets its LinesNeedEngineering column as a boolean. The result is false when no row
        /// or a NULL comes back.
        /// </summary>
        public override bool LinesNeedEngineering(Guid QuoteID, Guid LineItemMasterID)
        {
            lock (m_oLockObject)
            {
                bool bLinesNeedEngineering = false;  //Assume false unless Value is explicitly found int db.

                using (SqlConnection oConnection = new SqlConnection(sDataBaseLocation))
                {
                    oConnection.Open();

                    using (SqlCommand cmd = new SqlCommand("LinesNeedEngineering", oConnection))
                    {
                        cmd.CommandType = CommandType.StoredProcedure;

                        // Values are assigned by index, so the order of the two Add calls must
                        // match indexes 0 and 1.
                        cmd.Parameters.Add("@QuoteID", SqlDbType.UniqueIdentifier);
                        cmd.Parameters[0].Value = QuoteID;

                        cmd.Parameters.Add("@LineItemMasterID", SqlDbType.UniqueIdentifier);
                        cmd.Parameters[1].Value = LineItemMasterID;

                        cmd.CommandTimeout = RemoteDataAccessSQL.CommandTimeOut;

                        using (SqlDataReader reader = cmd.ExecuteReader())
                        {

                            if (reader.Read())
                            {
                                if (reader["LinesNeedEngineering"] != System.DBNull.Value)
                                {
                                    // Only the first row counts; any nonzero value maps to true.
                                    bLinesNeedEngineering = System.Convert.ToBoolean(System.Convert.ToInt32(reader["LinesNeedEngineering"]));
                                }
                            }
                        }
                    }
                }
                return bLinesNeedEngineering;
            }
        }



        /// <summary>
        /// Reads the client's markup type from the clients table, returning MarkupTypes.None when
        /// the client is not found or the column is NULL.
        /// </summary>
        public override MarkupTypes GetClientMarkupType(Guid ClientID)
        {
            MarkupTypes markupType = MarkupTypes.None;

            using (SqlConnection conn = new SqlConnection())
            {
                conn.ConnectionString = sDataBaseLocation;
                conn.Open();

                using (SqlCommand cmd = new SqlCommand("select markuptype from clients where clientid = @ClientID", conn))
                {
                    cmd.Parameters.Add("@ClientID", SqlDbType.UniqueIdentifier).Value = ClientID;
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {

                        if (reader.Read())
                        {
                            if (!reader.IsDBNull(0))
                            {
                                // GetInt32 requires the column to be a SQL int; the value is cast
                                // to the enum without a range check.
                                markupType = (MarkupTypes)reader.GetInt32(0);
                            }
                        }

                        reader.Close();
                        conn.Close();
                    }
                }
            }
            return markupType;
        }

        /// <summary>
        /// Looks up the stored schema version for the quote and then loads it, passing HashList
        /// through to the attachment loader. The ref parameter is never reassigned; the object is
        /// filled in place.
        /// </summary>
        public bool LoadQuoteAndSetAttachmentHashCodeList(ref clsQuotation oQD, AttachmentHashCodeList HashList)
        {
            // The version lookup uses oQD.QuotationID, so the ID must already be set on the object
            // passed in.
            QuoteRowSchemaVersions version = this.GetQuoteSchemaVersion(oQD.QuotationID);
            return this.LoadQuote(oQD, version, HashList);
        }

        /// <summary>
        /// Loads a quote with an explicitly supplied schema version and no attachment hash list.
        /// </summary>
        public override bool LoadQuote(ref clsQuotation oQD, QuoteRowSchemaVersions Version)
        {
            return this.LoadQuote(oQD, Version, null);
        }

        /// <summary>
        /// Fills oQD in two stages. First, the schema-specific loader selected by Version reads the
        /// quote itself. Only if that succeeds are the dependent collections loaded over one shared
        /// connection. The return value is the first stage's result.
        /// </summary>
        private bool LoadQuote(clsQuotation oQD, QuoteRowSchemaVersions Version, AttachmentHashCodeList attachmentHashCodeList)
        {
            bool loadSuccess;

            // Each schema version has its own loader; adding a version requires a new case here,
            // or loads of that version throw.
            switch (Version)
            {
                case QuoteRowSchemaVersions.eVersionOne:
                    {
                        loadSuccess = this.LoadQuoteSchemaVersionOne(oQD);
                        break;
                    }

                case QuoteRowSchemaVersions.eVersionTwo:
                    {
                        loadSuccess = this.LoadQuoteSchemaVersionTwo(oQD);
                        break;
                    }

                // Any version value without a case, including values outside the enum, stops the
                // load with an exception before anything else is read.
                default:
                    throw new Exception("Unhandled quote schema version: " + Version.ToString());
            }

            // When the schema load reports failure, none of the dependent data is loaded and false
            // is returned.
            if (loadSuccess)
            {
                // One connection is opened for all the dependent loads and disposed at the end of
                // the block, so each helper must finish with its reader before the next one runs.
                using (SqlConnection pplusConn = this.GetSqlConnection())
                {
                    oQD.PaymentInformation = this.LoadQuotePaymentDepositInformation(oQD.QuotationID, "Payment", pplusConn);
                    oQD.DepositInformation = this.LoadQuotePaymentDepositInformation(oQD.QuotationID, "Deposit", pplusConn);
                    this.LoadQuoteProductGroupDates(oQD, pplusConn);
                    this.LoadQuoteSpecialOrderAttachment(oQD, pplusConn);
                    this.LoadDealerVendorQuotes(oQD, pplusConn);
                    this.LoadQuoteAttachments(oQD, pplusConn, attachmentHashCodeList);
                    this.LoadQuoteWebView(oQD, pplusConn);
                    this.LoadProjectData(oQD, pplusConn);
                    oQD.QuoteWFInfo = this.GetQuoteWFInfo(oQD.QuotationID, pplusConn);
                    oQD.QuotePayments = this.LoadQuotePayments(oQD.QuotationID, pplusConn);
                    oQD.InsuranceCharges = this.GetInsuranceChargesForQuote(oQD.QuotationID, pplusConn);
                    oQD.QuoteDiscounts = this.LoadQuoteDiscounts(oQD.QuotationID, pplusConn);

                    // The touch-quote block runs only when oQD.TouchQuote is non-null after the
                    // schema-specific load. Line groups are loaded only for the DetailLineItem and
                    // LineGroup quote types, while product categories are loaded for every touch
                    // quote.
                    if (oQD.TouchQuote != null)
                    {
                        if (oQD.TouchQuote.QuoteType == TabletQuoteType.DetailLineItem || oQD.TouchQuote.QuoteType == TabletQuoteType.LineGroup)
                        {
                            oQD.TouchQuote.LineGroups = this.LoadTouchQuoteLineGroups(oQD.QuotationID, pplusConn);
                        }

                        oQD.TouchQuote.ProductCategories = this.LoadTouchQuoteProductCategories(oQD.QuotationID, pplusConn);
                    }

                    this.LoadCustomVerificationFields(oQD, pplusConn);

                    // Test codes are read last and handed to SetTestCodes rather than assigned to
                    // a property.
                    oQD.SetTestCodes(this.GetTestCodesForQuote(oQD.QuotationID, pplusConn));
                }
                loadSuccess = true;
            }
            return loadSuccess;

        }

        /// <summary>
        /// Runs GetInsuranceChargesForQuote on the caller's open connection and returns one
        /// InsuranceCharge per row; the list is empty when there are no rows.
        /// </summary>
        private InsuranceChargeList GetInsuranceChargesForQuote(Guid QuoteID, SqlConnection oConnection)
        {
            InsuranceChargeList oInfo = new InsuranceChargeList();

            using (SqlCommand cmd = new SqlCommand("GetInsuranceChargesForQuote", oConnection))
            {
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.CommandTimeout = RemoteDataAccessSQL.CommandTimeOut;
                cmd.Parameters.AddWithValue("@QuoteID", QuoteID);

                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        InsuranceCharge oCharge = new InsuranceCharge();
                        // Each charge reads its own fields from the current reader row, so the
                        // mapping depends on the procedure's result columns.
                        oCharge.LoadData(reader);
                        oInfo.Add(oCharge);
                    }
                }
            }
            return oInfo;
        }

       
        /// <summary>
        /// Opens a connection for the given view source and returns it, or returns null when the
        /// source has no case here or its connection string is empty. The caller owns and must
        /// dispose a non-null connection.
        /// </summary>
        private SqlConnection GetSqlConnection(ArchiveLogViewSource source)
        {
            SqlConnection pplusConn = null;
            string sDBConnectionString = String.Empty;

            switch (source)
            {
                case ArchiveLogViewSource.eFENMEROArchive:
                    {
                        sDBConnectionString = this.m_oArchiveConfiguration.ArchiveConnectionString;
                        break;
                    }

                case ArchiveLogViewSource.eArchiveQuote:
                    {
                        sDBConnectionString = this.m_oArchiveConfiguration.ArchiveDatabaseConnectionString(ArchiveDatabaseType.eArchiveQuote);
                        break;
                    }
                case ArchiveLogViewSource.eArchiveScans:
                    {
                        sDBConnectionString = this.m_oArchiveConfiguration.ArchiveDatabaseConnectionString(ArchiveDatabaseType.eArchiveScans);
                        break;
                    }
                case ArchiveLogViewSource.eArchiveProductStructure:
                    {
                        sDBConnectionString = this.m_oArchiveConfiguration.ArchiveDatabaseConnectionString(ArchiveDatabaseType.eArchiveProductStructure);
                        break;
                    }
                // The three active sources all resolve to the same application SQL Server
                // connection string; only the archive sources use the archive configuration.
                case ArchiveLogViewSource.eActiveQuote:
                    sDBConnectionString = base.AppConfig.SQLServerConnectionString;
                    break;
                case ArchiveLogViewSource.eActiveScans:
                    sDBConnectionString = base.AppConfig.SQLServerConnectionString;
                    break;
                case ArchiveLogViewSource.eSubProductStructures:
                    sDBConnectionString = base.AppConfig.SQLServerConnectionString;
                    break;
            }

            // An empty connection string, including from an unhandled source value, skips opening
            // and yields null, so callers must check for null.
            if (!String.IsNullOrEmpty(sDBConnectionString))
            {
                pplusConn = new SqlConnection(sDBConnectionString);
                pplusConn.Open();
            }

            return pplusConn;
        }


        /// <summary>
        /// Returns an already opened connection to sDataBaseLocation; the caller is responsible for
        /// disposing it, as LoadQuote does with its using block.
        /// </summary>
        private SqlConnection GetSqlConnection()
        {
            SqlConnection conn = new SqlConnection();
            conn.ConnectionString = sDataBaseLocation;

            conn.Open();            

            return conn;
        }

        
        
        /// <summary>
        /// Builds a command bound to conn with the class's standard timeout and the given command
        /// type. An empty or null command leaves CommandText unset for the caller to fill in. The
        /// caller disposes the command.
        /// </summary>
        private SqlCommand CreateCommand(SqlConnection conn, string command, CommandType cmdType)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.CommandTimeout = RemoteDataAccessSQL.CommandTimeOut;

            if (!String.IsNullOrEmpty(command))
            {
                cmd.CommandText = command;
            }

            cmd.CommandType = cmdType;
            cmd.Connection = conn;
            return cmd;
        }

       
        /// <summary>
        /// Returns a snapshot-isolation TransactionScope with conn enlisted in it, or null when the
        /// configuration does not ask for snapshot transactions or the database does not have
        /// snapshot isolation enabled. resetIsolationLevel is true only when a scope is returned,
        /// telling the caller to run ResetIsolationLevel afterwards.
        /// </summary>
        private TransactionScope CreateTransactionScopeForSaveQuote(SqlConnection conn, out Boolean resetIsolationLevel)
        {
            resetIsolationLevel = false;

            // A missing AppConfig is treated the same as the option being off.
            if (this.AppConfig != null && this.AppConfig.UseSnapshotTransaction)
            {
                if (this.IsSnapshotIsolationEnabled(conn))
                {
                    var opts = new TransactionOptions();
                    opts.IsolationLevel = System.Transactions.IsolationLevel.Snapshot;
                    resetIsolationLevel = true;
                    // Required joins an existing ambient transaction if there is one, in which
                    // case that transaction's isolation level must also be Snapshot, or
                    // constructing the scope throws.
                    var scope = new TransactionScope(System.Transactions.TransactionScopeOption.Required, opts);
                    // The connection must already be open to enlist in the ambient transaction;
                    // the caller must complete and dispose the returned scope.
                    conn.EnlistTransaction(System.Transactions.Transaction.Current);
                    return scope;
                }
            }

            return null;

        }
        /// <summary>
        /// Sets the session back to READ COMMITTED, because an isolation level set on a connection
        /// remains in effect for later statements on that session.
        /// </summary>
        private void ResetIsolationLevel(SqlConnection conn)
        {
            // A closed connection is reopened first so the SET statement has a session to apply
            // to.
            if (conn.State == ConnectionState.Closed)
            {
                conn.Open();
            }

            using (var cmd = new SqlCommand("SET TRANSACTION ISOLATION LEVEL READ COMMITTED", conn))
            {
                cmd.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Looks up the quote's stored schema version by QuotationID and loads it with that
        /// version.
        /// </summary>
        public override bool LoadQuote(ref clsQuotation oQD)
        {
            QuoteRowSchemaVersions version = this.GetQuoteSchemaVersion(oQD.QuotationID);
            return this.LoadQuote(ref oQD, version);
        }

        /// <summary>
        /// Delegates to the full LoadQuote, so it loads exactly the same data as LoadQuote.
        /// </summary>
        public override bool LoadQuoteWithoutLineInformation(ref clsQuotation oQD)
        {
            return this.LoadQuote(ref oQD);
        }

        /// <summary>
        /// Always returns 0 for any quote ID; no database call is made.
        /// </summary>
        public override int GetQuoteDirtyBit(Guid QuoteID)
        {
            return 0;
        }

        /// <summary>
        /// Appends one FENMEROWebViewPhoto per WebViewPhotos row of the quote to quote.ViewPhotos.
        /// The list is not cleared first, so calling this twice for the same object adds each photo
        /// twice.
        /// </summary>
        private void LoadQuoteWebView(clsQuotation quote, SqlConnection pplusConn)
        {
           
            using (SqlCommand cmd = new SqlCommand("SELECT PhotoID, Name, Width, Height, Container, Path, PhotoType, StorageAccount, CreationDate, ThumbnailContainer, ThumbnailPath, ThumbnailStorageAccount from WebViewPhotos WITH (NOLOCK) where QuoteID = @QuoteID", pplusConn))
            {
                cmd.CommandType = CommandType.Text;
                cmd.Parameters.AddWithValue("@QuoteID", quote.QuotationID);

                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        var photo = new FENMEROWebViewPhoto();
                        // Columns are read by ordinal, so these indexes must stay in step with the
                        // SELECT list. Ordinals 0 to 8 use typed getters without null checks, so a
                        // NULL in any of them throws.
                        photo.PhotoID = reader.GetInt32(0);
                        photo.Name = reader.GetString(1);
                        photo.Width = reader.GetInt32(2);
                        photo.Height = reader.GetInt32(3);
                        photo.Container = reader.GetString(4);
                        photo.Path = reader.GetString(5);
                        photo.PhotoType = (WcpViewPhotoType)reader.GetInt32(6);
                        photo.StorageAccount = reader.GetString(7);
                        photo.CreatedDate = reader.GetDateTime(8);
                        // Only the three thumbnail columns (ordinals 9 to 11) allow NULL, which
                        // becomes a null string on the photo.
                        photo.ThumbnailContainer = (reader.IsDBNull(9) ? null : reader.GetString(9));
                        photo.ThumbnailPath = (reader.IsDBNull(10) ? null : reader.GetString(10));
                        photo.ThumbnailStorageAccount = (reader.IsDBNull(11) ? null : reader.GetString(11));
                        quote.ViewPhotos.Add(photo);
                    }
                }
            }
        }

    }
}
