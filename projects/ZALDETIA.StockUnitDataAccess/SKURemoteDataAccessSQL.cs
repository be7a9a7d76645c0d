/*
 * Reads and writes stock units in SQL Server through ADO.NET, behind IStockUnitDataAccess: unit
 * rows and versions, hash codes, prices and their mod actions, parent-child unit links, locks and
 * client overrides. Initialize must run first. It sets the connection string, an optional override
 * client that replaces caller clients in several lookups, an optional allowed-brand list enforced
 * by ValidateBrand and ValidateBrands, two lazily filled flags for whether any brands or client
 * overrides exist, and a per-instance vendor cache. Nearly every public method opens its own
 * connection through GetConnection, runs its commands and closes it in a using block or a finally
 * that calls ReleaseConnection; FindChildStockUnits instead keeps its connection open while the
 * caller enumerates. Client filters are widened with MapLocalClientIDsToVendorClientIDs, and many
 * deletions set Deleted = 1 rather than removing rows.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using TormeVex;
using TormeVex.NameValue;
using TormeVex.StockUnits;
using System.Data.SqlClient;
using System.Linq;
using System.Text;
using System.Data;
using WeltaRia;

namespace ZALDETIA.StockUnitDataAccess
{
	/// <summary>
	/// Implements IStockUnitDataAccess. Dispose is empty because no connection is kept in a field
	/// between calls; the only state is what Initialize sets plus the lazily filled caches.
	/// </summary>
	public class SKURemoteDataAccessSQL : IStockUnitDataAccess, IDisposable
	{
		#region Private members

		/// <summary>
		/// Connection string from Initialize. Each GetConnection call builds a new SqlConnection
		/// from it, and Clone hands the same string to the copy.
		/// </summary>
		private string m_sCPConnStr;
        /// <summary>
        /// When not null, this client replaces the caller's client in the searchOptions search, in
        /// DatesHaveSamePricing and in GetFirstHashCodeMatchID. The four-argument
        /// GetStockUnitPricing uses it only for units that have no vendor ID.
        /// </summary>
        private ClientInfo m_oOverrideClient;
	    /// <summary>
	    /// Cache for GetSKUPKVendor, keyed by "SKUID::BrandID". A null value means the lookup
	    /// already ran and found no vendor, so it is not repeated. Initialize creates it afresh,
	    /// and nothing trims it.
	    /// </summary>
	    private Dictionary<string, int?> m_dicSKUPKVendors;
        /// <summary>
        /// Brands this instance may touch; null means no restriction. Initialize appends 0, so
        /// brand 0 is accepted whenever a list is given.
        /// </summary>
        private List<int> m_lsAllowedBrandIDs;
        /// <summary>
        /// Three-state cache: null until HasBrands first queries the Brands table or Clone presets
        /// it. Once set, the query is not run again for this instance.
        /// </summary>
        private bool? m_bCacheHasBrands;
        /// <summary>
        /// Same three-state cache for HasClientOverrides: null means not yet checked, true or false
        /// is the remembered answer.
        /// </summary>
        private bool? m_bCacheHasClientOverrides;

		#endregion

		/// <summary>
		/// Leaves every field unset. Initialize must be called before any other member, because the
		/// connection string and the vendor cache are assigned only there.
		/// </summary>
		public SKURemoteDataAccessSQL()
		{
		}


        /// <summary>
        /// Nothing to release: each method opens and closes or disposes its own connection.
        /// </summary>
        public void Dispose()
        {
        }


        #region Initiailization

		public void Initialize(string BrabeRenConnStr)
        {
            // No override client and no brand restriction.
            Initialize(BrabeRenConnStr, null);
        }

        public void Initialize(string BrabeRenConnStr, ClientInfo clientOverride)
        {
            // Casting null to List<int> picks the three-argument overload, leaving brands
            // unrestricted.
            Initialize(BrabeRenConnStr, clientOverride, (List<int>)null);
        }

        public void Initialize(string BrabeRenConnStr, ClientInfo clientOverride, List<int> AllowedBrandIDs)
        {
            // Both cache flags start null, so the first HasBrands and HasClientOverrides calls
            // query the database.
            Initialize(BrabeRenConnStr, clientOverride, AllowedBrandIDs, null, null);
        }

        /// <summary>
        /// Shared by every public overload and by Clone. Only Clone passes non-null flags, so a
        /// copy reuses answers this instance already has.
        /// </summary>
        private void Initialize(string BrabeRenConnStr, ClientInfo clientOverride, List<int> AllowedBrandIDs, bool? HasBrandsFlag, bool? HasClientOverridesFlag)
        {
            // Stored as given; nothing is opened here, so a bad string first fails in the next
            // GetConnection.
            m_sCPConnStr = BrabeRenConnStr;
            m_oOverrideClient = clientOverride;
            // A new dictionary on each call, so calling Initialize again discards vendor lookups
            // already cached.
            m_dicSKUPKVendors = new Dictionary<string, int?>();
            m_lsAllowedBrandIDs = AllowedBrandIDs;
            if (m_lsAllowedBrandIDs != null)
            {
                // This adds 0 to the caller's own list object, since the field holds the same
                // reference. Clone passes a copy that already contains 0, so the copy gains a
                // second 0; Contains treats that the same as one.
                m_lsAllowedBrandIDs.Add(0);
            }
            // Null here means the next HasBrands or HasClientOverrides call runs its query.
            m_bCacheHasBrands = HasBrandsFlag;
            m_bCacheHasClientOverrides = HasClientOverridesFlag;
        }

        private SqlConnection GetConnection()
        {
            // Returns an opened connection that the caller owns and must close, either through
            // ReleaseConnection or a using block. ADO.NET pooling may reuse the physical
            // connection underneath.
            SqlConnection oConn = new SqlConnection(m_sCPConnStr);
            oConn.Open();
            return oConn;
        }

        private void ReleaseConnection(SqlConnection oConn)
        {
            // Close followed by Dispose. Callers reach this from finally blocks, so the connection
            // is released even when a command throws.
            oConn.Close();
            oConn.Dispose();
        }

        /// <summary>
        /// Reports whether the Brands table has at least one row. Callers use it to decide whether
        /// to join Brands and read DisplayName; a false answer makes them skip the join and leave
        /// BrandName empty.
        /// </summary>
        private bool HasBrands()
        {
            if (m_bCacheHasBrands != null)
            {
                return (bool)m_bCacheHasBrands;
            }
            bool bHasBrands = false;
            // Opens a separate connection even when the caller already holds one, so the first
            // call inside another method briefly uses two connections.
            using (SqlConnection conn = GetConnection())
            {
                using (SqlCommand cmd = new SqlCommand("SELECT COUNT([BrandID]) FROM Brands", conn))
                {
                    try
                    {
                        // Any exception from running the count or parsing its text is swallowed,
                        // leaving false. That false is cached below exactly like a real answer, so
                        // it holds for the rest of this instance's life.
                        bHasBrands = int.Parse(cmd.ExecuteScalar().ToString()) > 0;
                    }
                    catch
                    {
                    }
                }
            }
            // Cached so later calls, including the per-row calls in the read loops, return without
            // a query.
            m_bCacheHasBrands = bHasBrands;
            return bHasBrands;
        }

        /// <summary>
        /// Reports whether StockUnitClientOverrides has any row, using the caller's open
        /// connection. The answer is cached, so the second call in GetFirstHashCodeMatchID costs
        /// nothing.
        /// </summary>
        private bool HasClientOverrides(SqlConnection conn)
        {
            if (m_bCacheHasClientOverrides != null)
            {
                return (bool)m_bCacheHasClientOverrides;
            }
            bool hasClientOverrides = false;
            StringBuilder clientCheckCmd = new StringBuilder();
            // The batch returns one BIT: 0 unless EXISTS finds a row. EXISTS stops at the first
            // row, and NOLOCK reads without waiting for writers' locks.
            clientCheckCmd.AppendLine("DECLARE @RecordExists BIT ");
            clientCheckCmd.AppendLine("SET @RecordExists = CAST(0 AS BIT) ");
            clientCheckCmd.AppendLine("IF (EXISTS (SELECT 1 FROM dbo.StockUnitClientOverrides WITH (NOLOCK))) ");
            clientCheckCmd.AppendLine("BEGIN ");
            clientCheckCmd.AppendLine("  SET @RecordExists = CAST(1 AS BIT) ");
            clientCheckCmd.AppendLine("END ");
            clientCheckCmd.AppendLine("SELECT @RecordExists ");
            using (SqlCommand cmd = new SqlCommand(clientCheckCmd.ToString(), conn))
            {
                object objReturn = cmd.ExecuteScalar();
                // A null or DBNull scalar leaves the answer false; unlike HasBrands, exceptions
                // are not caught here.
                if (objReturn != null && objReturn != DBNull.Value)
                {
                    hasClientOverrides = Convert.ToBoolean(objReturn);
                }
            }
            m_bCacheHasClientOverrides = hasClientOverrides;
            return hasClientOverrides;
        }

        #endregion

        #region Reading Stock Units

        /// <summary>
		/// Return a description of a stock unit.
		/// </summary>
		/// <param name="BrandID">Brand context.</param>
		/// <param name="SKUID">ID of stock unit.</param>
		/// <returns></returns>
		public StockUnitDescription GetStockUnitDescription(int BrandID, int SKUID)
        {

            // Opens a connection for this one lookup; the using block disposes it after the
            // overload below returns.
            using (SqlConnection conn = GetConnection())
            {
                // Returning from inside the using block still disposes the connection once the
                // result is produced.
                return GetStockUnitDescription(BrandID, SKUID, conn);
            }
        }


        /// <summary>
        /// Works on a connection that the caller has opened and still owns. Returns null when no
        /// row matches. Because StockUnitVersions is inner-joined, a unit without a version row
        /// also yields null.
        /// </summary>
        public StockUnitDescription GetStockUnitDescription(int BrandID, int SKUID, SqlConnection conn)
        {

            // Throws ApplicationException before any query when an allowed-brand list exists and
            // BrandID is not in it.
            ValidateBrand(BrandID);

            // Brands is left-joined, so a unit whose brand has no Brands row still returns, with
            // no display name.
            string sqlTextClick = "SELECT su.SKUNumber, su.OverrideDescription, su.IntegrationID, suv.Version, su.BrandID, br.DisplayName FROM StockUnits su INNER JOIN StockUnitVersions suv ON su.ID = suv.SKUID LEFT JOIN Brands br ON su.BrandID = br.BrandID WHERE su.ID = @SKUID";

            StockUnitDescription StockUnit = null;
            using (SqlCommand cmd = new SqlCommand(sqlTextClick, conn))
            {
                // SKUID is passed as a parameter; only the first row read is used.
                cmd.Parameters.AddWithValue("@SKUID", SKUID);

                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    if (reader.Read())
                    {
                        // SKUNumber is cast straight to string, so that column must not be NULL;
                        // every other column below is null-checked first.
                        StockUnit = new StockUnitDescription(SKUID, (string)reader["SKUNumber"]);
                        // A NULL BrandID becomes brand 0, the same value Initialize always adds to
                        // the allowed list.
                        StockUnit.BrandID = reader["BrandID"] == DBNull.Value ? 0 : (int)reader["BrandID"];
                        if (reader["OverrideDescription"] != DBNull.Value)
                        {
                            StockUnit.OverrideDescription = (string)reader["OverrideDescription"];
                        }
                        if (reader["Version"] != DBNull.Value)
                        {
                            StockUnit.Version = (int)reader["Version"];
                        }
                        if (reader["DisplayName"] != DBNull.Value)
                        {
                            StockUnit.BrandName = reader["DisplayName"].ToString();
                        }
                        if (reader["IntegrationID"] != DBNull.Value)
                        {
                            StockUnit.IntegrationID = (string)reader["IntegrationID"];
                        }
                    }
                }
            }

            return StockUnit;
            
        }

        /// <summary>
        /// Return a list of StockUnitDescriptions for a given BrandID and ClientID
        /// </summary>
        /// <param name="BrandIDs">Collection of BrandIDs</param>
        /// <param name="AllClients">Bool if the command should be run on all client configurations; role based for security access</param>
        /// <param name="ClientIDs">Collection of ClientIDs to search, does not support multiple clients for a single unit</param>
        /// <param name="SKUNumberSearch">Wildcard searchable strings</param>
        /// <returns>List of matching stock unit descriptions</returns>
        public StockUnitDescriptionList GetStockUnitDescriptions(IEnumerable<int> BrandIDs, bool AllClients, IEnumerable<Guid> ClientIDs, string SKUNumberSearch)
        {
            // Throws when any requested brand is outside the allowed list. BrandIDs is enumerated
            // only when a list is set.
            ValidateBrands(BrandIDs);

            StockUnitDescriptionList StockUnitDescriptions = null;

            using (SqlConnection oConn = this.GetConnection())
            {
                List<Guid> VendorClientIDs = new List<Guid>();                //keep track of any vendor client ids for search
                // The client list is the given IDs followed by the vendor client IDs linked to
                // them. With no IDs given it stays empty, which matters for the client filter
                // below.
                if (ClientIDs != null && ClientIDs.Count() > 0)
                {
                    //Add original clients to VendorClientIDs for searching
                    VendorClientIDs.AddRange(ClientIDs);
                    //Add PKVendorClientIDs to VendorClientIDs for searching
                    VendorClientIDs.AddRange(MapLocalClientIDsToVendorClientIDs(ClientIDs, oConn));
                }

                // The query text is assembled by hand here; only the search string goes through
                // the SQLHelper functions.
                StringBuilder cmd = new StringBuilder();

                // Two query shapes. With brands, Brands is left-joined for DisplayName; without,
                // no join is made, and BrandName below is always empty.
                if (HasBrands())
                {
                    cmd.Append("SELECT su.ID, su.SKUNumber, su.BrandID, br.DisplayName FROM StockUnits su LEFT JOIN Brands br ON su.BrandID = br.BrandID WHERE (su.BrandID IN (");
                }
                else
                {
                    cmd.Append("SELECT su.ID, su.SKUNumber, su.BrandID FROM StockUnits su WHERE (su.BrandID IN (");
                }

                // Builds the brand list inline. Example: BrandIDs {3, 0} give "(su.BrandID IN
                // (3,0) OR su.BrandID IS NULL)", because brand 0 also stands for units with no
                // brand.
                bool bAdded = false;
                bool bHasNull = false;
                foreach (int nBrandID in BrandIDs)
                {
                    if (bAdded)
                    {
                        cmd.Append(",");
                    }
                    else
                    {
                        bAdded = true;
                    }
                    cmd.Append(nBrandID.ToString());
                    // Seeing brand 0 anywhere in the list is enough to add the IS NULL
                    // alternative.
                    if (nBrandID == 0)
                    {
                        bHasNull = true;
                    }
                }
                cmd.Append(")");
                if (bHasNull)
                {
                    cmd.Append(" OR su.BrandID IS NULL");
                }
                // This closing parenthesis wraps both the IN list and the IS NULL test, so the AND
                // filters appended later apply to both.
                cmd.Append(")");
                // When AllClients is true no client filter is added at all. Otherwise a unit must
                // belong to one of the collected client or vendor IDs.
                if (!AllClients)
                {
                    cmd.Append(" AND ClientID IN (");
                    bAdded = false;
                    foreach (Guid guidClient in VendorClientIDs)
                    {
                        if (bAdded)
                        {
                            cmd.Append(",");
                        }
                        else
                        {
                            bAdded = true;
                        }
                        // Each GUID is written in its standard text form inside single quotes.
                        cmd.Append("'");
                        cmd.Append(guidClient.ToString());
                        cmd.Append("'");
                    }
                    // With no client IDs the clause becomes "ClientID IN (NULL)", which matches no
                    // row, so a restricted search without clients returns an empty list.
                    if (!bAdded)
                    {
                        cmd.Append("NULL");
                    }
                    cmd.Append(")");
                }

                // A null search string adds no filter. An empty string still adds an equality test
                // against an empty value.
                if (SKUNumberSearch != null)
                {
                    cmd.Append(" AND (UPPER(SKUNumber) ");
                    // NeedsLikeClause decides between a LIKE pattern and an exact match. Either
                    // way the text goes through MakeSQLStatementSafeQuotesAllowed, is upper-cased
                    // and trimmed, and is compared with UPPER(SKUNumber).
                    if (SQLHelper.NeedsLikeClause(SKUNumberSearch))
                    {
                        cmd.Append("LIKE '" + SQLHelper.MakeSQLStatementForWildCardSearch(SQLHelper.MakeSQLStatementSafeQuotesAllowed(SKUNumberSearch)).ToUpper().Trim() + "'");
                    }
                    else
                    {
                        cmd.Append("= '" + SQLHelper.MakeSQLStatementSafeQuotesAllowed(SKUNumberSearch).ToUpper().Trim() + "'");
                    }
                    cmd.Append(")");
                }

                StockUnitDescriptions = new StockUnitDescriptionList();
                // The reader is closed explicitly after the loop, and the connection's using block
                // disposes the connection afterwards.
                SqlDataReader reader = new SqlCommand(cmd.ToString(), oConn).ExecuteReader();
                while (reader.Read())
                {
                    // A NULL BrandID is read as brand 0, matching the null check used in
                    // GetStockUnitDescription.
                    StockUnitDescriptions.Add(new StockUnitDescription(Convert.ToInt32(reader["ID"]), reader["SKUNumber"].ToString())
                    {
                        BrandID = reader["BrandID"] == DBNull.Value ? 0 : Convert.ToInt32(reader["BrandID"]),
                        BrandName = HasBrands() && reader["DisplayName"] != DBNull.Value ? reader["DisplayName"].ToString() : string.Empty
                    }); 
                }
                reader.Close();
            }

            // The list is created before the query runs, so a search with no matches returns an
            // empty list.
            return StockUnitDescriptions;
        }

        /// <summary>
        /// Returns Active when no row matches. That includes the case where overrideChildClientID
        /// is given but the unit has no override row for that client, because the inner join then
        /// removes the unit.
        /// </summary>
        public StockUnitStatuses GetStockUnitStatus(int SKUID, Guid? overrideChildClientID)
        {
            StockUnitStatuses stockUnitStatus = StockUnitStatuses.Active;
            // A non-null child client switches on the join to StockUnitClientOverrides, the extra
            // status column and the child-client filter.
            bool blnClientExists = overrideChildClientID != null;
            using (SqlConnection conn = GetConnection())
            {
                //Build SQL statement
                StringBuilder sb = new StringBuilder();
                sb.AppendLine("SELECT SU.StockUnitStatus ");

                //Add Stock Unit Client Override Status to Select
                if (blnClientExists)
                {
                    sb.Append(", SUC.StockUnitClientOverrideStatus ");
                }

                sb.AppendLine("FROM dbo.StockUnits SU ");

                if (blnClientExists)
                {
                    sb.AppendLine("INNER JOIN dbo.StockUnitClientOverrides SUC ON SUC.SKUID = SU.ID ");
                }

                sb.AppendLine("WHERE SU.ID = @SKUID ");

                if (blnClientExists)
                {
                    sb.AppendLine("AND SUC.ChildClientID = @ChildClientID");
                }

                //Execute SQL statement
                using (var cmd = new SqlCommand(sb.ToString(), conn))
                {
                    cmd.Parameters.AddWithValue("@SKUID", SKUID);
                    if (blnClientExists)
                    {
                        // The parameter is added only when the text references it.
                        cmd.Parameters.AddWithValue("@ChildClientID", overrideChildClientID.Value);
                    }
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        if (reader.Read())
                        {
                            StockUnitStatuses nStatus = StockUnitStatuses.Active;
                            StockUnitStatuses nStatusClient = StockUnitStatuses.Active;

                            if (reader["StockUnitStatus"] != DBNull.Value)
                            {
                                // The column is read as a byte and cast to the enum. A NULL status
                                // leaves Active in place.
                                nStatus = (StockUnitStatuses)(byte)reader["StockUnitStatus"];
                            }

                            if (blnClientExists && reader["StockUnitClientOverrideStatus"] != DBNull.Value)
                            {
                                nStatusClient = (StockUnitStatuses)(byte)reader["StockUnitClientOverrideStatus"];
                            }

                            //To users, a 0 value appears as Inactive.
                            if (blnClientExists)
                            {
                                // With a client, Inactive on either the unit or its override wins;
                                // otherwise the override's status is returned. Example: unit
                                // Active and override Inactive give Inactive; an override with a
                                // NULL status counts as Active, so the result is Active.
                                if (nStatusClient == StockUnitStatuses.InActive || nStatus == StockUnitStatuses.InActive)
                                {
                                    stockUnitStatus = StockUnitStatuses.InActive;
                                }
                                else
                                {
                                    stockUnitStatus = nStatusClient;
                                }
                            }
                            else
                            {
                                // Without a client the unit's own status is returned as read.
                                stockUnitStatus = nStatus;
                            }
                        }
                    }
                }
            }
            return stockUnitStatus;
        }

        /// <summary>
        /// Builds one parameterized query from searchOptions. A filtered inner select is wrapped in
        /// a derived table SUD so paging can filter on its ROW_NUMBER. RecordCount and TotalPages
        /// are written back into searchOptions when requested.
        /// </summary>
        public StockUnitDescriptionList GetStockUnitDescriptions(StockUnitDescriptionSearchOptions searchOptions)
        {
            // Validation runs before the empty-array shortcut below, so a disallowed brand throws
            // even when nothing would be searched.
            ValidateBrands(searchOptions.BrandIDs);

            var oReturnUnits = new StockUnitDescriptionList();

            if (m_oOverrideClient != null)
            {
                // This overwrites ClientInfo on the caller's own options object, so the caller
                // sees the override client afterwards.
                searchOptions.ClientInfo = m_oOverrideClient;
            }

            // An empty brand array means no brand can match, so an empty list is returned without
            // a query. A null array means no brand filter at all.
            if (searchOptions.BrandIDs != null && searchOptions.BrandIDs.Length == 0)
            {
                return oReturnUnits;
            }

            using (var oConn = new SqlConnection(m_sCPConnStr))
            {
                // Opened directly rather than through GetConnection; the using block closes it.
                oConn.Open();

                using (var oCommand = new SqlCommand())
                {                  

                    StringBuilder sbQuery = new StringBuilder();

                    //Paging Information
                    int nRecordFrom = 0;
                    int nRecordTo = 0;

                    if(searchOptions.UsePaging())
                    {
                        // Rows are numbered from 1. Example: PageNumber 3 and PageSize 20 give
                        // from 40 and to 60, and the outer WHERE keeps Rows 41 to 60.
                        nRecordFrom = (searchOptions.PageNumber - 1) * searchOptions.PageSize;
                        nRecordTo = searchOptions.PageNumber * searchOptions.PageSize;
                    }

                    // The outer select reads from the derived table SUD, so each column named here
                    // must also be selected by the inner query below.
                    sbQuery.Append("SELECT SUD.ID, SUD.SKUNumber, SUD.BrandID, SUD.OriginalDescription, SUD.OverrideDescription, SUD.IntegrationID ");

                    // TotalRows is selected only when a total page count is requested, matching
                    // the inner COUNT(*) OVER() added below.
                    if(searchOptions.SetTotalPages())
                    {
                        sbQuery.Append(", SUD.TotalRows ");
                    }

                    if(HasBrands())
                    {
                        sbQuery.Append(", SUD.DisplayName ");
                    }

                    sbQuery.Append("FROM (");

                    sbQuery.Append("SELECT ");

   

                    if(searchOptions.UsePaging())
                    {
                        // TOP nRecordTo lets the inner query stop after the last row of the
                        // requested page. It is also what allows the ORDER BY Row added later
                        // inside the derived table, because SQL Server rejects ORDER BY in a
                        // derived table without TOP.
                        sbQuery.Append(" TOP " + nRecordTo.ToString());
                        // The row order is the brand display name, when brands exist, then the SKU
                        // number.
                        sbQuery.Append(" ROW_NUMBER() OVER (ORDER BY ");
                        if (HasBrands())
                        {
                            sbQuery.Append("BR.DisplayName, ");
                        }
                        sbQuery.Append("SU.SKUNumber) AS Row, ");
                    }

                    if(searchOptions.SetTotalPages())
                    {
                        // COUNT(*) OVER() is evaluated before TOP is applied, so every row carries
                        // the count of all matching rows, not only those up to the end of the
                        // page.
                        sbQuery.Append(" Count(*) OVER() AS TotalRows, ");
                    }

                    sbQuery.Append("SU.ID, SU.SKUNumber, SU.BrandID, SU.OriginalDescription, SU.OverrideDescription, SU.IntegrationID ");
                   
                    if(HasBrands())
                    {
                        sbQuery.Append(", BR.DisplayName ");
                    }

                    // NOLOCK reads without waiting for writers' locks.
                    sbQuery.Append("FROM dbo.StockUnits SU WITH (NOLOCK) ");

                    //Join to Stock Unit Client Overrides if required
                    if(searchOptions.IncludeStockUnitClientOverrides)
                    {
                        // With overrides requested, only units that have an override row survive
                        // this inner join, and the status and client filters below then test SUC.
                        sbQuery.Append("INNER JOIN dbo.StockUnitClientOverrides SUC WITH (NOLOCK) ON SUC.SKUID = SU.ID ");
                    }

                    if(HasBrands())
                    {
                        // The left join keeps units whose brand has no Brands row.
                        sbQuery.Append(" LEFT JOIN dbo.Brands BR WITH (NOLOCK) ON SU.BrandID = BR.BrandID ");
                    }

                    sbQuery.Append("WHERE ");

                    //Units of the right level
                    sbQuery.Append("SU.StockUnitLevel = @StockUnitLevel ");
                    // Every search is limited to the requested SKULevel.
                    oCommand.Parameters.AddWithValue("@StockUnitLevel", searchOptions.SKULevel);

                    //Undeleted Units.
                    sbQuery.Append(" AND (SU.Deleted IS NULL OR SU.Deleted = 0) ");

                    //Only Include Active Units, 1 = Active
                    if(searchOptions.OnlyIncludeActive)
                    {
                        // Active is written as its byte value. With overrides, both the unit and
                        // its override row must be Active.
                        sbQuery.Append(" AND (SU.StockUnitStatus = " + Convert.ToByte(StockUnitStatuses.Active).ToString());

                        if(searchOptions.IncludeStockUnitClientOverrides)
                        {
                            sbQuery.Append(" AND SUC.StockUnitClientOverrideStatus = " + Convert.ToByte(StockUnitStatuses.Active).ToString());
                        }
                        sbQuery.Append(") ");
                    }

                    //Only tokenless units or units of this session if a session, is set.
                    if(!string.IsNullOrEmpty(searchOptions.Token))
                    {
                        // Units with no token, an empty token or the session's own token pass. An
                        // empty Token option skips this filter, letting units with any token
                        // through.
                        sbQuery.Append(" AND (SU.Token IS NULL OR SU.Token = '' OR SU.Token = @Token) ");
                        oCommand.Parameters.AddWithValue("@Token", searchOptions.Token);
                    }

                    //Brands in the collection if the collection is present
                    if(searchOptions.BrandIDs != null)
                    {
                        // BuildInStatement produces the IN clause text from the brand list.
                        sbQuery.Append(" AND SU.BrandID " + SQLHelper.BuildInStatement(searchOptions.BrandIDs.ToList()));
                    }

                    //Either the client or a parent of the client if a client is present
                    if ((searchOptions.ClientInfo != null) && (searchOptions.ClientInfo.ClientID != Guid.Empty))
                    {
                        // The client list starts with the client itself plus the vendor client IDs
                        // linked to it.
                        List<Guid> lsClientIDs = new List<Guid>();
                        lsClientIDs.Add(searchOptions.ClientInfo.ClientID);
                        lsClientIDs.AddRange(this.MapLocalClientIDsToVendorClientIDs(lsClientIDs, oConn));

                        string clientInClause;
                        // An explicit ParentClientOverrides list takes precedence; the
                        // ParentClientSKUs flag is tried only when that list is null. An empty
                        // list adds nothing, and the mapping call is skipped for it.
                        if (searchOptions.ParentClientOverrides != null)
                        {
                            List<Guid> parentClients = new List<Guid>();
                            parentClients.AddRange(searchOptions.ParentClientOverrides);
                            lsClientIDs.AddRange(searchOptions.ParentClientOverrides);

                            if(parentClients.Count > 0)
                            {
                                lsClientIDs.AddRange(this.MapLocalClientIDsToVendorClientIDs(parentClients, oConn));
                            }

                            
                        }
                        else if (searchOptions.ParentClientSKUs &&
                            (searchOptions.ClientInfo.ParentClientIDs != null) &&
                            (searchOptions.ClientInfo.ParentClientIDs.Count > 0))
                        {
                            // Parents come from ClientInfo.ParentClientIDs, whose items are cast
                            // to NameGUID; their IDs are added directly and then mapped to vendor
                            // client IDs.
                            List<Guid> lsParentClientIDs = new List<Guid>();
                            //Get parents of the current client
                            lsParentClientIDs.AddRange(searchOptions.ClientInfo.ParentClientIDs.Cast<NameGUID>().Select(oParentClient => oParentClient.ID).ToList());

                            lsClientIDs.AddRange(searchOptions.ClientInfo.ParentClientIDs.Cast<NameGUID>().Select(oParentClient => oParentClient.ID).ToList());

                            //Add possible PKVendorClientIDs
                            lsClientIDs.AddRange(this.MapLocalClientIDsToVendorClientIDs(lsParentClientIDs, oConn));
                        }
                        // Distinct drops repeats, such as a vendor client ID reached from both the
                        // client and a parent.
                        clientInClause = SQLHelper.BuildInStatement(lsClientIDs.Distinct());

                        // The same client list filters the override's child client when overrides
                        // are joined, and the unit's own ClientID otherwise.
                        if (searchOptions.IncludeStockUnitClientOverrides)
                        {
                            sbQuery.Append(" AND SUC.ChildClientID " + clientInClause);
                        }
                        else
                        {
                            sbQuery.Append(" AND SU.ClientID " + clientInClause);
                        }
                    }
                    
                    //Effective Date
                    if(searchOptions.OnlyReturnEffectiveDatePassingUnits)
                    {
                        // DATEADD(d, 0, DATEDIFF(d, 0, x)) cuts a datetime back to midnight, so
                        // effective dates are compared by day with the local date of the machine
                        // running this code. A unit whose EffectiveTo is 14:00 today still passes.
                        sbQuery.Append(" AND (SU.EffectiveFrom IS NULL OR DATEADD(d, 0, DATEDIFF(d, 0, SU.EffectiveFrom)) <= @EffectiveDate) ");
                        sbQuery.Append(" AND (SU.EffectiveTo is null OR DATEADD(d, 0, DATEDIFF(d, 0, SU.EffectiveTo)) >= @EffectiveDate) ");
                        oCommand.Parameters.AddWithValue("@EffectiveDate", DateTime.Now.Date);
                    }

                    //SKU Number Search
                    if(!string.IsNullOrEmpty(searchOptions.SKUNumber))
                    {
                        sbQuery.Append(" AND SU.SKUNumber LIKE @SKUNumberSearch ");
                        // The SKU number is turned into a LIKE pattern by
                        // MakeSQLStatementForWildCardSearch and sent as a parameter.
                        oCommand.Parameters.AddWithValue("@SKUNumberSearch", SQLHelper.MakeSQLStatementForWildCardSearch(SQLHelper.MakeSQLStatementSafeQuotesAllowed(searchOptions.SKUNumber)));
                    }

                    //Line Description Search
                    if(!string.IsNullOrEmpty(searchOptions.LineDescription))
                    {
                        // Full-text mode inserts the text generated by the helper for each
                        // description column directly into the query. The other mode sends one
                        // LIKE parameter, which is tested against both description columns.
                        if(searchOptions.FullTextSearch)
                        {
                            sbQuery.Append(" AND ( " + SQLHelper.MakeSQLStatementForFullTextWildCardSearch(searchOptions.LineDescription, "SU.OriginalDescription") + " OR "
                                + SQLHelper.MakeSQLStatementForFullTextWildCardSearch(searchOptions.LineDescription, "SU.OverrideDescription") + ") ");
                        }
                        else
                        {
                            sbQuery.Append(" AND (SU.OriginalDescription LIKE @SKUDescriptionSearch OR SU.OverrideDescription LIKE @SKUDescriptionSearch) ");
                            oCommand.Parameters.AddWithValue("@SKUDescriptionSearch", SQLHelper.MakeSQLStatementForWildCardSearch(SQLHelper.MakeSQLStatementSafeQuotesAllowed(searchOptions.LineDescription)));
                        }
                    }

                    //Units not hidden
                    sbQuery.Append(" AND (SU.HideInSKUConfigurator IS NULL OR SU.HideInSKUConfigurator = 0) ");

                    if(searchOptions.UsePaging())
                    {
                        sbQuery.Append(" ORDER BY Row ");
                    }

                    // Closes the derived table; without paging SUD is simply the filtered set, in
                    // whatever order the server returns it.
                    sbQuery.Append(") AS SUD ");

                    //Do Paging
                    if(searchOptions.UsePaging())
                    {
                        // The lower bound is exclusive and the upper inclusive, matching Row's
                        // numbering from 1.
                        sbQuery.Append(" WHERE  Row > @RecordFrom AND Row <= @RecordTo");
                        oCommand.Parameters.AddWithValue("@RecordFrom", nRecordFrom);
                        oCommand.Parameters.AddWithValue("@RecordTo", nRecordTo);
                    }

                    oCommand.CommandText = sbQuery.ToString();
                    // The command gets its connection only now; the parameters were added while
                    // the text was being built.
                    oCommand.Connection = oConn;

                    using (var oReader = oCommand.ExecuteReader())
                    {
                        while (oReader.Read())
                        {
                            // The totals are rewritten from every row read, and all rows carry the
                            // same TotalRows. When no row comes back, RecordCount and TotalPages
                            // keep whatever values they had before.
                            if (searchOptions.SetTotalPages())
                            {
                                if (searchOptions.UsePaging())
                                {
                                    searchOptions.RecordCount = (System.Convert.ToInt32(oReader["TotalRows"]));
                                    // Ceiling division. Example: 45 rows at 20 per page give (45 +
                                    // 19) / 20 = 3 pages.
                                    searchOptions.TotalPages = (searchOptions.RecordCount + searchOptions.PageSize - 1) / searchOptions.PageSize;
                                }
                                else
                                {
                                    // Without paging everything is one page, and RecordCount is
                                    // left untouched.
                                    searchOptions.TotalPages = 1;
                                }
                            }

                            // Rows with a NULL ID, SKU number or brand are skipped, so units
                            // without a brand never appear in this search.
                            if (oReader["ID"] != DBNull.Value &&
                                oReader["SKUNumber"] != DBNull.Value &&
                                oReader["BrandID"] != DBNull.Value)
                            { 
                                var oUnitDesc = new StockUnitDescription()
                                {
                                    SKUID = System.Convert.ToInt32(oReader["ID"]),
                                    SKUNumber = System.Convert.ToString(oReader["SKUNumber"]),
                                    BrandID = System.Convert.ToInt32(oReader["BrandID"])
                                };

                                // DisplayName exists in the result only when brands exist, so
                                // HasBrands is checked first; HasBrands is cached, so this costs
                                // no query per row.
                                oUnitDesc.BrandName = this.HasBrands() && oReader["DisplayName"] != DBNull.Value ? System.Convert.ToString(oReader["DisplayName"]) : string.Empty;
                                oUnitDesc.IntegrationID = oReader["IntegrationID"] != DBNull.Value ? System.Convert.ToString(oReader["IntegrationID"]) : string.Empty;
                                // The override description falls back to the original description
                                // when it is NULL.
                                oUnitDesc.OverrideDescription = (oReader["OverrideDescription"] != DBNull.Value ? System.Convert.ToString(oReader["OverrideDescription"]) : System.Convert.ToString(oReader["OriginalDescription"])) ?? string.Empty;

                                oReturnUnits.Add(oUnitDesc);                              
                            }
                        }                       
                    }                   
                }
            }
            // Returns an empty list when nothing matches.
            return oReturnUnits;
        }


        public StockUnitDescriptionList GetAssociatedLIStockUnitDescriptionsForLIMStockUnit(int LIMSKUID, int BrandID)
        {
            // Uses override descriptions.
            return GetAssociatedLIStockUnitDescriptionsForLIMStockUnit(LIMSKUID, BrandID, false);
        }

        /// <summary>
        /// Lists the child units linked under LIMSKUID in StockUnitsToStockUnits, skipping deleted
        /// links and deleted units. The chosen description column is stored into
        /// OverrideDescription either way, so callers read one property whatever the flag.
        /// </summary>
        public StockUnitDescriptionList GetAssociatedLIStockUnitDescriptionsForLIMStockUnit(int LIMSKUID, int BrandID, bool OriginalDescriptions)
        {

            // Only the brand argument is validated; the child units' own brands are not checked.
            ValidateBrand(BrandID);

            StockUnitDescriptionList LineSKUs = new StockUnitDescriptionList();
            using (SqlConnection conn = GetConnection())
            {
                StringBuilder cmdTextClick = new StringBuilder();
                cmdTextClick.Append("SELECT StockUnits.ID,");
                cmdTextClick.Append("                                    StockUnits.SKUNumber,");
                cmdTextClick.Append("                                    StockUnits.BrandID,");
                cmdTextClick.Append("                                    StockUnits.IntegrationID,StockUnitsToStockUnits.LineNumber,");
                cmdTextClick.Append("                                    StockUnitVersions.Version,");
                cmdTextClick.Append("                                    Brands.DisplayName");
                if (OriginalDescriptions)
                {
                    cmdTextClick.Append(",StockUnits.OriginalDescription");
                }
                else
                {
                    cmdTextClick.Append(",StockUnits.OverrideDescription");
                }
                cmdTextClick.Append(" FROM StockUnitsToStockUnits INNER JOIN StockUnits ON StockUnitsToStockUnits.ChildSKUID = StockUnits.ID");
                // Inner join: a child without a StockUnitVersions row is left out of the list.
                cmdTextClick.Append(" INNER JOIN StockUnitVersions ON Stockunits.ID = StockUnitVersions.SKUID");
                cmdTextClick.Append(" LEFT JOIN Brands ON StockUnits.BrandID = Brands.BrandID");
                // The parent ID is an int, so its text is a plain number inside the query.
                cmdTextClick.Append(" WHERE StockUnitsToStockUnits.ParentSKUID = " + LIMSKUID.ToString());
                cmdTextClick.Append(" AND (StockUnits.Deleted = 0 OR StockUnits.Deleted IS NULL)");
                cmdTextClick.Append(" AND (StockUnitsToStockUnits.Deleted = 0 OR StockUnitsToStockUnits.Deleted IS NULL)");
                using (SqlCommand cmd = new SqlCommand(cmdTextClick.ToString(), conn))
                {
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            // Every column below is null-checked, so a NULL leaves that property
                            // at its default.
                            var StockUnit = new StockUnitDescription();

                            if (reader["ID"] != DBNull.Value)
                            {
                                StockUnit.SKUID = (int)reader["ID"];
                            }
                            if (reader["SKUNumber"] != DBNull.Value)
                            {
                                StockUnit.SKUNumber = (string)reader["SKUNumber"];
                            }

                            if (reader["BrandID"] != DBNull.Value)
                            {
                                StockUnit.BrandID = (int)reader["BrandID"];
                            }

                            if (reader["DisplayName"] != DBNull.Value)
                            {
                                StockUnit.BrandName = reader["DisplayName"].ToString();
                            }

                            if (reader["LineNumber"] != DBNull.Value)
                            {
                                // LineNumber comes from the link row, giving the child's position
                                // under the parent.
                                StockUnit.LineNumber = (int)reader["LineNumber"];
                            }

                            if (OriginalDescriptions)
                            {
                                if (reader["OriginalDescription"] != DBNull.Value)
                                {
                                    StockUnit.OverrideDescription = (string)reader["OriginalDescription"];
                                }
                            }
                            else
                            {
                                if (reader["OverrideDescription"] != DBNull.Value)
                                {
                                    StockUnit.OverrideDescription = (string)reader["OverrideDescription"];
                                }
                            }

                            if (reader["Version"] != DBNull.Value)
                            {
                                StockUnit.Version = (int)reader["Version"];
                            }

                            if (reader["IntegrationID"] != DBNull.Value)
                            {
                                StockUnit.IntegrationID = (string)reader["IntegrationID"];
                            }

                            LineSKUs.Add(StockUnit);

                        }
                    }
                }
            }

            // Returns an empty list when the parent has no live children.
            return LineSKUs;
            
        }

		/// <summary>
		/// Returns the unit's configuration blob, hash code, check digit and version through out
		/// parameters. When the unit is not found they stay null, -1, null and 0, so a Version of
		/// -1 tells the caller that no row was read.
		/// </summary>
		public void ObtainStockUnitUnitConfiguration(int SKUID, out byte[] UnitConfiguration, out int Version,
			out string HashCode, out int HashCodeCheckDigit)
		{

			// The connection is opened before the try, so a failed open leaves nothing to release.
			SqlConnection conn = GetConnection();
			
			UnitConfiguration = null;
			Version = -1;
			HashCode = null;
			HashCodeCheckDigit = 0;

			try
			{
				// The inner join means a unit without a version row is treated as not found.
				SqlCommand cmd = new SqlCommand("SELECT StockUnits.UnitConfigurationComp, StockUnits.UnitConfigHashCode, StockUnits.UnitConfigHashCodeCheckDigit, StockUnitVersions.Version FROM StockUnits INNER JOIN StockUnitVersions ON StockUnits.ID = StockUnitVersions.SKUID WHERE StockUnits.ID = " + SKUID.ToString(), conn);
				SqlDataReader reader = cmd.ExecuteReader();
				if (reader.Read())
				{
					if (reader["UnitConfigurationComp"] != DBNull.Value)
					{
						UnitConfiguration = (byte[]) reader["UnitConfigurationComp"];
                        // The stored compressed configuration is unzipped with a fixed password
                        // string and passed through the one-argument ZipData. The caller receives
                        // those new bytes, not the stored ones.
                        string xmlUncompressed = Zip.UnZipData(UnitConfiguration, "ZIP_PASSWORD_PLACEHOLDER");

						UnitConfiguration = Zip.ZipData(xmlUncompressed);
					}
					if (reader["UnitConfigHashCode"] != DBNull.Value)
					{
						HashCode = reader["UnitConfigHashCode"].ToString();
					}
					if (reader["UnitConfigHashCodeCheckDigit"] != DBNull.Value)
					{
						// The check digit goes through Convert.ToInt32, so any numeric column type
						// is accepted.
						HashCodeCheckDigit = Convert.ToInt32(reader["UnitConfigHashCodeCheckDigit"]);
					}
					if (reader["Version"] != DBNull.Value)
					{
						Version = Convert.ToInt32(reader["Version"]);
					}
				}
				// The reader is closed here; the finally below releases the connection even when a
				// read throws.
				reader.Close();
			}
			finally
			{
				ReleaseConnection(conn);
			}
		}

		/// <summary>
		/// Prices for one client on one date. The override client replaces ClientID only when
		/// GetSKUPKVendor finds no vendor for the unit; a unit with a vendor keeps the caller's
		/// client.
		/// </summary>
		public StockUnitPriceList GetStockUnitPricing(int SKUID, int BrandID, Guid ClientID, DateTime EffectiveDate)
		{

            if ((this.GetSKUPKVendor(SKUID, BrandID) == null) &&
                (m_oOverrideClient != null))
            {
                ClientID = m_oOverrideClient.ClientID;
            }

			// Restricts by client and date, and loads full price rows with their mod actions.
			return GetStockUnitPricing(SKUID, BrandID, false, ClientID, false, EffectiveDate, false);
		}

        /// <summary>
        /// Core price loader. AnyChildClient skips the client filter, AnyDate skips the date
        /// window, and OnlyLoadIDs reads only IDs and skips the mod actions. Returns an empty list
        /// when nothing matches.
        /// </summary>
        private StockUnitPriceList GetStockUnitPricing(int SKUID, int BrandID, bool AnyChildClient, Guid ClientID, bool AnyDate, DateTime EffectiveDate, bool OnlyLoadIDs)
        {

            // Throws when an allowed-brand list exists and BrandID is not in it; the brand plays
            // no other part in the query.
            ValidateBrand(BrandID);

            StockUnitPriceList SKUPrices = new StockUnitPriceList();
            using (SqlConnection conn = GetConnection())
            {
                //Load Prices
                StringBuilder cmdTextClick = new StringBuilder();
                if (OnlyLoadIDs)
                {
                    cmdTextClick.Append("SELECT ID");
                }
                else
                {
                    cmdTextClick.Append("SELECT *");
                }
                cmdTextClick.Append(" FROM StockUnitPricing WHERE SKUID = " + SKUID.ToString());
                cmdTextClick.Append(" AND (Deleted = 0 OR Deleted IS NULL)");
                if (!AnyChildClient)
                {
                    // A price applies to every client when ChildClientID is NULL or the empty
                    // GUID, and to one client when it equals ClientID.
                    cmdTextClick.Append(" AND (ChildClientID IS NULL OR ChildClientID = '" + Guid.Empty.ToString() + "' OR ChildClientID = '" + ClientID.ToString() + "')");
                }
                if (!AnyDate)
                {
                    // The full timestamp is compared. The window is inclusive at both ends and
                    // open on the side where a bound is NULL.
                    string sDate = EffectiveDate.ToString("yyyy-MM-dd HH:mm:ss");
                    cmdTextClick.Append(" AND (EffectiveFrom IS NULL OR EffectiveFrom <= '" + sDate + "')");
                    cmdTextClick.Append(" AND (EffectiveTo IS NULL OR EffectiveTo >= '" + sDate + "')");
                }
                using (SqlCommand cmd = new SqlCommand(cmdTextClick.ToString(), conn))
                {
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            var StockUnitPrice = new StockUnitPrice();
                            // In ID-only mode this ID is the only column read; the other
                            // properties stay at their defaults.
                            if (reader["ID"] != DBNull.Value)
                            {
                                StockUnitPrice.ID = (int)reader["ID"];
                            }
                            // SKUID comes from the argument rather than the row, so it is set in
                            // ID-only mode too.
                            StockUnitPrice.SKUID = SKUID;
                            if (!OnlyLoadIDs)
                            {
                                if (reader["ChildClientID"] != DBNull.Value)
                                {
                                    StockUnitPrice.ChildClientID = (Guid)reader["ChildClientID"];
                                }
                                if (reader["EffectiveFrom"] != DBNull.Value)
                                {
                                    StockUnitPrice.EffectiveFrom = (DateTime)reader["EffectiveFrom"];
                                }
                                if (reader["EffectiveTo"] != DBNull.Value)
                                {
                                    StockUnitPrice.EffectiveTo = (DateTime)reader["EffectiveTo"];
                                }
                                if (reader["OverrideDealerPrice"] != DBNull.Value)
                                {
                                    // The dealer price is converted to a single-precision float.
                                    StockUnitPrice.OverrideDealerPrice = Convert.ToSingle(reader["OverrideDealerPrice"]);
                                }
                            }
                            SKUPrices.Add(StockUnitPrice);
                        }
                    }
                }

                // Mod actions for all loaded prices come back in one query, ordered by price and
                // then ModOrder.
                if ((SKUPrices.Count > 0) && (!OnlyLoadIDs))
                {
                    //Load Mods
                    cmdTextClick = new StringBuilder();
                    cmdTextClick.Append("SELECT ID, StockUnitPricingID, ModName, ModOrder, Action, ActionAmount");
                    cmdTextClick.Append(" FROM StockUnitPriceModActions");
                    cmdTextClick.Append(" WHERE (Deleted = 0 OR Deleted IS NULL)");
                    cmdTextClick.Append(" AND StockUnitPricingID in (");
                    // The first ID is written before the loop so commas fall only between IDs, and
                    // the guard above ensures there is at least one price. Example: IDs 5 and 9
                    // give "in (5,9)".
                    cmdTextClick.Append(SKUPrices[0].ID);
                    for (int nSKUID = 1; nSKUID < SKUPrices.Count; nSKUID++)
                    {
                        cmdTextClick.Append(',');
                        cmdTextClick.Append(SKUPrices[nSKUID].ID);
                    }
                    cmdTextClick.Append(") ORDER BY StockUnitPricingID, ModOrder");

                    // Because rows arrive grouped by StockUnitPricingID, FindByID runs only when
                    // the price ID changes. Each action is then appended, in ModOrder, to its
                    // price's PriceModActions.
                    StockUnitPrice iCurPrice = SKUPrices[0];
                    using (SqlCommand cmd = new SqlCommand(cmdTextClick.ToString(), conn))
                    {
                        using (SqlDataReader reader = cmd.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                int nStockUnitPricingID = (int)reader["StockUnitPricingID"];
                                if (iCurPrice.ID != nStockUnitPricingID)
                                {
                                    iCurPrice = SKUPrices.FindByID(nStockUnitPricingID);
                                }
                                var StockUnitPriceMod = new StockUnitPriceModAction();
                                StockUnitPriceMod.ID = (int)reader["ID"];
                                StockUnitPriceMod.ModName = (string)reader["ModName"];
                                StockUnitPriceMod.ModOrder = (int)reader["ModOrder"];
                                // Action is read through Convert.ToInt32 before the cast, so any
                                // integer column type works.
                                StockUnitPriceMod.Action = (StockUnitPriceModActions)Convert.ToInt32(reader["Action"]);
                                if (reader["ActionAmount"] != DBNull.Value)
                                {
                                    StockUnitPriceMod.ActionAmount = Convert.ToSingle(reader["ActionAmount"]);
                                }

                                iCurPrice.PriceModActions.Add(StockUnitPriceMod);

                            }
                        }
                    }
                }
            }

            return SKUPrices;
        }

	    /// <summary>
	    /// Returns the unit's PKVendorID, or null when the unit is missing or has no vendor. The
	    /// query filters only on SKUID; BrandID only separates cache entries. Example: SKUID 42 and
	    /// brand 3 use key "42::3".
	    /// </summary>
	    public int? GetSKUPKVendor(int SKUID, int BrandID)
	    {
            String Key = SKUID.ToString() + "::" + BrandID.ToString();

            if (!m_dicSKUPKVendors.ContainsKey(Key))
            {
                // The null placeholder goes in before the query, so a missing vendor is remembered
                // too. If the query throws, the placeholder stays, and later calls return null
                // without retrying.
                m_dicSKUPKVendors.Add(Key, null);

                using (SqlConnection conn = GetConnection())
                {
                    using (SqlCommand cmd = new SqlCommand())
                    {
                        cmd.Connection = conn;
                        cmd.CommandText = "SELECT [PKVendorID] FROM StockUnits WITH (NOLOCK) WHERE [ID] = @ID";
                        cmd.Parameters.AddWithValue("@ID", SKUID);

                        using (SqlDataReader oReader = cmd.ExecuteReader())
                        {
                            if (oReader.Read() && oReader["PKVendorID"] != DBNull.Value)
                            {
                                // The value is parsed from its text form into an int.
                                m_dicSKUPKVendors[Key] = Int32.Parse(oReader["PKVendorID"].ToString());
                            }
                        }
                    }
                }

            }

            // Reads from the cache whether or not a query ran in this call.
            return m_dicSKUPKVendors[Key];
	    }

        private IEnumerable<Guid> MapLocalClientIDsToVendorClientIDs(IEnumerable<Guid> ClientIDs, SqlConnection conn)
	    {
            List<Guid> returnValue = new List<Guid>();

            //Parameterize ClientIDs
            string[] paramNames = ClientIDs.Select(
                                    (s, i) => "@param" + i.ToString()
                                ).ToArray();

            string sQuery = @"SELECT [PKVendorClientID] FROM ClientsToPKVendorClients WITH (NOLOCK) WHERE [ClientID] IN ({0})";

            string inClause = string.Join(",", paramNames);

            using (SqlCommand cmd = new SqlCommand())
            {
                cmd.Connection = conn;
                // Only parameter names are placed into the text; the GUIDs travel as parameter
                // values.
                cmd.CommandText = string.Format(sQuery, inClause);
                for (int i = 0; i < paramNames.Length; i++)
                {
                    // ElementAt(i) pairs each parameter with the element at the position the
                    // Select used to name it, enumerating ClientIDs again for each element.
                    cmd.Parameters.AddWithValue(paramNames[i], ClientIDs.ElementAt(i));
                }

                using (SqlDataReader oReader = cmd.ExecuteReader())
                {
                    while (oReader.Read())
                    {
                        if (oReader["PKVendorClientID"] != DBNull.Value)
                        {
                            // Each value is turned into a Guid through its string form, and NULL
                            // entries are skipped. Several local clients can link to the same
                            // vendor client, so the result can repeat IDs.
                            returnValue.Add(new Guid(oReader["PKVendorClientID"].ToString()));
                        }
                    }
                }
            }

            return returnValue;
	    }
            

        /// <summary>
        /// Checks if a stock unit is effective on a given date.
        /// </summary>
        /// <param name="SKUID"></param>
        /// <param name="BrandID"></param>
        /// <param name="DateToCheck"></param>
        /// <returns></returns>
        public bool IsStockUnitEffective(int SKUID, int BrandID, DateTime DateToCheck)
        {

            // Throws for a disallowed brand; the brand is not otherwise part of the query.
            ValidateBrand(BrandID);

            SqlConnection conn = GetConnection();
            try
            {
                // Only the date part is used, and it stands for midnight of that day. So an
                // EffectiveTo at any time that day passes, while an EffectiveFrom later than
                // midnight that day does not.
                string sDate = DateToCheck.ToString("yyyy-MM-dd");
                var Result = new SqlCommand("select 1 from StockUnits where ID = "
                        + SKUID.ToString() + " and (EffectiveFrom is null or EffectiveFrom <= '" + sDate + "') and (EffectiveTo is null or EffectiveTo >= '" + sDate + "')", conn).ExecuteScalar();
                // Any returned row counts as effective; no row gives null from ExecuteScalar and
                // so false.
                return (Result != null && Result != DBNull.Value);
            }
            finally
            {
                ReleaseConnection(conn);
            }
        }

        /// <summary>
        /// Checks if two stock unit prices are equivalent.
        /// </summary>
        /// <param name="SKUID"></param>
        /// <param name="BrandID"></param>
        /// <param name="ClientID"></param>
        /// <param name="FirstDate"></param>
        /// <param name="SecondDate"></param>
        /// <returns></returns>
        public bool DatesHaveSamePricing(int SKUID, int BrandID, Guid ClientID, DateTime FirstDate, DateTime SecondDate)
        {

            ValidateBrand(BrandID);

            // The override client replaces ClientID unconditionally here, unlike the four-argument
            // GetStockUnitPricing, which checks the vendor first.
            if (m_oOverrideClient != null)
            {
                ClientID = m_oOverrideClient.ClientID;
            }

            // Loads IDs only. Two dates share pricing when the same set of price rows applies on
            // both.
            StockUnitPriceList ListA = GetStockUnitPricing(SKUID, BrandID, false, ClientID, false, FirstDate, true);
            StockUnitPriceList ListB = GetStockUnitPricing(SKUID, BrandID, false, ClientID, false, SecondDate, true);

            bool bReturn = false;
            // Equal counts plus every ID of A found in B by FindByID mean equal sets. Example: IDs
            // {5, 7} and {7, 5} match; {5} and {5, 8} already fail on count.
            if (ListA.Count == ListB.Count)
            {
                bReturn = true;
                foreach (StockUnitPrice unit in ListA)
                {
                    if (ListB.FindByID(unit.ID) == null)
                    {
                        bReturn = false;
                        break;
                    }
                }
            }
            // Also true when neither date has any price, since both counts are zero.
            return bReturn;
        }

        /// <summary>
        /// Throws ApplicationException when a brand list is set and BrandID is not in it; with no
        /// list, every brand passes.
        /// </summary>
        private void ValidateBrand(int BrandID)
        {
            if (m_lsAllowedBrandIDs != null && !m_lsAllowedBrandIDs.Contains(BrandID))
            {
                throw new ApplicationException("SKU data access tried to access a brand that is not allowed.");
            }
        }

        /// <summary>
        /// Runs the same test for each element and stops at the first disallowed brand. With no
        /// list BrandIDs is never enumerated, so null is accepted then.
        /// </summary>
        private void ValidateBrands(IEnumerable<int> BrandIDs)
        {
            if (m_lsAllowedBrandIDs != null)
            {
                foreach (int nBrandID in BrandIDs)
                {
                    if (!m_lsAllowedBrandIDs.Contains(nBrandID))
                    {
                        throw new ApplicationException("SKU data access tried to access a brand that is not allowed.");
                    }
                }
            }
        }

        /// <summary>
        /// Returns the ID of a unit matching the hash method, code and checksum for the brand,
        /// client and date, or 0 when none matches or no client is available. With top 1 and no
        /// ORDER BY, any one of several matches may come back.
        /// </summary>
        public int GetFirstHashCodeMatchID(StockUnitHashCode HashCode, ClientInfo Client, int BrandID, DateTime EffectiveDate)
        {
            ValidateBrand(BrandID);

            // IDs of the caller's Client are gathered before the override replaces it, so both the
            // caller's client and the override client are searched.
            List<Guid> lsClientIDs = new List<Guid>();
            List<Guid> lsParentClientIDs = new List<Guid>();
            if (Client != null)
            {
                if (Client.ClientID != Guid.Empty)
                {
                    lsClientIDs.Add(Client.ClientID);
                }
                if ((Client.ParentClientIDs != null) && (Client.ParentClientIDs.Count > 0))
                {
                    lsParentClientIDs.AddRange(Client.ParentClientIDs.Cast<NameGUID>().Select(oParentClient => oParentClient.ID));
                }
            }

            if (m_oOverrideClient != null)
            {
                Client = m_oOverrideClient;
            }

            int nID = 0;

            // With no client, even after the override, 0 is returned without a query.
            if ((Client == null) || (Client.ClientID == Guid.Empty))
            {
                return nID;
            }

            using (SqlConnection conn = GetConnection())
            {
                StringBuilder cmdTextClick = new StringBuilder();
                cmdTextClick.Append("select top 1 su.ID from StockUnitHashes suh ");
                cmdTextClick.Append("inner join StockUnits su on suh.SKUID = su.ID ");
                // The override join is a LEFT join on this client, so units without an override
                // row still qualify. The filter added later rejects only units whose override
                // status is not Active.
                if (HasClientOverrides(conn))
                {
                    cmdTextClick.Append("LEFT OUTER JOIN dbo.StockUnitClientOverrides SUC ON (SUC.SKUID = SU.ID AND SUC.ChildClientID = '" + Client.ClientID.ToString() + "')");
                }
                cmdTextClick.Append(" where ");
                // The hash method goes in as its int value and the checksum as text; only the hash
                // code string is a parameter.
                cmdTextClick.Append(" suh.HashingMethod = " + ((int) HashCode.HashMethod).ToString());
                cmdTextClick.Append(" and suh.HashCode = @HashCode");
                cmdTextClick.Append(" and suh.Checksum = " + HashCode.Checksum.ToString());
                // Brand 0 also matches units with a NULL brand.
                if (BrandID == 0)
                {
                    cmdTextClick.Append(" and (su.BrandID is null or su.BrandID = 0)");
                }
                else
                {
                    cmdTextClick.Append(" and su.BrandID = " + BrandID.ToString());
                }
                
                // Adds the client in effect, possibly the override, if it is not already in the
                // list.
                if (!lsClientIDs.Contains(Client.ClientID))
                {
                    lsClientIDs.Add(Client.ClientID);
                }
                
                //Add PKVendorClientIDs to the lsClientIDs for searching
                lsClientIDs.AddRange(MapLocalClientIDsToVendorClientIDs(lsClientIDs, conn));
                
                // This opens a parenthesis that the parent clause may extend with OR, and that is
                // closed after it.
                cmdTextClick.Append(" and (su.ClientID " + SQLHelper.BuildInStatement(lsClientIDs));

                if ((Client.ParentClientIDs != null) && (Client.ParentClientIDs.Count > 0))
                {
                    // The parent clause is added only when the client in effect has parents. Its
                    // parents are merged with those gathered from the caller's client, skipping
                    // repeats, and then widened with their vendor client IDs.
                    foreach (NameGUID guidParentClient in Client.ParentClientIDs)
                    {
                        if (!lsParentClientIDs.Contains(guidParentClient.ID))
                        {
                            lsParentClientIDs.Add(guidParentClient.ID);
                        }
                    }

                    //Add PKVendorClientIDs to the lsParentClientIDs for searching
                    lsParentClientIDs.AddRange(MapLocalClientIDsToVendorClientIDs(lsParentClientIDs, conn));

                    cmdTextClick.Append(" or su.ClientID " + SQLHelper.BuildInStatement(lsParentClientIDs));
                }
                cmdTextClick.Append(")");

                // The full timestamp is compared, inclusive at both ends, with NULL bounds open.
                string sDate = EffectiveDate.ToString("yyyy-MM-dd HH:mm:ss");
                cmdTextClick.Append(" AND (EffectiveFrom IS NULL OR EffectiveFrom <= '" + sDate + "')");
                cmdTextClick.Append(" AND (EffectiveTo IS NULL OR EffectiveTo >= '" + sDate + "')");
                cmdTextClick.Append(" AND (SU.Deleted IS NULL OR SU.Deleted = 0) ");
                cmdTextClick.Append(" AND (SUH.Deleted IS NULL OR SUH.Deleted = 0) ");
                // A NULL unit status counts as Active.
                cmdTextClick.Append(" AND (SU.StockUnitStatus IS NULL OR SU.StockUnitStatus = " + Convert.ToByte(StockUnitStatuses.Active) + ") ");

                if (HasClientOverrides(conn))
                {
                    // Passes when there is no override row, or when the override status is Active
                    // or NULL.
                    cmdTextClick.Append(" AND (SUC.ChildClientID IS NULL OR ISNULL(SUC.StockUnitClientOverrideStatus," + Convert.ToByte(StockUnitStatuses.Active).ToString() + ") = " + Convert.ToByte(StockUnitStatuses.Active).ToString() + ") ");
                }
                using (SqlCommand cmd = new SqlCommand(cmdTextClick.ToString(), conn))
                {
                    // A null hash code is sent as an empty string.
                    cmd.Parameters.AddWithValue("@HashCode", (object)HashCode.HashCode ?? string.Empty);
                    object objReturn = cmd.ExecuteScalar();
                    if (objReturn != null && objReturn != DBNull.Value)
                    {
                        // The scalar is unboxed straight to int.
                        nID = (int) objReturn;
                    }
                }
            }
            return nID;
        }

        #endregion

        #region Modifying Stock Units

        /// <summary>
        /// Creates a new instance on the same connection string and override client, with a brand
        /// list that must lie within this instance's. A null BrandIDs inherits a copy of this list,
        /// or stays unrestricted when this instance has none. The cached flags carry over; the
        /// vendor cache starts empty.
        /// </summary>
        public IStockUnitDataAccess Clone(List<int> BrandIDs)
        {
            if ((BrandIDs == null) && (m_lsAllowedBrandIDs != null))
            {
                BrandIDs = new List<int>(m_lsAllowedBrandIDs);
            }
            // Throws when any requested brand is outside this instance's list.
            ValidateBrands(BrandIDs);
            var oData = new SKURemoteDataAccessSQL();
            // The private overload is reachable on the new instance because access is per class.
            oData.Initialize(m_sCPConnStr, m_oOverrideClient, BrandIDs, m_bCacheHasBrands, m_bCacheHasClientOverrides);
            return oData;
        }

        public void DeleteStockUnit(int StockUnitID)
        {
            SqlConnection conn = GetConnection();
            try
            {
                // Delegates to the DeleteStockUnit stored procedure, which decides what is
                // removed.
                SqlCommand cmd = new SqlCommand("DeleteStockUnit", conn);
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Parameters.AddWithValue("@StockUnitID", StockUnitID);
                cmd.ExecuteNonQuery();
            }
            finally
            {
                ReleaseConnection(conn);
            }
        }

        /// <summary>
        /// Sends the IDs as one comma-separated string to the UnLockStockUnits procedure. Example:
        /// {4, 9, 12} become "4,9,12".
        /// </summary>
        public void UnlockStockUnits(IEnumerable<int> StockUnits)
        {
            SqlConnection conn = GetConnection();

            //Generate comma-delimited list of skuids
            StringBuilder sb = new StringBuilder();
            // bFirst turns true after the first ID, so it both places the commas and records
            // whether any ID was seen.
            bool bFirst = false;
            foreach (int nID in StockUnits)
            {
                if (bFirst)
                {
                    sb.Append(",");
                }
                else
                {
                    bFirst = true;
                }
                sb.Append(nID.ToString());
            }

            // An empty sequence releases the connection and returns without calling the procedure.
            if (!bFirst)
            {
                ReleaseConnection(conn);
                return;
            }

            try
            {
                SqlCommand cmd = new SqlCommand("UnLockStockUnits", conn);
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Parameters.AddWithValue("@StockUnitIDs", sb.ToString());
                cmd.ExecuteNonQuery();
            }
            finally
            {
                ReleaseConnection(conn);
            }
        }

        /// <summary>
        /// An iterator, so nothing runs, not even opening the connection, until the caller starts
        /// enumerating. The connection stays open until enumeration ends or the enumerator is
        /// disposed. An empty input is not short-circuited; the procedure receives an empty string.
        /// </summary>
        public IEnumerable<int> FindChildStockUnits(IEnumerable<int> StockUnits)
        {
            //Generate comma-delimited list of skuids
            StringBuilder sb = new StringBuilder();
            bool bFirst = false;
            foreach (int nID in StockUnits)
            {
                if (bFirst)
                {
                    sb.Append(",");
                }
                else
                {
                    bFirst = true;
                }
                sb.Append(nID.ToString());
            }

            SqlConnection oConn = GetConnection();
            SqlDataReader oReader = null;
            try
            {
                SqlCommand cmd = new SqlCommand("FindChildStockUnits", oConn);
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Parameters.AddWithValue("@StockUnitIDs", sb.ToString());
                // CloseConnection makes closing the reader close the connection too. The finally
                // still releases it, which also covers a caller that stops enumerating early.
                oReader = cmd.ExecuteReader(CommandBehavior.CloseConnection);

                while (oReader.Read())
                {
                    // Each yielded value is the first column of a returned row.
                    yield return Convert.ToInt32(oReader[0]);
                }
                oReader.Close();

            }
            finally
            {
                if (oReader != null)
                {
                    oReader.Dispose();
                }
                ReleaseConnection(oConn);
            }
        }

        /// <summary>
        /// Asks the LockStockUnits procedure to lock every given unit for UserID in one call. On
        /// failure the out values name the blocking unit, its user and its lock date; on success
        /// they keep -1, an empty string and DateTime.MinValue.
        /// </summary>
        public bool LockStockUnits(IEnumerable<int> StockUnits, Guid UserID, out int FailedStockUnit,
            out string UserName, out DateTime LockDate)
        {
            FailedStockUnit = -1;
            UserName = string.Empty;
            LockDate = DateTime.MinValue;

            bool bSuccess = false;

            //Generate comma-delimited list of skuids
            StringBuilder sb = new StringBuilder();
            bool bFirst = false;
            foreach (int nID in StockUnits)
            {
                if (bFirst)
                {
                    sb.Append(",");
                }
                else
                {
                    bFirst = true;
                }
                sb.Append(nID.ToString());
            }

            // An empty list counts as a successful lock, with no database call.
            if (!bFirst)
            {
                return true;
            }

            // The I18N setting chooses a Unicode or ANSI type for the returned user name; it is
            // checked before this method opens its own connection.
            bool bI18N = DetermineI18NStatus.I18NEnabled(m_sCPConnStr);

            SqlConnection conn = GetConnection();
            try
            {
                SqlCommand cmd = new SqlCommand("LockStockUnits", conn);
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Parameters.AddWithValue("@StockUnitIDs", sb.ToString());
                cmd.Parameters.AddWithValue("@UserID", UserID);
                // Four output parameters are filled by the procedure; the values preset on them
                // are overwritten on return.
                SqlParameter oParam = new SqlParameter();
                oParam.ParameterName = "@FailedStockUnitID";
                oParam.Direction = ParameterDirection.Output;
                oParam.DbType = DbType.Int32;
                oParam.Value = -1;
                cmd.Parameters.Add(oParam);
                SqlParameter oParam2 = new SqlParameter();
                oParam2.ParameterName = "@FailedUser";
                oParam2.Direction = ParameterDirection.Output;
                oParam2.DbType = bI18N ? DbType.String : DbType.AnsiString;
                oParam2.Value = "";
                cmd.Parameters.Add(oParam2);
                SqlParameter oParam3 = new SqlParameter();
                oParam3.ParameterName = "@FailedDate";
                oParam3.Direction = ParameterDirection.Output;
                oParam3.DbType = DbType.DateTime;
                oParam3.Value = DateTime.Now;
                cmd.Parameters.Add(oParam3);
                SqlParameter oParam4 = new SqlParameter();
                oParam4.ParameterName = "@Success";
                oParam4.Direction = ParameterDirection.Output;
                oParam4.DbType = DbType.Boolean;
                oParam4.Value = false;
                cmd.Parameters.Add(oParam4);
                cmd.ExecuteNonQuery();
                // Success is read from @Success, and the failure details only when it is false.
                bSuccess = Convert.ToBoolean(oParam4.Value);
                if (!bSuccess)
                {
                    FailedStockUnit = Convert.ToInt32(oParam.Value);
                    UserName = oParam2.Value.ToString();
                    LockDate = Convert.ToDateTime(oParam3.Value);
                }
            }
            finally
            {
                ReleaseConnection(conn);
            }

            return bSuccess;
        }

        /// <summary>
        /// Returns a list of StockUnit which contains the SKU Number, ClientID, SKU Level, Configurator type, BrandID, Token, Original Description, Override Description, Unit Config Comp, Unit Config Hash Code, Unit Config Hash Check Digit, Notes, Reference Drawing, Last Modified, Effective From, Effective To
        /// </summary>
        public List<StockUnit> GetAllStockUnits()
        {
            // Reads every undeleted unit with all its StockUnits columns. Unlike
            // FillStockUnitFromDataReader it reads neither Version nor StockUnitStatus, since
            // StockUnitVersions is not joined.
            SqlConnection conn = GetConnection();
            var oStockUnits = new List<StockUnit>();

            try
            {
                StringBuilder cmdText1 = new StringBuilder();
                cmdText1.Append("SELECT * FROM StockUnits");
                cmdText1.Append(" WHERE (Deleted = 0 OR Deleted IS NULL)");

                // The reader is closed after the loop; if a cast throws first, the finally still
                // releases the connection.
                SqlDataReader reader = new SqlCommand(cmdText1.ToString(), conn).ExecuteReader();
                while (reader.Read())
                {
                    var StockUnit = new StockUnit();
                    if (reader["ID"] != DBNull.Value)
                    {
                        StockUnit.SKUID = (int)reader["ID"];
                    }
                    if (reader["MigrationID"] != DBNull.Value)
                    {
                        StockUnit.MigrationID = (Guid)reader["MigrationID"];
                    }
                    if (reader["SKUNumber"] != DBNull.Value)
                    {
                        StockUnit.SKUNumber = (string)reader["SKUNumber"];
                    }
                    if (reader["ClientID"] != DBNull.Value)
                    {
                        StockUnit.ClientID = (Guid)reader["ClientID"];
                    }
                    if (reader["StockUnitLevel"] != DBNull.Value)
                    {
                        // StockUnitLevel goes through Convert.ToInt32, so any numeric column type
                        // works; the other int columns are unboxed directly and must be int.
                        StockUnit.StockUnitLevel = Convert.ToInt32(reader["StockUnitLevel"]);
                    }
                    if (reader["ConfiguratorType"] != DBNull.Value)
                    {
                        StockUnit.ConfiguratorType = (int)reader["ConfiguratorType"];
                    }
                    if (reader["BrandID"] != DBNull.Value)
                    {
                        StockUnit.BrandID = (int)reader["BrandID"];
                    }
                    if (reader["Token"] != DBNull.Value)
                    {
                        StockUnit.Token = (string)reader["Token"];
                    }
                    if (reader["OriginalDescription"] != DBNull.Value)
                    {
                        StockUnit.OriginalDescription = (string)reader["OriginalDescription"];
                    }
                    if (reader["OverrideDescription"] != DBNull.Value)
                    {
                        StockUnit.OverrideDescription = (string)reader["OverrideDescription"];
                    }
                    if (reader["UnitConfigurationComp"] != DBNull.Value)
                    {
                        StockUnit.UnitConfigurationComp = (byte[])reader["UnitConfigurationComp"];
                    }
                    if (reader["UnitConfigHashCode"] != DBNull.Value)
                    {
                        StockUnit.UnitConfigHashCode = (string)reader["UnitConfigHashCode"];
                    }
                    if (reader["UnitConfigHashCodeCheckDigit"] != DBNull.Value)
                    {
                        StockUnit.UnitConfigHashCodeCheckDigit = (int)reader["UnitConfigHashCodeCheckDigit"];
                    }
                    if (reader["Notes"] != DBNull.Value)
                    {
                        StockUnit.Notes = (string)reader["Notes"];
                    }
                    if (reader["ReferenceDrawing"] != DBNull.Value)
                    {
                        StockUnit.ReferenceDrawing = (string)reader["ReferenceDrawing"];
                    }
                    if (reader["LastModified"] != DBNull.Value)
                    {
                        StockUnit.LastModified = (DateTime)reader["LastModified"];
                    }
                    if (reader["EffectiveFrom"] != DBNull.Value)
                    {
                        StockUnit.EffectiveFrom = (DateTime)reader["EffectiveFrom"];
                    }
                    if (reader["EffectiveTo"] != DBNull.Value)
                    {
                        StockUnit.EffectiveTo = (DateTime)reader["EffectiveTo"];
                    }
                    if (reader["IntegrationID"] != DBNull.Value)
                    {
                        StockUnit.IntegrationID = (string)reader["IntegrationID"];
                    }

                    oStockUnits.Add(StockUnit);
                }
                // Returns an empty list when no undeleted unit exists.
                reader.Close();
            }
            finally
            {
                ReleaseConnection(conn);
            }
            return oStockUnits;
        }


        /// <summary>
        /// Finds undeleted units whose SKU number equals the argument exactly, joined to their
        /// versions. With a child client, only units that have an override row for that client are
        /// returned.
        /// </summary>
        public List<StockUnit> GetStockUnitsForSKUNumber(string SKUNumber, Guid? overrideChildClientID)
        {
            var oStockUnits = new List<StockUnit>();

            bool blnClientExists = overrideChildClientID != null;

            using (SqlConnection conn = GetConnection())
            {
                var cmdText1 = new StringBuilder();
                cmdText1.AppendLine("SELECT SU.*, SUV.* ");
                cmdText1.AppendLine("FROM dbo.StockUnits SU ");
                cmdText1.AppendLine("INNER JOIN StockUnitVersions SUV ON SUV.SKUID = SU.ID");

                if (blnClientExists)
                {
                    // The inner join on overrides limits the result to units that have an override
                    // for the requested child client.
                    cmdText1.AppendLine("INNER JOIN StockUnitClientOverrides SUCO ON SUCO.SKUID = SU.ID ");
                }

                cmdText1.AppendLine("WHERE SU.SKUNumber = @SKUNumber ");
                cmdText1.AppendLine("AND (SU.Deleted = 0 OR SU.Deleted IS NULL) ");

                if (blnClientExists)
                {
                    cmdText1.AppendLine("AND SUCO.ChildClientID = @OverrideClientID ");
                }

                using (var cmd = new SqlCommand(cmdText1.ToString(), conn))
                {
                    // The SKU number is sent as VarChar with length 50.
                    var paramSKUNumber = new SqlParameter("@SKUNumber", SqlDbType.VarChar, 50) { Value = SKUNumber };
                    cmd.Parameters.Add(paramSKUNumber);
                    
                    if (blnClientExists)
                    {
                        cmd.Parameters.AddWithValue("@OverrideClientID", overrideChildClientID.Value);
                    }
                    else
                    {
                        // @OverrideClientID is added even when the text does not use it; then it
                        // only carries DBNull.
                        cmd.Parameters.AddWithValue("@OverrideClientID", DBNull.Value);
                    }

                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            var stockUnit = new StockUnit();

                            // The joined select supplies Version and StockUnitStatus, which
                            // FillStockUnitFromDataReader reads.
                            FillStockUnitFromDataReader(stockUnit, reader);
                            
                            oStockUnits.Add(stockUnit);
                        }
                    }
                }
            }

            return oStockUnits;
        }

        /// <summary>
        /// Returns the information of a specific stock unit for SKU Detail
        /// </summary>
        /// <param name="SKUID"></param>
        /// <param name="BrandID"></param>
        /// <returns></returns>
        public StockUnit GetStockUnit(int SKUID, int BrandID)
        {
            // Looks the unit up by ID alone, joined to its version. Returns null when the unit is
            // missing, deleted or has no version row.
            SqlConnection conn = GetConnection();
            StockUnit oStockUnit = null;
            try
            {
                var sql = new StringBuilder();
                sql.Append("SELECT * FROM StockUnits");
                sql.Append(" INNER JOIN StockUnitVersions ON Stockunits.ID = StockUnitVersions.SKUID");
                sql.Append(" WHERE ID = " + SKUID.ToString());
                sql.Append(" AND (StockUnits.Deleted = 0 OR StockUnits.Deleted IS NULL)");

                var reader = new SqlCommand(sql.ToString(), conn).ExecuteReader();

                if (reader.Read())
                {
                    oStockUnit = new StockUnit();
                    // Only the first row is read; the reader and connection are released after it.
                    FillStockUnitFromDataReader(oStockUnit, reader);
                }


                reader.Close();
            }
            finally
            {
                ReleaseConnection(conn);
            }

            return oStockUnit;
        }

        /// <summary>
        /// Copies the StockUnits columns plus Version from the reader into stockUnit, leaving
        /// properties untouched for NULL columns. The reader must expose every named column,
        /// Version and StockUnitStatus included; SqlDataReader throws IndexOutOfRangeException for
        /// an absent name.
        /// </summary>
        public static void FillStockUnitFromDataReader(StockUnit stockUnit, IDataReader reader)
        {
            if (reader["ID"] != DBNull.Value)
            {
                stockUnit.SKUID = (int)reader["ID"];
            }
            if (reader["MigrationID"] != DBNull.Value)
            {
                stockUnit.MigrationID = (Guid)reader["MigrationID"];
            }
            if (reader["SKUNumber"] != DBNull.Value)
            {
                stockUnit.SKUNumber = (string)reader["SKUNumber"];
            }
            if (reader["ClientID"] != DBNull.Value)
            {
                stockUnit.ClientID = (Guid)reader["ClientID"];
            }
            if (reader["StockUnitLevel"] != DBNull.Value)
            {
                // StockUnitLevel goes through Convert.ToInt32, so any numeric column type works,
                // while the other int columns are unboxed directly.
                stockUnit.StockUnitLevel = Convert.ToInt32(reader["StockUnitLevel"]);
            }
            if (reader["ConfiguratorType"] != DBNull.Value)
            {
                stockUnit.ConfiguratorType = (int)reader["ConfiguratorType"];
            }
            if (reader["BrandID"] != DBNull.Value)
            {
                stockUnit.BrandID = (int)reader["BrandID"];
            }
            if (reader["Token"] != DBNull.Value)
            {
                stockUnit.Token = (string)reader["Token"];
            }
            if (reader["OriginalDescription"] != DBNull.Value)
            {
                stockUnit.OriginalDescription = (string)reader["OriginalDescription"];
            }
            if (reader["OverrideDescription"] != DBNull.Value)
            {
                stockUnit.OverrideDescription = (string)reader["OverrideDescription"];
            }
            if (reader["UnitConfigurationComp"] != DBNull.Value)
            {
                stockUnit.UnitConfigurationComp = (byte[])reader["UnitConfigurationComp"];
            }
            if (reader["UnitConfigHashCode"] != DBNull.Value)
            {
                stockUnit.UnitConfigHashCode = (string)reader["UnitConfigHashCode"];
            }
            if (reader["UnitConfigHashCodeCheckDigit"] != DBNull.Value)
            {
                stockUnit.UnitConfigHashCodeCheckDigit = (int)reader["UnitConfigHashCodeCheckDigit"];
            }
            if (reader["Notes"] != DBNull.Value)
            {
                stockUnit.Notes = (string)reader["Notes"];
            }
            if (reader["ReferenceDrawing"] != DBNull.Value)
            {
                stockUnit.ReferenceDrawing = (string)reader["ReferenceDrawing"];
            }
            if (reader["LastModified"] != DBNull.Value)
            {
                stockUnit.LastModified = (DateTime)reader["LastModified"];
            }
            if (reader["EffectiveFrom"] != DBNull.Value)
            {
                stockUnit.EffectiveFrom = (DateTime)reader["EffectiveFrom"];
            }
            if (reader["EffectiveTo"] != DBNull.Value)
            {
                stockUnit.EffectiveTo = (DateTime)reader["EffectiveTo"];
            }
            if (reader["Version"] != DBNull.Value)
            {
                stockUnit.Version = (int)reader["Version"];
            }
            if (reader["IntegrationID"] != DBNull.Value)
            {
                stockUnit.IntegrationID = (string)reader["IntegrationID"];
            }
            if (reader["StockUnitStatus"] != DBNull.Value)
            {
                // The status column value is cast straight to the enum.
                stockUnit.Status = (StockUnitStatuses)reader["StockUnitStatus"];
            }
        }

        /// <summary>
        /// Lists undeleted units of one configurator type and level with only ID, SKU number and
        /// version. Null or empty brand and client lists add no filter.
        /// </summary>
        public List<StockUnit> GetStockUnits(StockUnitConfiguratorTypes ConfiguratorType, int StockUnitLevel,
    List<int> BrandIDs, IEnumerable<Guid> ClientIDs)
        {
            SqlConnection conn = GetConnection();
            var oStockUnits = new List<StockUnit>();

            try
            {
                StringBuilder cmdText1 = new StringBuilder();
                cmdText1.Append("SELECT [ID], [SKUNumber], Version FROM StockUnits");
                cmdText1.Append(" INNER JOIN StockUnitVersions ON Stockunits.ID = StockUnitVersions.SKUID");
                cmdText1.Append(" WHERE (StockUnits.Deleted = 0 OR StockUnits.Deleted IS NULL)");
                // Configurator type and level are written as integer text.
                cmdText1.Append(" AND ([ConfiguratorType] = " + ((int)ConfiguratorType).ToString() + ")");
                cmdText1.Append(" AND ([StockUnitLevel] = " + StockUnitLevel.ToString() + ")");
                if (BrandIDs != null && BrandIDs.Count > 0)
                {
                    StringBuilder sbBrandsCommaDelim = new StringBuilder();
                    foreach (int nBrandID in BrandIDs)
                    {
                        if (sbBrandsCommaDelim.Length > 0)
                        {
                            sbBrandsCommaDelim.Append(", ");
                        }
                        sbBrandsCommaDelim.Append(nBrandID.ToString());
                    }

                    // Example: brands {1, 4} give " AND ([BrandID] IN (1, 4))"; client GUIDs below
                    // are quoted and joined the same way.
                    cmdText1.Append(" AND ([BrandID] IN (" + sbBrandsCommaDelim.ToString() + "))");
                }

                // Count() enumerates ClientIDs once before the loop enumerates it again.
                if (ClientIDs != null && ClientIDs.Count() > 0)
                {
                    StringBuilder sbClientsCommaDelim = new StringBuilder();
                    foreach (Guid guidClient in ClientIDs)
                    {
                        if (sbClientsCommaDelim.Length > 0)
                        {
                            sbClientsCommaDelim.Append(", ");
                        }
                        sbClientsCommaDelim.Append("'" + guidClient.ToString() + "'");
                    }

                    cmdText1.Append(" AND ([ClientID] IN (" + sbClientsCommaDelim.ToString() + "))");
                }

                StockUnit StockUnit = null;
                SqlDataReader reader = new SqlCommand(cmdText1.ToString(), conn).ExecuteReader();
                while (reader.Read())
                {
                    StockUnit = new StockUnit();
                    if (reader["ID"] != DBNull.Value)
                    {
                        StockUnit.SKUID = (int)reader["ID"];
                    }
                    if (reader["SKUNumber"] != DBNull.Value)
                    {
                        StockUnit.SKUNumber = (string)reader["SKUNumber"];
                    }
                    if (reader["Version"] != DBNull.Value)
                    {
                        StockUnit.Version = (int)reader["Version"];
                    }
                    oStockUnits.Add(StockUnit);
                }
                reader.Close();
            }
            finally
            {
                ReleaseConnection(conn);
            }
            // Returns an empty list when nothing matches.
            return oStockUnits;
        }

        /// <summary>
        /// Returns a list of StockUnitIDAndNumbers for a given StockUnitLevel, ClientID, BrandID
        /// </summary>
        /// <param name="SKULevel"></param>
        /// <param name="BrandIDs"></param>
        /// <param name="ClientID"></param>
        /// <param name="ParentClientSKUs"></param>
        /// <param name="ChildClientSKUs"></param>
        /// <returns></returns>
        public List<StockUnitIDAndNumber> GetStockUnitIDsSKUNumbers(int SKULevel, int[] BrandIDs, Guid ClientID, bool ParentClientSKUs, bool ChildClientSKUs, string SKUNumber, string LineDescription)
        {
            // Returns ID, SKU number and brand display name for undeleted units of one level that
            // are not hidden in SKU management.
            SqlConnection conn = GetConnection();
            List<StockUnitIDAndNumber> lsSKUNumbers = new List<StockUnitIDAndNumber>();
            try
            {
                StringBuilder cmdText1a = new StringBuilder();
                cmdText1a.Append("SELECT StockUnits.ID, StockUnits.SKUNumber, Brands.DisplayName "
                    + "FROM StockUnits LEFT JOIN Brands ON StockUnits.BrandID = Brands.BrandID "
                    + "WHERE StockUnitLevel = " + SKULevel.ToString() + " ");
                cmdText1a.Append(" AND (Deleted = 0 OR Deleted IS NULL)");
                cmdText1a.Append(" AND (HideInSKUManagement IS NULL OR HideInSKUManagement = 0) ");
                if (m_lsAllowedBrandIDs != null && m_lsAllowedBrandIDs.Count > 0)
                {
                    // When both the allowed list and BrandIDs are present, both IN filters apply,
                    // so a unit must be in each.
                    cmdText1a.Append(" AND StockUnits.BrandID ").Append(SQLHelper.BuildInStatement(m_lsAllowedBrandIDs));
                }
                if (BrandIDs != null && BrandIDs.Length > 0)
                {
                    cmdText1a.Append(" AND StockUnits.BrandID ").Append(SQLHelper.BuildInStatement(BrandIDs.ToList()));
                }
                // With a client, units may belong to it or its vendor clients. ChildClientSKUs
                // adds units of clients listed as its children in ClientsToClients, and
                // ParentClientSKUs those of its parents.
                if (ClientID != Guid.Empty)
                {
                    List<Guid> lsClients = new List<Guid>();
                    lsClients.Add(ClientID);
                    lsClients.AddRange(MapLocalClientIDsToVendorClientIDs(lsClients, conn));
                    string sClientInClause = SQLHelper.BuildInStatement(lsClients);
                    cmdText1a.Append(" AND (ClientID " + sClientInClause);
                    if (ChildClientSKUs)
                    {
                        // The same IN clause is reused inside each subquery, so vendor IDs widen
                        // the parent and child lookups too.
                        cmdText1a.Append(" OR ClientID IN (SELECT ChildClientID FROM ClientsToClients WHERE ClientID " + sClientInClause + ")");
                    }
                    if (ParentClientSKUs)
                    {
                        cmdText1a.Append(" OR ClientID IN (SELECT ClientID FROM ClientsToClients WHERE ChildClientID " + sClientInClause + ")");
                    }
                    cmdText1a.Append(")");
                }
                // The search text goes through MakeSQLStatementSafeQuotesAllowed and
                // MakeSQLStatementForWildCardSearch and is placed inside quotes. The description
                // text is tested against both description columns.
                if (SKUNumber != null && SKUNumber.Length > 0)
                {
                    cmdText1a.Append("AND SKUNumber like '" + SQLHelper.MakeSQLStatementForWildCardSearch(SQLHelper.MakeSQLStatementSafeQuotesAllowed(SKUNumber)) + "' ");
                }
                if (LineDescription != null && LineDescription.Length > 0)
                {
                    cmdText1a.Append("AND (OriginalDescription like '" + SQLHelper.MakeSQLStatementForWildCardSearch(SQLHelper.MakeSQLStatementSafeQuotesAllowed(LineDescription)) + "' ");
                    cmdText1a.Append("OR OverrideDescription like '" + SQLHelper.MakeSQLStatementForWildCardSearch(SQLHelper.MakeSQLStatementSafeQuotesAllowed(LineDescription)) + "') ");
                }

                SqlDataReader reader = new SqlCommand(cmdText1a.ToString(), conn).ExecuteReader();
                while (reader.Read())
                {
                    // Rows lacking an ID or SKU number are dropped; a missing brand name becomes
                    // an empty string.
                    if (reader["ID"] != DBNull.Value && reader["SKUNumber"] != DBNull.Value)
                    {
                        StockUnitIDAndNumber StockUnit = new StockUnitIDAndNumber
                        {
                            SKUID = (int)reader["ID"],
                            SKUNumber = (string)reader["SKUNumber"],
                            BrandDisplayName = reader["DisplayName"] != DBNull.Value ? reader["DisplayName"].ToString() : string.Empty
                        };

                        lsSKUNumbers.Add(StockUnit);
                    }
                }
                reader.Close();
            }
            finally
            {
                ReleaseConnection(conn);
            }
            return lsSKUNumbers;
        }

        /// <summary>
        /// Saves a new stock unit
        /// </summary>
        /// <param name="oSU"></param>
        /// <returns></returns>
        public int SaveNewStockUnit(StockUnit oSU)
        {
            // Inserts the unit and returns the new ID read from SCOPE_IDENTITY, or -1 when no
            // numeric ID comes back.
            SqlConnection conn = GetConnection();
            object objSKUID = null;

            try
            {
				StringBuilder cmdText1 = new StringBuilder();
				cmdText1.Append("INSERT INTO StockUnits (MigrationID,SKUNumber,ClientID,StockUnitLevel,ConfiguratorType,BrandID,Token,OriginalDescription,OverrideDescription,UnitConfigurationComp,UnitConfigHashCode,UnitConfigHashCodeCheckDigit,Notes,ReferenceDrawing,LastModified,EffectiveFrom,EffectiveTo,StockUnitStatus,HideInSKUManagement,HideInSKUConfigurator)");
				cmdText1.Append(" VALUES (@pMigrationID,@pSKUNumber,@pClientID,@pStockUnitLevel,@pConfiguratorType,@pBrandID,@pToken,@pOriginalDescription,@pOverrideDescription,@pUnitConfigurationComp,@pUnitConfigHashCode,@pUnitConfigHashCodeCheckDigit,@pNotes,@pReferenceDrawing,@pLastModified,@pEffectiveFrom,@pEffectiveTo,@pStockUnitStatus,@pHideInSKUManagement,@pHideInSKUConfigurator)");
				// SCOPE_IDENTITY returns a numeric value, which ADO.NET delivers as decimal; that
				// is why the result is tested with "is decimal" below.
				cmdText1.Append(";SELECT NEWID = SCOPE_IDENTITY()");
				SqlCommand cmd1 = new SqlCommand(cmdText1.ToString(), conn);
				SqlParameter oParam = new SqlParameter("pMigrationID", oSU.MigrationID);
				cmd1.Parameters.Add(oParam);
				oParam = new SqlParameter("pSKUNumber", oSU.SKUNumber);
				cmd1.Parameters.Add(oParam);
				oParam = new SqlParameter("pClientID", oSU.ClientID);
				cmd1.Parameters.Add(oParam);
				oParam = new SqlParameter("pStockUnitLevel", oSU.StockUnitLevel);
				cmd1.Parameters.Add(oParam);
				oParam = new SqlParameter("pConfiguratorType", oSU.ConfiguratorType);
				cmd1.Parameters.Add(oParam);
                oParam = new SqlParameter("pBrandID", oSU.BrandID);
                cmd1.Parameters.Add(oParam);
                // A null Token is stored as NULL.
                if (oSU.Token != null)
                {
                    oParam = new SqlParameter("pToken", oSU.Token);
                    cmd1.Parameters.Add(oParam);
                }
                else
                {
                    oParam = new SqlParameter("pToken", DBNull.Value);
                    cmd1.Parameters.Add(oParam);
                }
                oParam = new SqlParameter("pOriginalDescription", oSU.OriginalDescription);
				cmd1.Parameters.Add(oParam);

                if (oSU.OverrideDescription == null)
                {
                    // A null override description becomes an empty string on the caller's object
                    // itself.
                    oSU.OverrideDescription = string.Empty;
                }
                //Enforce 512 character max for override description when saving new stock unit
                if (!string.IsNullOrEmpty(oSU.OverrideDescription.Trim()))
                {
                    // Whitespace-only text is stored as NULL. Other text is kept untrimmed and cut
                    // to its first 512 characters, so 600 characters are saved as 512.
                    var maxDescriptionLength = 512;
                    var resultDescription = oSU.OverrideDescription;

                    if(oSU.OverrideDescription.Length > maxDescriptionLength)
                    {
                        resultDescription = resultDescription.Substring(0, maxDescriptionLength);               
                    }

                    oParam = new SqlParameter("pOverrideDescription", resultDescription);
                    cmd1.Parameters.Add(oParam);
                }
                else
                {
                    oParam = new SqlParameter("pOverrideDescription", DBNull.Value);
                    cmd1.Parameters.Add(oParam);
                }
				if (oSU.UnitConfigurationComp != null)
				{
					oParam = new SqlParameter("pUnitConfigurationComp", oSU.UnitConfigurationComp);
					cmd1.Parameters.Add(oParam);
				}
				else
				{
					oParam = new SqlParameter("pUnitConfigurationComp", DBNull.Value);
					// A DBNull value carries no type of its own, so SqlDbType.Image is set
					// explicitly for the binary column.
					oParam.SqlDbType = SqlDbType.Image;
					cmd1.Parameters.Add(oParam);
				}
				if (oSU.UnitConfigHashCode != null)
				{
					oParam = new SqlParameter("pUnitConfigHashCode", oSU.UnitConfigHashCode);
					cmd1.Parameters.Add(oParam);
				}
				else
				{
					oParam = new SqlParameter("pUnitConfigHashCode", DBNull.Value);
					cmd1.Parameters.Add(oParam);
				}
				oParam = new SqlParameter("pUnitConfigHashCodeCheckDigit", oSU.UnitConfigHashCodeCheckDigit);
				cmd1.Parameters.Add(oParam);
				oParam = new SqlParameter("pNotes", oSU.Notes);
				cmd1.Parameters.Add(oParam);
				oParam = new SqlParameter("pReferenceDrawing", oSU.ReferenceDrawing);
				cmd1.Parameters.Add(oParam);
				// LastModified comes from the clock of the machine running this code, not from the
				// database's GetDate().
				oParam = new SqlParameter("pLastModified", DateTime.Now);
				cmd1.Parameters.Add(oParam);
				// DateTime.MinValue marks an unset date and is stored as NULL.
				if (oSU.EffectiveFrom != DateTime.MinValue)
				{
					oParam = new SqlParameter("pEffectiveFrom", oSU.EffectiveFrom);
					cmd1.Parameters.Add(oParam);
				}
				else
				{
					oParam = new SqlParameter("pEffectiveFrom", DBNull.Value);
					cmd1.Parameters.Add(oParam);
				}
				if (oSU.EffectiveTo != DateTime.MinValue)
				{
					oParam = new SqlParameter("pEffectiveTo", oSU.EffectiveTo);
					cmd1.Parameters.Add(oParam);
				}
				else
				{
					oParam = new SqlParameter("pEffectiveTo", DBNull.Value);
					cmd1.Parameters.Add(oParam);
                }
                // The status is stored as its byte value.
                cmd1.Parameters.AddWithValue("@pStockUnitStatus", (byte)oSU.Status);
                // The two hide flags are set only on insert; SaveExistingStockUnit does not write
                // them.
                cmd1.Parameters.AddWithValue("@pHideInSKUManagement", oSU.HideInSKUManagement);
                cmd1.Parameters.AddWithValue("@pHideInSKUConfigurator", oSU.HideInSKUConfigurator);
				objSKUID = cmd1.ExecuteScalar();
            }
            finally
            {
                ReleaseConnection(conn);
            }

			// Any other result, such as null, gives -1.
			if (objSKUID != null && objSKUID is decimal)
			{
				return Convert.ToInt32(objSKUID);
			}

			return -1;
        }

        /// <summary>
        /// Overwrites the stored unit's columns from oSU by ID, using the same NULL, 512-character
        /// and MinValue rules as SaveNewStockUnit. The hide flags are not part of this update, so
        /// they keep their stored values. Returns oSU.SKUID whether or not a row matched.
        /// </summary>
        public int SaveExistingStockUnit(StockUnit oSU)
        {

            SqlConnection conn = GetConnection();
            try
            {
                StringBuilder cmdText1 = new StringBuilder();
                cmdText1.Append("Update StockUnits SET MigrationID = @pMigrationID,SKUNumber = @pSKUNumber,ClientID = @pClientID,StockUnitLevel = @pStockUnitLevel,ConfiguratorType = @pConfiguratorType,BrandID = @pBrandID,Token = @pToken,OriginalDescription = @pOriginalDescription,OverrideDescription = @pOverrideDescription,UnitConfigurationComp = @pUnitConfigurationComp,UnitConfigHashCode = @pUnitConfigHashCode,UnitConfigHashCodeCheckDigit = @pUnitConfigHashCodeCheckDigit,Notes = @pNotes,ReferenceDrawing = @pReferenceDrawing,LastModified = @pLastModified,EffectiveFrom = @pEffectiveFrom,EffectiveTo = @pEffectiveTo,StockUnitStatus = @pStockUnitStatus");
                cmdText1.Append(" WHERE ID = @pSKUID");
                SqlCommand cmd1 = new SqlCommand(cmdText1.ToString(), conn);
                SqlParameter oParam = new SqlParameter("pMigrationID", oSU.MigrationID);
                cmd1.Parameters.Add(oParam);
                oParam = new SqlParameter("pSKUNumber", oSU.SKUNumber);
                cmd1.Parameters.Add(oParam);
                oParam = new SqlParameter("pClientID", oSU.ClientID);
                cmd1.Parameters.Add(oParam);
                oParam = new SqlParameter("pStockUnitLevel", oSU.StockUnitLevel);
                cmd1.Parameters.Add(oParam);
                oParam = new SqlParameter("pConfiguratorType", oSU.ConfiguratorType);
                cmd1.Parameters.Add(oParam);
                oParam = new SqlParameter("pBrandID", oSU.BrandID);
                cmd1.Parameters.Add(oParam);
                if (oSU.Token != null)
                {
                    oParam = new SqlParameter("pToken", oSU.Token);
                    cmd1.Parameters.Add(oParam);
                }
                else
                {
                    oParam = new SqlParameter("pToken", DBNull.Value);
                    cmd1.Parameters.Add(oParam);
                }
                oParam = new SqlParameter("pOriginalDescription", oSU.OriginalDescription);
                cmd1.Parameters.Add(oParam);

                if (oSU.OverrideDescription == null)
                {
                    // A null override description becomes an empty string on the caller's object.
                    oSU.OverrideDescription = string.Empty;
                }
                //Enforce 512 character max for override description
                if (!string.IsNullOrEmpty(oSU.OverrideDescription.Trim()))
                {
                    // Whitespace-only text is stored as NULL; longer text is cut to 512
                    // characters.
                    var maxDescriptionLength = 512;
                    var resultDescription = oSU.OverrideDescription;

                    if (oSU.OverrideDescription.Length > maxDescriptionLength)
                    {
                        resultDescription = resultDescription.Substring(0, maxDescriptionLength);
                    }

                    oParam = new SqlParameter("pOverrideDescription", resultDescription);
                    cmd1.Parameters.Add(oParam);
                }
                else
                {
                    oParam = new SqlParameter("pOverrideDescription", DBNull.Value);
                    cmd1.Parameters.Add(oParam);
                }
                if (oSU.UnitConfigurationComp != null)
                {
                    oParam = new SqlParameter("pUnitConfigurationComp", oSU.UnitConfigurationComp);
                    cmd1.Parameters.Add(oParam);
                }
                else
                {
                    oParam = new SqlParameter("pUnitConfigurationComp", DBNull.Value);
                    // The type must be given for a DBNull binary value.
                    oParam.SqlDbType = SqlDbType.Image;
                    cmd1.Parameters.Add(oParam);
                }
                if (oSU.UnitConfigHashCode != null)
                {
                    oParam = new SqlParameter("pUnitConfigHashCode", oSU.UnitConfigHashCode);
                    cmd1.Parameters.Add(oParam);
                }
                else
                {
                    oParam = new SqlParameter("pUnitConfigHashCode", DBNull.Value);
                    cmd1.Parameters.Add(oParam);
                }
                oParam = new SqlParameter("pUnitConfigHashCodeCheckDigit", oSU.UnitConfigHashCodeCheckDigit);
                cmd1.Parameters.Add(oParam);
                oParam = new SqlParameter("pNotes", oSU.Notes);
                cmd1.Parameters.Add(oParam);
                oParam = new SqlParameter("pReferenceDrawing", oSU.ReferenceDrawing);
                cmd1.Parameters.Add(oParam);
                // LastModified comes from this machine's clock.
                oParam = new SqlParameter("pLastModified", DateTime.Now);
                cmd1.Parameters.Add(oParam);
                if (oSU.EffectiveFrom != DateTime.MinValue)
                {
                    oParam = new SqlParameter("pEffectiveFrom", oSU.EffectiveFrom);
                    cmd1.Parameters.Add(oParam);
                }
                else
                {
                    oParam = new SqlParameter("pEffectiveFrom", DBNull.Value);
                    cmd1.Parameters.Add(oParam);
                }
                if (oSU.EffectiveTo != DateTime.MinValue)
                {
                    oParam = new SqlParameter("pEffectiveTo", oSU.EffectiveTo);
                    cmd1.Parameters.Add(oParam);
                }
                else
                {
                    oParam = new SqlParameter("pEffectiveTo", DBNull.Value);
                    cmd1.Parameters.Add(oParam);
                }
                oParam = new SqlParameter("pSKUID", oSU.SKUID);
                cmd1.Parameters.Add(oParam);
                // The status is written as its byte value.
                cmd1.Parameters.AddWithValue("@pStockUnitStatus", (byte)oSU.Status);
                cmd1.ExecuteNonQuery();
            }
            finally
            {
                ReleaseConnection(conn);
            }


            return oSU.SKUID;
        }

        /// <summary>
        /// Delegates to the dbo.SaveStockUnitClientOverride procedure. The status is passed as its
        /// enum value through AddWithValue.
        /// </summary>
        public void SaveStockUnitClientOverride(int SKUID, Guid childClientID, StockUnitStatuses status)
        {
            using (var conn = GetConnection())
            using (SqlCommand cmd = new SqlCommand("dbo.SaveStockUnitClientOverride", conn))
            {
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Parameters.AddWithValue("@SKUID", SKUID);
                cmd.Parameters.AddWithValue("@ChildClientID", childClientID);
                cmd.Parameters.AddWithValue("@StockUnitClientOverrideStatus", status);
                cmd.ExecuteNonQuery();    
            }
        }

        /// <summary>
        /// Updates only the column groups whose flags are set and always refreshes LastModified
        /// with the database's GetDate(). Token is saved together with the unit configuration.
        /// </summary>
        public void SavePKUpdates(StockUnit oSU, bool SaveUnitConfiguration, bool SaveStandardDescription, bool SaveOverrideDescription)
        {
            SqlConnection conn = GetConnection();
            try
            {
                StringBuilder cmdText1 = new StringBuilder();
                // With every flag false, only LastModified changes.
                cmdText1.Append("Update StockUnits SET LastModified=GetDate()");
                if (SaveStandardDescription)
                {
                    cmdText1.Append(",OriginalDescription = @pOriginalDescription");
                }
                if (SaveOverrideDescription)
                {
                    cmdText1.Append(",OverrideDescription = @pOverrideDescription");
                }
                if (SaveUnitConfiguration)
                {
                    cmdText1.Append(",Token= @pToken,UnitConfigurationComp = @pUnitConfigurationComp,UnitConfigHashCode = @pUnitConfigHashCode,UnitConfigHashCodeCheckDigit = @pUnitConfigHashCodeCheckDigit");
                }
                cmdText1.Append(" WHERE ID = @pSKUID");
                SqlCommand cmd1 = new SqlCommand(cmdText1.ToString(), conn);
                // Each parameter is added only when its flag put the matching column into the
                // text.
                SqlParameter oParam;
                if (SaveUnitConfiguration)
                {
                    if (oSU.Token != null)
                    {
                        oParam = new SqlParameter("pToken", oSU.Token);
                        cmd1.Parameters.Add(oParam);
                    }
                    else
                    {
                        oParam = new SqlParameter("pToken", DBNull.Value);
                        cmd1.Parameters.Add(oParam);
                    }
                }
                if (SaveStandardDescription)
                {
                    // A null standard description is saved as an empty string, not NULL.
                    string sDesc = oSU.OriginalDescription == null ? string.Empty : oSU.OriginalDescription;
                    oParam = new SqlParameter("pOriginalDescription", sDesc);
                    cmd1.Parameters.Add(oParam);
                }

                if (SaveOverrideDescription)
                {
                    // The override description follows the same null, whitespace and 512-character
                    // rules as the other save methods.
                    if (oSU.OverrideDescription == null)
                    {
                        oSU.OverrideDescription = string.Empty;
                    }
                    //Enforce 512 character max for override description
                    if (!String.IsNullOrEmpty(oSU.OverrideDescription.Trim()))
                    {
                        var maxDescriptionLength = 512;
                        var resultDescription = oSU.OverrideDescription;

                        if (oSU.OverrideDescription.Length > maxDescriptionLength)
                        {
                            resultDescription = resultDescription.Substring(0, maxDescriptionLength);
                        }

                        oParam = new SqlParameter("pOverrideDescription", resultDescription);
                        cmd1.Parameters.Add(oParam);
                    }
                    else
                    {
                        oParam = new SqlParameter("pOverrideDescription", DBNull.Value);
                        cmd1.Parameters.Add(oParam);
                    }
                }

                if (SaveUnitConfiguration)
                {
                    if (oSU.UnitConfigurationComp != null)
                    {
                        oParam = new SqlParameter("pUnitConfigurationComp", oSU.UnitConfigurationComp);
                        cmd1.Parameters.Add(oParam);
                    }
                    else
                    {
                        oParam = new SqlParameter("pUnitConfigurationComp", DBNull.Value);
                        oParam.SqlDbType = SqlDbType.Image;
                        cmd1.Parameters.Add(oParam);
                    }
                    if (oSU.UnitConfigHashCode != null)
                    {
                        oParam = new SqlParameter("pUnitConfigHashCode", oSU.UnitConfigHashCode);
                        cmd1.Parameters.Add(oParam);
                    }
                    else
                    {
                        oParam = new SqlParameter("pUnitConfigHashCode", DBNull.Value);
                        cmd1.Parameters.Add(oParam);
                    }
                    oParam = new SqlParameter("pUnitConfigHashCodeCheckDigit", oSU.UnitConfigHashCodeCheckDigit);
                    cmd1.Parameters.Add(oParam);
                }
                // The unit ID is always needed for the WHERE clause.
                oParam = new SqlParameter("pSKUID", oSU.SKUID);
                cmd1.Parameters.Add(oParam);
                cmd1.ExecuteNonQuery();
            }
            finally
            {
                ReleaseConnection(conn);
            }
        }


        /// <summary>
        /// Loads the unit's undeleted hash codes. GetString and GetInt32 require HashCode and
        /// Checksum to be non-NULL in every such row.
        /// </summary>
        public StockUnitHashCodeList GetHashCodes(int SKUID)
        {

            StockUnitHashCodeList HashCodes = new StockUnitHashCodeList(2);
            SqlConnection conn = GetConnection();
            try
            {
                //Load Hash Codes
                SqlCommand cmd = new SqlCommand("select HashingMethod, HashCode, Checksum from StockUnitHashes where (Deleted is null or Deleted = 0) and SKUID = " + SKUID.ToString(), conn);
                SqlDataReader reader = cmd.ExecuteReader();
                while (reader.Read())
                {
                    // The hash method goes through Convert.ToInt32 before the cast, since
                    // SaveHashCodes stores it as a byte.
                    StockUnitHashCode Hash = new StockUnitHashCode()
                    {
                        HashMethod = (StockUnitHashMethods)Convert.ToInt32(reader[0]),
                        HashCode = reader.GetString(1),
                        Checksum = reader.GetInt32(2)
                    };

                    HashCodes.Add(Hash);
                }
                reader.Close();
            }
            finally
            {
                ReleaseConnection(conn);
            }

            return HashCodes;
        }

        /// <summary>
        /// Replaces the unit's hash codes by position. Existing undeleted rows are reused in the
        /// order the query returns them; extra rows are soft-deleted and missing ones inserted.
        /// </summary>
        public void SaveHashCodes(int SKUID, StockUnitHashCodeList HashCodes)
        {
            SqlConnection conn = GetConnection();
            try
            {
                //Load IDs
                List<int> ids = new List<int>(4);
                SqlCommand cmd = new SqlCommand("select ID from StockUnitHashes where (Deleted is null or Deleted = 0) and SKUID = " + SKUID.ToString(), conn);
                SqlDataReader reader = cmd.ExecuteReader();
                while (reader.Read())
                {
                    ids.Add(reader.GetInt32(0));
                }
                reader.Close();

                //Delete any remaining
                if (ids.Count > HashCodes.Count)
                {
                    // Example: existing IDs [10, 11, 12] and one new code mark 11 and 12 as
                    // deleted, and 10 is then updated. The first ID goes in before the loop so
                    // commas fall only between IDs.
                    StringBuilder strDel = new StringBuilder("update StockUnitHashes set Deleted = 1, LastModified = GetDate() where ID in (");
                    int i = HashCodes.Count;
                    strDel.Append(ids[i].ToString());
                    for (i = HashCodes.Count + 1; i < ids.Count; i++)
                    {
                        strDel.Append(",");
                        strDel.Append(ids[i].ToString());
                    }
                    strDel.Append(")");
                    new SqlCommand(strDel.ToString(), conn).ExecuteNonQuery();
                }

                //Insert/Update
                for (int i = 0; i < HashCodes.Count; i++)
                {
                    StockUnitHashCode H = HashCodes[i];

                    SqlCommand cmdHC;
                    // Indexes below the existing count update rows in place; the rest insert.
                    // Example: existing [10] and three codes update 10 and insert two rows.
                    if (i < ids.Count)
                    {
                        //Update
                        cmdHC = new SqlCommand("update StockUnitHashes set HashingMethod = @pHashingMethod, HashCode = @pHashCode, Checksum = @pChecksum, LastModified = GetDate() where ID = @pID", conn);
                        cmdHC.Parameters.AddWithValue("pID", ids[i]);
                    }
                    else
                    {
                        //Insert
                        cmdHC = new SqlCommand("insert into StockUnitHashes (SKUID, HashingMethod, HashCode, Checksum, LastModified) values (@pSKUID, @pHashingMethod, @pHashCode, @pChecksum, GetDate())", conn);
                        cmdHC.Parameters.AddWithValue("pSKUID", SKUID);
                    }

                    // The hash method is stored as a byte.
                    cmdHC.Parameters.AddWithValue("pHashingMethod", (byte)H.HashMethod);
                    cmdHC.Parameters.AddWithValue("pHashCode", H.HashCode);
                    cmdHC.Parameters.AddWithValue("pChecksum", H.Checksum);
                    cmdHC.ExecuteNonQuery();
                }
            }
            finally
            {
                ReleaseConnection(conn);
            }
        }


        public StockUnitPriceList GetStockUnitPricing(int SKUID, int BrandID)
        {
            // Loads every undeleted price of the unit, for any client and any date, with its mod
            // actions.
            return GetStockUnitPricing(SKUID, BrandID, true, Guid.Empty, true, DateTime.MinValue, false);
        }


        /// <summary>
        /// Saves a list of stock unit prices.
        /// </summary>
        /// <param name="lSUPs"></param>
        /// <param name="LineSKUID"></param>
        /// <returns></returns>
        public bool SaveStockUnitPricing(StockUnitPriceList lSUPs, int LineSKUID)
        {
            //Create Save String
            SqlConnection conn = GetConnection();
            // Holds the IDs of prices that remain after this save: new, unchanged and updated
            // ones. Every price of LineSKUID not in this list is soft-deleted afterwards.
            List<int> Ids = new List<int>();
            try
            {
                foreach (StockUnitPrice SUP in lSUPs)
                {
                    // A negative ID marks a new price. Its new ID is written back into SUP, so the
                    // mod actions saved later link to it.
                    if (SUP.ID < 0)
                    {
                        //Insert
                        StringBuilder cmdText1 = new StringBuilder();
                        cmdText1.Append("INSERT INTO StockUnitPricing (SKUID,ChildClientID,EffectiveFrom,EffectiveTo,OverrideDealerPrice,LastModified)");
                        cmdText1.Append(" VALUES (@pSKUID,@pChildClientID,@pEffectiveFrom,@pEffectiveTo,@pOverrideDealerPrice,GetDate())");
                        cmdText1.Append(";SELECT NEWID = SCOPE_IDENTITY()");
                        SqlCommand cmd1 = new SqlCommand(cmdText1.ToString(), conn);

                        SqlParameter oParam = new SqlParameter("pSKUID", LineSKUID);
                        cmd1.Parameters.Add(oParam);
                        // The empty GUID is stored as NULL, meaning the price applies to every
                        // client.
                        if (SUP.ChildClientID == Guid.Empty)
                        {
                            oParam = new SqlParameter("pChildClientID", DBNull.Value);
                            cmd1.Parameters.Add(oParam);
                        }
                        else
                        {
                            oParam = new SqlParameter("pChildClientID", SUP.ChildClientID);
                            cmd1.Parameters.Add(oParam);
                        }
                        // Dates no later than DateTime.MinValue are stored as NULL.
                        if (SUP.EffectiveFrom > DateTime.MinValue)
                        {
                            oParam = new SqlParameter("pEffectiveFrom", SUP.EffectiveFrom);
                            cmd1.Parameters.Add(oParam);
                        }
                        else
                        {
                            oParam = new SqlParameter("pEffectiveFrom", DBNull.Value);
                            cmd1.Parameters.Add(oParam);
                        }
                        if (SUP.EffectiveTo > DateTime.MinValue)
                        {
                            oParam = new SqlParameter("pEffectiveTo", SUP.EffectiveTo);
                            cmd1.Parameters.Add(oParam);
                        }
                        else
                        {
                            oParam = new SqlParameter("pEffectiveTo", DBNull.Value);
                            cmd1.Parameters.Add(oParam);
                        }
                        oParam = new SqlParameter("pOverrideDealerPrice", SUP.OverrideDealerPrice);
                        cmd1.Parameters.Add(oParam);

                        object objPriceID = cmd1.ExecuteScalar();
                        // If no ID comes back, the price keeps its negative ID and is missing from
                        // the kept list.
                        if (objPriceID != null)
                        {
                            SUP.ID = Convert.ToInt32(objPriceID);
                            Ids.Add(SUP.ID);
                        }
                    }
                    else if (SUP.Dirty == false)
                    {
                        // An existing price that is not dirty is kept without a write.
                        Ids.Add(SUP.ID);
                        continue;
                    }
                    else
                    {
                        //Update
                        StringBuilder cmdText2 = new StringBuilder();
                        // The update also sets SKUID to LineSKUID, so the row belongs to this unit
                        // afterwards.
                        cmdText2.Append("Update StockUnitPricing SET SKUID = @pSKUID,ChildClientID = @pChildClientID,EffectiveFrom = @pEffectiveFrom,EffectiveTo = @pEffectiveTo,OverrideDealerPrice = @pOverrideDealerPrice,LastModified = GetDate()");
                        cmdText2.Append(" WHERE ID = @pID");
                        SqlCommand cmd1 = new SqlCommand(cmdText2.ToString(), conn);

                        SqlParameter oParam = new SqlParameter("pSKUID", LineSKUID);
                        cmd1.Parameters.Add(oParam);
                        if (SUP.ChildClientID == Guid.Empty)
                        {
                            oParam = new SqlParameter("pChildClientID", DBNull.Value);
                            cmd1.Parameters.Add(oParam);
                        }
                        else
                        {
                            oParam = new SqlParameter("pChildClientID", SUP.ChildClientID);
                            cmd1.Parameters.Add(oParam);
                        }
                        if (SUP.EffectiveFrom > DateTime.MinValue)
                        {
                            oParam = new SqlParameter("pEffectiveFrom", SUP.EffectiveFrom);
                            cmd1.Parameters.Add(oParam);
                        }
                        else
                        {
                            oParam = new SqlParameter("pEffectiveFrom", DBNull.Value);
                            cmd1.Parameters.Add(oParam);
                        }
                        if (SUP.EffectiveTo > DateTime.MinValue)
                        {
                            oParam = new SqlParameter("pEffectiveTo", SUP.EffectiveTo);
                            cmd1.Parameters.Add(oParam);
                        }
                        else
                        {
                            oParam = new SqlParameter("pEffectiveTo", DBNull.Value);
                            cmd1.Parameters.Add(oParam);
                        }
                        oParam = new SqlParameter("pOverrideDealerPrice", SUP.OverrideDealerPrice);
                        cmd1.Parameters.Add(oParam);
                        oParam = new SqlParameter("pID", SUP.ID);
                        cmd1.Parameters.Add(oParam);
                        cmd1.ExecuteNonQuery();
                        Ids.Add(SUP.ID);
                    }
                }

                //Delete Any Not In List

                StringBuilder cmdText3 = new StringBuilder();
                string sSKULinePriceIDs = "";
                foreach (int nSKULinePriceID in Ids)
                {
                    if (sSKULinePriceIDs.Length > 0)
                    {
                        sSKULinePriceIDs += ",";
                    }
                    sSKULinePriceIDs += nSKULinePriceID.ToString();
                }

                cmdText3.Append("UPDATE StockUnitPricing");
                cmdText3.Append(" SET Deleted = 1, LastModified = GetDate()");
                // With no kept IDs, every remaining price of the unit is soft-deleted. Example:
                // kept IDs 5 and 8 give "ID NOT IN (5,8)".
                if (sSKULinePriceIDs.Length > 0)
                {
                    cmdText3.Append(" WHERE SKUID = @pSKUID AND ID NOT IN (" + sSKULinePriceIDs + ")");
                }
                else
                {
                    cmdText3.Append(" WHERE SKUID = @pSKUID");
                }
                cmdText3.Append(" AND (Deleted IS NULL OR Deleted = 0)");
                SqlCommand cmd3 = new SqlCommand(cmdText3.ToString(), conn);
                SqlParameter oParam3 = new SqlParameter("pSKUID", LineSKUID);
                cmd3.Parameters.Add(oParam3);
                cmd3.ExecuteNonQuery();

                //Delete stock unit price mod actions that reference deleted prices
                StringBuilder cmdText4 = new StringBuilder();
                // Mod actions of every deleted price of this unit are soft-deleted too, including
                // prices deleted in earlier saves.
                cmdText4.Append("UPDATE StockUnitPriceModActions");
                cmdText4.Append(" SET Deleted = 1, LastModified = GetDate()");
                cmdText4.Append(" WHERE (Deleted IS NULL OR Deleted = 0)");
                cmdText4.Append(" AND StockUnitPricingID IN (");
                cmdText4.Append("SELECT sup.ID FROM StockUnitPricing sup");
                cmdText4.Append(" WHERE sup.SKUID = @pSKUID");
                cmdText4.Append(" AND sup.Deleted = 1");
                cmdText4.Append(")");
                SqlCommand cmd4 = new SqlCommand(cmdText4.ToString(), conn);
                cmd4.Parameters.AddWithValue("pSKUID", LineSKUID);
                cmd4.ExecuteNonQuery();

                //Save Price Mods
                foreach (StockUnitPrice SUP in lSUPs)
                {
					// Runs after the deletes, with each price's ID now set, so new actions point
					// at the right pricing row.
					SaveStockUnitPMAs(SUP.PriceModActions, LineSKUID, SUP.ID, conn);
                }
            }
            finally
            {
                ReleaseConnection(conn);
            }
            // Returns true on every completed run; failures surface as exceptions.
            return true;
        }
    
        /// <summary>
        /// Saves a list of stock unit price modification actions.
        /// </summary>
        /// <param name="lPMAs"></param>
        /// <param name="LineSKUID"></param>
        /// <param name="StockUnitPricingID"></param>
        /// <param name="oConn"></param>
		private void SaveStockUnitPMAs(StockUnitPriceModActionList lPMAs, int LineSKUID, int StockUnitPricingID, SqlConnection oConn)
		{
			// Same pattern as the prices. Negative IDs insert and receive their new ID, dirty ones
			// update, clean ones are only kept, and every undeleted action of this price that was
			// not kept is soft-deleted.
			List<int> Ids = new List<int>();
			foreach (StockUnitPriceModAction PMA in lPMAs)
			{
				bool bInsert = PMA.ID < 0;
				if (!bInsert && PMA.Dirty == false)
				{
					Ids.Add(PMA.ID);
					continue;
				}

				SqlCommand cmd1;
				if (bInsert)
				{
					StringBuilder cmdText1 = new StringBuilder();
					cmdText1.Append("INSERT INTO StockUnitPriceModActions (StockUnitPricingID,SKUID,LastModified,ModName,ModOrder,Action,ActionAmount)");
					cmdText1.Append(" VALUES (@pStockUnitPricingID,@pSKUID,GetDate(),@pModName,@pModOrder,@pAction,@pActionAmount)");
					cmdText1.Append(";SELECT NEWID = SCOPE_IDENTITY()");
					cmd1 = new SqlCommand(cmdText1.ToString(), oConn);

					cmd1.Parameters.AddWithValue("pStockUnitPricingID", StockUnitPricingID);
					// The unit ID is stored only on insert; an update leaves the action's unit
					// unchanged.
					cmd1.Parameters.AddWithValue("pSKUID", LineSKUID);
				}
				else
				{
					StringBuilder cmdText1 = new StringBuilder();
					cmdText1.Append("Update StockUnitPriceModActions SET LastModified = GetDate(), ModName = @pModName, ModOrder = @pModOrder, Action = @pAction, ActionAmount = @pActionAmount");
					cmdText1.Append(" WHERE ID = @pID");
					cmd1 = new SqlCommand(cmdText1.ToString(), oConn);

					cmd1.Parameters.AddWithValue("pID", PMA.ID);
				}

				// Name, order, action and amount are bound for both insert and update, with Action
				// as its int value.
				cmd1.Parameters.AddWithValue("pModName", PMA.ModName);
				cmd1.Parameters.AddWithValue("pModOrder", PMA.ModOrder);
				cmd1.Parameters.AddWithValue("pAction", (int)PMA.Action);
				cmd1.Parameters.AddWithValue("pActionAmount", PMA.ActionAmount);

				if (bInsert)
				{
					object objPMAID = cmd1.ExecuteScalar();
					if (objPMAID != null)
					{
						// The new ID joins the kept list below, which stops the final update from
						// deleting the action just inserted.
						PMA.ID = Convert.ToInt32(objPMAID);
					}
				}
				else
				{
					cmd1.ExecuteNonQuery();
				}
				Ids.Add(PMA.ID);
			}

			StringBuilder cmdText2 = new StringBuilder();
			string sIds = "";
			foreach (int nID in Ids)
			{
				if (sIds.Length > 0)
				{
					sIds += ",";
				}
				sIds += nID.ToString();
			}
			cmdText2.Append("UPDATE StockUnitPriceModActions");
			cmdText2.Append(" SET Deleted = 1, LastModified = GetDate()");
			cmdText2.Append(" WHERE StockUnitPricingID = @pStockUnitPricingID");
			cmdText2.Append(" AND (Deleted IS NULL OR Deleted = 0)");
			// With no kept IDs the NOT IN test is left out, so every undeleted action of the price
			// is soft-deleted.
			if (sIds.Length > 0)
			{
				cmdText2.Append(" AND ID NOT IN (" + sIds + ")");
			}
			SqlCommand cmd2 = new SqlCommand(cmdText2.ToString(), oConn);
			cmd2.Parameters.AddWithValue("pStockUnitPricingID", StockUnitPricingID);
			cmd2.ExecuteNonQuery();
		}

        /// <summary>
        /// Links ChildSKUID under ParentSKUID at LineNumber and returns the new link ID, or -1 when
        /// no decimal identity comes back.
        /// </summary>
        public int SaveNewStockUnitToStockUnitRelationship(int ParentSKUID, int ChildSKUID, int LineNumber)
        {

            SqlConnection conn = GetConnection();
			object objParentChildID = null;
            try
            {
                StringBuilder cmdText3 = new StringBuilder();
                cmdText3.Append("INSERT INTO StockUnitsToStockUnits (ParentSKUID,ChildSKUID,LineNumber,LastModified)");
                cmdText3.Append(" VALUES (@pParentSKUID,@pChildSKUID,@pLineNumber,@pLastModified)");
				cmdText3.Append(";SELECT NEWID = SCOPE_IDENTITY()");
                SqlCommand cmd3 = new SqlCommand(cmdText3.ToString(), conn);

                SqlParameter oParam = new SqlParameter("pParentSKUID", ParentSKUID);
                cmd3.Parameters.Add(oParam);
                oParam = new SqlParameter("pChildSKUID", ChildSKUID);
                cmd3.Parameters.Add(oParam);
                oParam = new SqlParameter("pLineNumber", LineNumber);
                cmd3.Parameters.Add(oParam);
                // LastModified comes from this machine's clock.
                oParam = new SqlParameter("pLastModified", DateTime.Now);
                cmd3.Parameters.Add(oParam);
				objParentChildID = cmd3.ExecuteScalar();
            }
            finally
            {
                ReleaseConnection(conn);
            }

			if (objParentChildID != null && objParentChildID is decimal)
			{
				return Convert.ToInt32(objParentChildID);
			}

			return -1;
        }

        /// <summary>
        /// Deletes a stock unit which is owned within another stock unit (such as motor).
        /// </summary>
        /// <param name="ParentSKUID"></param>
        /// <param name="ChildSKUID"></param>
        /// <returns></returns>
        public bool DeleteStockUnitToStockUnitRelationship(int ParentSKUID, int ChildSKUID)
        {

            // Soft-deletes every link between the pair and returns true when at least one row was
            // marked.
            SqlConnection conn = GetConnection();
            int iReturn = 1;
            try
            {
                StringBuilder cmdText3 = new StringBuilder();
                cmdText3.Append("UPDATE StockUnitsToStockUnits SET Deleted = 1,LastModified = @pLastModified WHERE ParentSKUID = @pParentSKUID AND ChildSKUID = @pChildSKUID");
                SqlCommand cmd3 = new SqlCommand(cmdText3.ToString(), conn);

                SqlParameter oParam = new SqlParameter("pParentSKUID", ParentSKUID);
                cmd3.Parameters.Add(oParam);
                oParam = new SqlParameter("pChildSKUID", ChildSKUID);
                cmd3.Parameters.Add(oParam);
                oParam = new SqlParameter("pLastModified", DateTime.Now);
                cmd3.Parameters.Add(oParam);
                iReturn = cmd3.ExecuteNonQuery();
            }
            finally
            {
                ReleaseConnection(conn);
            }
            return (iReturn > 0);
        }

        /// <summary>
        /// Returns a list of stock units owned in another stock unit (such as motors in a machine.)
        /// </summary>
        /// <param name="ParentSKU"></param>
        /// <returns></returns>
        public List<StockUnit> GetAssociatedLIStockUnitsForLIMUnit(int ParentSKU)
        {
            // Reads each child's full StockUnits row plus its line number and version. Unlike
            // FillStockUnitFromDataReader, it does not read Status and does set LineNumber.
            List<StockUnit> StockUnitPricing = new List<StockUnit>();
            SqlConnection conn = GetConnection();
            try
            {
                StringBuilder cmdTextClick = new StringBuilder();
                // StockUnits.* supplies the unit columns, and the two extra columns come from the
                // link and version tables.
                cmdTextClick.Append("SELECT StockUnits.*,StockUnitsToStockUnits.LineNumber,StockUnitVersions.Version");
                cmdTextClick.Append(" FROM StockUnitsToStockUnits INNER JOIN StockUnits ON StockUnitsToStockUnits.ChildSKUID = StockUnits.ID");
                cmdTextClick.Append(" INNER JOIN StockUnitVersions ON Stockunits.ID = StockUnitVersions.SKUID");
                cmdTextClick.Append(" WHERE StockUnitsToStockUnits.ParentSKUID = " + ParentSKU.ToString());
                cmdTextClick.Append(" AND (StockUnits.Deleted = 0 OR StockUnits.Deleted IS NULL)");
                cmdTextClick.Append(" AND (StockUnitsToStockUnits.Deleted = 0 OR StockUnitsToStockUnits.Deleted IS NULL)");

                SqlCommand cmdClick = new SqlCommand(cmdTextClick.ToString(), conn);

                SqlDataReader reader = cmdClick.ExecuteReader();
                while (reader.Read())
                {
                    var StockUnit = new StockUnit();

                    if (reader["ID"] != DBNull.Value)
                    {
                        StockUnit.SKUID = (int)reader["ID"];
                    }
                    if (reader["MigrationID"] != DBNull.Value)
                    {
                        StockUnit.MigrationID = (Guid)reader["MigrationID"];
                    }
                    if (reader["SKUNumber"] != DBNull.Value)
                    {
                        StockUnit.SKUNumber = (string)reader["SKUNumber"];
                    }
                    if (reader["ClientID"] != DBNull.Value)
                    {
                        StockUnit.ClientID = (Guid)reader["ClientID"];
                    }
                    if (reader["StockUnitLevel"] != DBNull.Value)
                    {
                        // StockUnitLevel is converted, so any numeric type works; the other ints
                        // are unboxed directly.
                        StockUnit.StockUnitLevel = Convert.ToInt32(reader["StockUnitLevel"]);
                    }
                    if (reader["ConfiguratorType"] != DBNull.Value)
                    {
                        StockUnit.ConfiguratorType = (int)reader["ConfiguratorType"];
                    }
                    if (reader["BrandID"] != DBNull.Value)
                    {
                        StockUnit.BrandID = (int)reader["BrandID"];
                    }
                    if (reader["Token"] != DBNull.Value)
                    {
                        StockUnit.Token = (string)reader["Token"];
                    }
                    if (reader["OriginalDescription"] != DBNull.Value)
                    {
                        StockUnit.OriginalDescription = (string)reader["OriginalDescription"];
                    }
                    if (reader["OverrideDescription"] != DBNull.Value)
                    {
                        StockUnit.OverrideDescription = (string)reader["OverrideDescription"];
                    }
                    if (reader["UnitConfigurationComp"] != DBNull.Value)
                    {
                        StockUnit.UnitConfigurationComp = (byte[])reader["UnitConfigurationComp"];
                    }
                    if (reader["UnitConfigHashCode"] != DBNull.Value)
                    {
                        StockUnit.UnitConfigHashCode = (string)reader["UnitConfigHashCode"];
                    }
                    if (reader["UnitConfigHashCodeCheckDigit"] != DBNull.Value)
                    {
                        StockUnit.UnitConfigHashCodeCheckDigit = (int)reader["UnitConfigHashCodeCheckDigit"];
                    }
                    if (reader["Notes"] != DBNull.Value)
                    {
                        StockUnit.Notes = (string)reader["Notes"];
                    }
                    if (reader["ReferenceDrawing"] != DBNull.Value)
                    {
                        StockUnit.ReferenceDrawing = (string)reader["ReferenceDrawing"];
                    }
                    if (reader["LastModified"] != DBNull.Value)
                    {
                        StockUnit.LastModified = (DateTime)reader["LastModified"];
                    }
                    if (reader["EffectiveFrom"] != DBNull.Value)
                    {
                        StockUnit.EffectiveFrom = (DateTime)reader["EffectiveFrom"];
                    }
                    if (reader["EffectiveTo"] != DBNull.Value)
                    {
                        StockUnit.EffectiveTo = (DateTime)reader["EffectiveTo"];
                    }
                    if (reader["LineNumber"] != DBNull.Value)
                    {
                        StockUnit.LineNumber = (int)reader["LineNumber"];
                    }
                    if (reader["Version"] != DBNull.Value)
                    {
                        StockUnit.Version = (int)reader["Version"];
                    }
                    if (reader["IntegrationID"] != DBNull.Value)
                    {
                        StockUnit.IntegrationID = (string)reader["IntegrationID"];
                    }

                    StockUnitPricing.Add(StockUnit);
                }
                reader.Close();
            }
            finally
            {
                ReleaseConnection(conn);
            }
            // Returns an empty list when the parent has no live children.
            return StockUnitPricing;
        }

        /// <summary>
        /// Returns a list of mods for a stock unit. (This function should be obsolete.)
        /// </summary>
        /// <param name="SKUID"></param>
        /// <returns></returns>
        public clsNameValueVisibleList GetPricingModifiers(int SKUID)
        {
            // Reads the unit's StockUnitPriceMods rows in ModOrder as visible name-value pairs,
            // taking each value as text. This legacy table has no Deleted filter here.
            clsNameValueVisibleList Mods = new clsNameValueVisibleList();
            SqlConnection conn = GetConnection();
            try
            {
                var reader = new SqlCommand("select ModName, OriginalValue from StockUnitPriceMods where SKUID = " + SKUID.ToString() + " order by ModOrder", conn).ExecuteReader();
                while (reader.Read())
                {
                    string modName = (string)reader["ModName"];
                    string modValue = reader["OriginalValue"].ToString();
                    Mods.Add(new clsNameValueVisible(modName, modValue, true));
                }
                reader.Close();
            }
            finally
            {
                ReleaseConnection(conn);
            }

            return Mods;
        }

        /// <summary>
        /// Saves price modifiers for a stock unit. (This function should be obsolete.)
        /// </summary>
        /// <param name="SKUID"></param>
        /// <param name="Mods"></param>
        public void SavePricingModifiers(int SKUID, clsNameValueVisibleList Mods)
        {
            SqlConnection conn = GetConnection();
            try
            {
                // One connection is opened here and passed to the private overload.
                SavePricingModifiers(SKUID, Mods, conn);
            }
            finally
            {
                ReleaseConnection(conn);
            }
        }

        /// <summary>
        /// Saves a list of price modifiers for a stock unit given a SQL connection.
        /// </summary>
        /// <param name="SKUID"></param>
        /// <param name="Mods"></param>
        /// <param name="oConn"></param>
        private void SavePricingModifiers(int SKUID, clsNameValueVisibleList Mods, SqlConnection oConn)
        {
            // IDs are assigned here, one past the maximum of the whole table, because new rows get
            // an explicit ID below. Example: a maximum of 120 makes the first new row 121; an
            // empty table starts at 1.
            object objMaxID = new SqlCommand("select max(ID) from StockUnitPriceMods", oConn).ExecuteScalar();
            int nNextID = 1;
            if (objMaxID != null && objMaxID != DBNull.Value)
            {
                nNextID = Convert.ToInt32(objMaxID) + 1;
            }

            SqlDataAdapter oAdapter = new SqlDataAdapter(new SqlCommand("select * from StockUnitPriceMods where SKUID = " + SKUID.ToString() + " order by ModOrder", oConn));
            // SqlCommandBuilder derives the insert, update and delete commands from this select,
            // which needs the table's key among the selected columns.
            SqlCommandBuilder oCmdBuilder = new SqlCommandBuilder(oAdapter);
            DataSet oDataSet = new DataSet("StockUnitPriceMods");
            oAdapter.Fill(oDataSet);
            DataTable oDataTable = oDataSet.Tables[0];

            // Row i receives the i-th mod and ModOrder i. Existing rows are reused in their stored
            // ModOrder order, and extra mods become new rows.
            for (int i = 0; i < Mods.Count; i++)
            {
                clsNameValueVisible Mod = Mods[i];
                if (i >= oDataTable.Rows.Count)
                {
                    //Insert row
                    DataRow oRow = oDataTable.NewRow();
                    oRow["ID"] = nNextID++;
                    oRow["SKUID"] = SKUID;
                    oRow["ModOrder"] = i;
                    oRow["ModName"] = Mod.Name;
                    oRow["OriginalValue"] = Mod.ValueD;
                    oDataTable.Rows.Add(oRow);
                }
                else
                {
                    //Update row
                    DataRow oRow = oDataTable.Rows[i];
                    oRow["ModOrder"] = i;
                    oRow["ModName"] = Mod.Name;
                    oRow["OriginalValue"] = Mod.ValueD;
                }
            }
            //Delete rows
            for (int i = Mods.Count; i < oDataTable.Rows.Count; i++)
            {
                // Delete on a loaded row only marks it, so it stays in Rows and the indexes stay
                // valid. New rows exist only when the mods outnumbered the loaded rows, and then
                // this loop does not run. Example: 3 stored rows and 2 mods update rows 0 and 1
                // and delete row 2.
                oDataTable.Rows[i].Delete();
            }

            // Update sends the marked changes with the generated statements, so removed mods are
            // deleted outright rather than flagged.
            oAdapter.Update(oDataSet);
        }

        /// <summary>
        /// Saves a list of line original description for a list of stock units. This function is used when saving a machine which has motors, et cetera.
        /// </summary>
        /// <param name="ParentSKUID"></param>
        /// <param name="LineDescriptions"></param>
        public void UpdateLineOriginalDescriptions(int ParentSKUID, List<string> LineDescriptions)
        {
            SqlConnection conn = GetConnection();
            try
            {
                // Pairs each line description with the child unit at the same position, as built
                // by GetChildSKUIDs; positions holding -1 have no child and are skipped.
                List<int> ChildSKUIDs = GetChildSKUIDs(ParentSKUID, conn);
                // The update runs only when the stored text differs, so an unchanged description
                // keeps its LastModified.
                SqlCommand cmd = new SqlCommand("update StockUnits set LastModified = GetDate(), OriginalDescription = @pOriginalDescription where ID = @pSKUID and OriginalDescription <> @pOriginalDescription", conn);
                for (int i = 0; i < ChildSKUIDs.Count && i < LineDescriptions.Count; i++)
                {
                    if (ChildSKUIDs[i] > 0)
                    {
                        // One command is reused, so its parameters are cleared before each child.
                        cmd.Parameters.Clear();
                        cmd.Parameters.AddWithValue("pSKUID", ChildSKUIDs[i]);
                        cmd.Parameters.AddWithValue("pOriginalDescription", LineDescriptions[i]);
                        cmd.ExecuteNonQuery();
                    }
                }
            }
            finally
            {
                ReleaseConnection(conn);
            }
        }

        /// <summary>
        /// Saves a list of line price mods (price modifiers) for a list of stock units. This function is used when saving a machine which has motors, et cetera.
        /// </summary>
        /// <param name="ParentSKUID"></param>
        /// <param name="LineModLists"></param>
        public void UpdateLinePriceMods(int ParentSKUID, List<clsNameValueVisibleList> LineModLists)
        {
            SqlConnection conn = GetConnection();
            try
            {
                // Same positional pairing; each child's modifiers are rewritten through
                // SavePricingModifiers on the shared connection.
                List<int> ChildSKUIDs = GetChildSKUIDs(ParentSKUID, conn);
                for (int i = 0; i < ChildSKUIDs.Count && i < LineModLists.Count; i++)
                {
                    if (ChildSKUIDs[i] > 0)
                    {
                        SavePricingModifiers(ChildSKUIDs[i], LineModLists[i], conn);
                    }
                }
            }
            finally
            {
                ReleaseConnection(conn);
            }
        }

        /// <summary>
        /// Retrieves the ids for all children associated to a single parent.
        /// </summary>
        /// <param name="ParentSKUID"></param>
        /// <param name="oConn"></param>
        /// <returns></returns>
        private List<int> GetChildSKUIDs(int ParentSKUID, SqlConnection oConn)
        {
            List<int> ChildSKUIDs = new List<int>();
            SqlCommand cmd = new SqlCommand("select ChildSKUID, LineNumber from StockUnitsToStockUnits where (Deleted is null or Deleted = 0) and ParentSKUID = " + ParentSKUID.ToString() + " order by LineNumber", oConn);
            SqlDataReader reader = cmd.ExecuteReader();
            while (reader.Read())
            {
                int ChildSKUID = reader.GetInt32(0);
                // Line numbers start at 1, so subtracting 1 turns them into list indexes.
                int LineNumber = reader.GetInt32(1) - 1;
                for (int i = ChildSKUIDs.Count; i < LineNumber; i++)
                {
                    ChildSKUIDs.Add(-1);
                }
                ChildSKUIDs.Add(ChildSKUID);
            }
            reader.Close();

            return ChildSKUIDs;
        }

        /// <summary>
        /// Lists the undeleted child clients of ParentClientID with their names and integration
        /// IDs. A NULL name or integration ID becomes an empty string.
        /// </summary>
        public ClientSearchInformationList GetChildClientIDsNamesIIDs(Guid ParentClientID)
        {
            ClientSearchInformationList ChildClientInformation = new ClientSearchInformationList();
            SqlConnection conn = GetConnection();

            try
            {
                StringBuilder sb = new StringBuilder();

                //Select Joined Clients
                sb.Append("SELECT Clients.ClientName,Clients.ClientID,Clients.IntegrationID ");
                sb.Append("FROM ClientsToClients ");
                sb.Append("INNER JOIN Clients ON ClientsToClients.ChildClientID = Clients.ClientID ");
                sb.Append("WHERE (ClientsToClients.Deleted IS NULL OR ClientsToClients.Deleted = 0) AND ClientsToClients.ClientID = '" + ParentClientID.ToString() + "'");

                using (SqlCommand cmd = new SqlCommand(sb.ToString(), conn))
                {
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            var clientSearchInfo = new ClientSearchInformation();

                            clientSearchInfo.ClientID = (Guid)reader["ClientID"];

                            if (reader["IntegrationID"] != DBNull.Value)
                            {
                                clientSearchInfo.IntegrationID = (string)reader["IntegrationID"];
                            }
                            else
                            {
                                clientSearchInfo.IntegrationID = "";
                            }

                            if (reader["ClientName"] != DBNull.Value)
                            {
                                clientSearchInfo.ClientName = (string)reader["ClientName"];
                            }
                            else
                            {
                                clientSearchInfo.ClientName = "";
                            }
                            ChildClientInformation.Add(clientSearchInfo);
                        }
                    }
                }
            }
            finally
            {
                ReleaseConnection(conn);
            }
            return ChildClientInformation;
        }

        /// <summary>
        /// Locks one unit for a user. The update matches only when the unit is unlocked or already
        /// locked by the same user, so true means exactly one row changed, and a lock held by
        /// someone else gives false. Relocking refreshes LockDate.
        /// </summary>
        public bool LockStockUnit(int SKUID, Guid UserIDToLockWith)
        {
            SqlConnection conn = GetConnection();
            int iReturn = 0;
            try
            {
                StringBuilder cmdText1 = new StringBuilder();
                cmdText1.Append("Update StockUnits SET LockID = @pLockID,LockDate = @pLockDate");
                cmdText1.Append(" WHERE ID = @pSKUID");
                cmdText1.Append(" AND (LockID IS NULL OR LockID = @pLockID)");
                SqlCommand cmd1 = new SqlCommand(cmdText1.ToString(), conn);
                SqlParameter oParam = new SqlParameter("pLockID", UserIDToLockWith);
                cmd1.Parameters.Add(oParam);
                oParam = new SqlParameter("pLockDate", DateTime.Now);
                cmd1.Parameters.Add(oParam);
                oParam = new SqlParameter("pSKUID", SKUID);
                cmd1.Parameters.Add(oParam);
                iReturn = cmd1.ExecuteNonQuery();
            }
            finally
            {
                ReleaseConnection(conn);
            }

            return (iReturn == 1);
        }

        /// <summary>
        /// Clears the lock whoever holds it; true when the unit row exists.
        /// </summary>
        public bool UnLockStockUnit(int SKUID)
        {
            SqlConnection conn = GetConnection();
            int iReturn = 0;

            try
            {
                StringBuilder cmdText1 = new StringBuilder();
                cmdText1.Append("Update StockUnits SET LockID = NULL,LockDate = NULL");
                cmdText1.Append(" WHERE ID = @pSKUID");
                SqlCommand cmd1 = new SqlCommand(cmdText1.ToString(), conn);

                SqlParameter oParam = new SqlParameter("pSKUID", SKUID);
                cmd1.Parameters.Add(oParam);
                iReturn = cmd1.ExecuteNonQuery();
            }
            finally
            {
                ReleaseConnection(conn);
            }

            return (iReturn == 1);
        }

        /// <summary>
        /// Soft-deletes every link where the unit is parent or child; true when any link was
        /// marked.
        /// </summary>
        public bool DeleteAllAssociatedSKUtoSKUs(int SKUID)
        {
            SqlConnection conn = GetConnection();
            int iReturn = 0;

            try
            {
                StringBuilder cmdText1 = new StringBuilder();
                cmdText1.Append("UPDATE StockUnitsToStockUnits SET Deleted = 1,LastModified = @pLastModified WHERE ParentSKUID = @pSKUID OR ChildSKUID = @pSKUID");
                SqlCommand cmd1 = new SqlCommand(cmdText1.ToString(), conn);

                SqlParameter oParam = new SqlParameter("pSKUID", SKUID);
                cmd1.Parameters.Add(oParam);
                oParam = new SqlParameter("pLastModified", DateTime.Now);
                cmd1.Parameters.Add(oParam);
                iReturn = cmd1.ExecuteNonQuery();
            }
            finally
            {
                ReleaseConnection(conn);
            }

            return (iReturn > 0);
        }

        /// <summary>
        /// Soft-deletes the unit and its version rows in one batch. ExecuteNonQuery returns the
        /// rows affected across both statements, so true means at least one row was marked.
        /// </summary>
        public bool DeleteSKU(int SKUID)
        {
            var conn = GetConnection();
            int iReturn = 0;

            try
            {
                StringBuilder strText = new StringBuilder();
                strText.Append("UPDATE StockUnits SET Deleted = 1,LastModified = @pLastModified WHERE ID = @pSKUID;");
                strText.Append(" UPDATE StockUnitVersions SET Deleted = 1,LastModified = @pLastModified WHERE SKUID = @pSKUID");
                
                SqlCommand cmd = new SqlCommand(strText.ToString(), conn);

                SqlParameter oParam = new SqlParameter("pSKUID", SKUID);
                cmd.Parameters.Add(oParam);
                oParam = new SqlParameter("pLastModified", DateTime.Now);
                cmd.Parameters.Add(oParam);
                iReturn = cmd.ExecuteNonQuery();
            }
            finally
            {
                ReleaseConnection(conn);
            }

            return (iReturn > 0);
        }

        //Executes the AdvanceStockUnitVersion stored procedure to update the stock unit version.
        public void AdvanceStockUnitVersion(int SKUID)
        {
            SqlConnection conn = GetConnection();
            try
            {
                SqlCommand cmd = new SqlCommand("AdvanceStockUnitVersion", conn);
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Parameters.AddWithValue("@SKUID", SKUID);
                cmd.ExecuteNonQuery();
            }
            finally
            {
                ReleaseConnection(conn);
            }
        }

        //Copies the stock unit, its pricing and price modifications into a new record assigned to a new client.
        public int CopyStockUnit(int SKUID, Guid NewClientID)
        {
            // Runs the CopyStockUnit procedure and returns the new unit ID from its output
            // parameter.
            var NewSKUID = 0;
            SqlCommand cmd = new SqlCommand();
            // The connection is opened before the try; once it is open, the finally releases it.
            cmd.Connection = GetConnection();
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "CopyStockUnit";


            SqlParameter OriginalSKUID = new SqlParameter("OriginalSKUID", SKUID);
            cmd.Parameters.Add(OriginalSKUID);

            SqlParameter newClientId = new SqlParameter("NewClientID", NewClientID);
            cmd.Parameters.Add(newClientId);

            // The int value 0 gives the parameter an int type, and Direction Output lets the
            // procedure write the new ID back into it.
            SqlParameter newStockUnitId = new SqlParameter("NewSKUID", NewSKUID);
            newStockUnitId.Direction = ParameterDirection.Output;
            cmd.Parameters.Add(newStockUnitId);

            try
            {
                // execute the stored procedure, setting the output parameter along the way
                cmd.ExecuteNonQuery();

                // Parameters[2] is the output parameter, the third one added.
                NewSKUID = (int)cmd.Parameters[2].Value;
            }
            finally
            {
                ReleaseConnection(cmd.Connection);
            }

            return NewSKUID;
        }

        #endregion
	}
}
