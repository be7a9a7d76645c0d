/*
 * Reads configurator and quote metadata from a SQL Server database and saves quotes inside a
 * transaction. Most lookups open their own connection from sDataBaseLocation, run one
 * parameterized query, and return a default (Guid.Empty, false, null or DBVersion1) when no row
 * comes back. Most quote lookups hold m_oLockObject for their whole run, but QuoteExists(Guid),
 * the configurator readers and AddSmartQuote do not. Both configurator readers first settle the
 * LCID, then choose an untranslated or a translated query, and prefer non-empty translated text
 * over the base columns. AddSmartQuote checks the archive first and only then saves, reporting
 * failures as exceptions that wrap the original.
 */
namespace ZALDETIA.RemoteDataAccessSQL
{
	#region Using Statements
	using System;
	using ZALDETIA.IDataAccess;
	using System.Collections.Generic;
	using ZALDETIA.UpdatePKBusinessLogic;
	using TormeVex;
	using System.Transactions;
	using System.Data;
	using System.Data.SqlClient;
	using TormeVex.Quotation;
	using System.Linq;
	using System.Data;
	using System.Data.SqlClient;
	using System.Data.SqlTypes;

	using System.Windows.Forms;
	using System.Data.SqlTypes;
	using WeltaRia;
    using ZALDETIA.User;
    using ZALDETIA.ApplicationConfiguration;
    using Newtonsoft.Json.Linq;
    using ZALDETIA.StockUnitDataAccess;
	using System.Data.Common;
	using System.Data.SqlClient;
	using System.Data.OleDb;

    using System.Web;

	using Extension = System.Object;
	#endregion

	public partial class RemoteDataAccessSQL : ZALDETIA.IDataAccess.ARemoteDataAccessSQL
	{
        /// <summary>
        /// Returns the configurator with the given ID at the version its Configurators row marks as
        /// current, or null if none matches; the query reads every configurator and the match is
        /// made in the read loop.
        /// </summary>
        public override ConfiguratorStruct GetNewestVersion(Guid ConfiguratorID, int? LCID)
		{
            // With configuration present and translation checks turned off, LCID becomes -1, which
            // selects the untranslated query; otherwise a missing LCID takes the current
            // culture's, so after this block LCID always has a value.
            if (this.AppConfig != null && !this.AppConfig.CheckForTranslatedPrefsGlobalChanges)
            {
                LCID = -1;
            }
            else if (!LCID.HasValue)
            {
                LCID = System.Globalization.CultureInfo.CurrentCulture.LCID;
            }

		   // The connection stays open past the reader so the version XML and brand lookups at the
		   // end can run on it.
		   using (SqlConnection conn = new SqlConnection())	
		   {
               conn.ConnectionString = this.sDataBaseLocation;
			   conn.Open();	

			   ConfiguratorStruct AConfigurator = null;
			   string SQLString;

               // The -1 query has no translated columns, so every later read of
               // TranslatedGlobalChanges or TranslatedPreferences tests LCID != -1 first; the
               // reader's indexer throws for a column name the result set lacks.
               if (LCID == -1)
               {
					SQLString = "Select Configurators.ConfiguratorID, ConfiguratorName, " 
									+ "ConfiguratorType, AssemblyName, ClassName, LastUpdateCheck, TTL, Version, " 
									+ "VersionID, Versions.PKVersion, " 
									+ "WorkingPath, GlobalChanges, " 
									+ "GlobalChangesSeries, Preferences, " 
									+ "localdataaccesstype, IncrementalPKType, CompiledPKDLLType " 
									+ "FROM Configurators " 
									+ "INNER JOIN Versions " 
									+ "ON Configurators.ConfiguratorID = Versions.ConfiguratorID " 
									+ "where Configurators.CurrentVersion = Versions.VersionID " 
									+ "order by fldorder"; 
			   }
               else
               {
					// The translated query adds the TranslatedPrefsAndGCs text under the aliases
					// TranslatedGlobalChanges and TranslatedPreferences next to the base columns.
					SQLString = "SELECT c.ConfiguratorID, c.ConfiguratorName, "; 
					SQLString += "c.ConfiguratorType, c.AssemblyName, c.ClassName, c.LastUpdateCheck, "; 
					SQLString += "c.TTL, v.Version, v.VersionID, v.PKVersion, "; 
					SQLString += "v.WorkingPath, "; 
					SQLString += "c.GlobalChanges, tpg.GlobalChanges AS TranslatedGlobalChanges, "; 
					SQLString += "c.GlobalChangesSeries, c.Preferences, tpg.Preferences AS TranslatedPreferences, "; 
					SQLString += "v.localdataaccesstype, v.IncrementalPKType, v.CompiledPKDLLType "; 
					SQLString += "FROM Configurators c "; 
					SQLString += "INNER JOIN Versions v "; 
					SQLString += "ON c.ConfiguratorID = v.ConfiguratorID ";					
					// The LCID test sits in the LEFT JOIN's ON clause, not in WHERE, so a
					// configurator with no translation for this LCID is still returned, with NULL
					// translated columns.
					SQLString += " LEFT JOIN TranslatedPrefsAndGCs tpg ON tpg.ConfiguratorID = c.ConfiguratorID AND tpg.LCID = @LCID ";
					SQLString += "WHERE c.CurrentVersion = v.VersionID "; 
					SQLString += "ORDER BY fldorder"; 
			   }

			   using (SqlCommand cmd = new SqlCommand(SQLString, conn)) 
			   {
				   cmd.CommandType = CommandType.Text;
				   cmd.CommandTimeout = CommandTimeOut;
				   cmd.Parameters.AddWithValue("@LCID", LCID);
				   using (SqlDataReader r = cmd.ExecuteReader()) 
				   {
						while (r.Read()) 
						{
							// Rows for other configurators are skipped; if several rows carry this
							// ID, each one rebuilds AConfigurator and the last row read wins.
							if ((Guid)r["ConfiguratorID"] == ConfiguratorID) 
							{
								AConfigurator = new ConfiguratorStruct();
								// These direct casts need non-null columns; a NULL here arrives as
								// DBNull and the cast throws InvalidCastException.
								AConfigurator.AssemblyName = (string)r["AssemblyName"];
								AConfigurator.ClassName = (string)r["ClassName"];
								AConfigurator.ConfiguratorID = (Guid)r["ConfiguratorID"];
								AConfigurator.ConfiguratorName = (string)r["ConfiguratorName"];
								AConfigurator.LastUpdateCheck = (System.DateTime)r["LastUpdateCheck"];
								AConfigurator.TTL = (int)r["TTL"];
								AConfigurator.VersionNumber = (int)r["Version"];
								AConfigurator.Version = (Guid)r["VersionID"];
								AConfigurator.WorkingPath = (string)r["WorkingPath"];
								AConfigurator.PKVersion = (int)r["PkVersion"];
								AConfigurator.ConfiguratorType = (int)r["ConfiguratorType"];
								// When these nullable columns are NULL, the fields keep whatever
								// value a new ConfiguratorStruct gives them.
								if (r["IncrementalPKType"] != DBNull.Value)
									AConfigurator.IncrementalPKType = (int)r["IncrementalPKType"];
								if (r["CompiledPKDLLType"] != DBNull.Value)
									AConfigurator.CompiledPKDLLType = (int)r["CompiledPKDLLType"];
								if (r["LocalDataAccessType"] != DBNull.Value)
									AConfigurator.LocalDataAccessType = (int)r["LocalDataAccessType"];
                                // Translated text is used only when it exists and is non-empty.
                                // For example, a translation of "" with a base of "X" gives "X",
                                // and NULL in both columns gives "".
                                if (LCID != -1 && r["TranslatedGlobalChanges"] != DBNull.Value && r["TranslatedGlobalChanges"].ToString() != "")
                                {
                                    AConfigurator.GlobalChanges = (string)r["TranslatedGlobalChanges"];
                                }
                                else if (r["GlobalChanges"] != DBNull.Value)
                                {
                                    AConfigurator.GlobalChanges = (string)r["GlobalChanges"];
                                }
                                else
                                {
                                    AConfigurator.GlobalChanges = "";
                                }
                                // Preferences follow the same three-step fallback as
                                // GlobalChanges.
                                if (LCID != -1 && r["TranslatedPreferences"] != DBNull.Value && r["TranslatedPreferences"].ToString() != "")
                                {
                                    AConfigurator.Preferences = (string)r["TranslatedPreferences"];
                                }
                                else if (r["Preferences"] != DBNull.Value)
                                {
                                    AConfigurator.Preferences = (string)r["Preferences"];
                                }
                                else
                                {
                                    AConfigurator.Preferences = "";
                                }
								// A NULL series is stored as String.Empty, so callers never see
								// null in this field.
								if(r["GlobalChangesSeries"] != DBNull.Value)
									AConfigurator.GlobalChangesSeries= (string)r["GlobalChangesSeries"];
								else
									AConfigurator.GlobalChangesSeries = String.Empty;
							}
						}
				   }
			   }
			   // These lookups run only after the reader has been disposed, because a
			   // SqlConnection without MARS allows just one open reader at a time.
			   if (AConfigurator != null)
			   {
				   AConfigurator.PKVersionXML = GetPKVersionXML(AConfigurator.ConfiguratorType, AConfigurator.PKVersion, conn);
				   AConfigurator.BrandPKVersionInformation = GetBrandPKVersions(AConfigurator.ConfiguratorType, AConfigurator.PKVersion, conn);
				   // BrandIDs is built as a separate list from the keys of
				   // BrandPKVersionInformation when this line runs.
				   AConfigurator.BrandIDs = new List<Int32>(AConfigurator.BrandPKVersionInformation.Keys);
			   }

			   // Null means no current-version row had the requested ID, so callers must check for
			   // it.
			   return AConfigurator;		
		   }

		}
        /// <summary>
        /// Runs on a connection the caller has already opened and leaves it open. Monitor locks are
        /// reentrant, so a caller that already holds m_oLockObject on the same thread can call this
        /// without blocking.
        /// </summary>
        private QuoteRowSchemaVersions GetQuoteSchemaVersionByLineItemMaster(Guid lineItemMasterID, SqlConnection conn)
		{
			lock(m_oLockObject)
			{
				// DBVersion1 is returned when the procedure yields no row or a NULL in its first
				// column.
				QuoteRowSchemaVersions b = QuoteRowSchemaVersions.DBVersion1;

                using (SqlCommand q = new SqlCommand("dbo.GetQuoteSchemaVersionByLineItemMaster", conn))
                {
                    q.CommandType = CommandType.StoredProcedure;
                    q.CommandTimeout = CommandTimeOut;
                    q.Parameters.AddWithValue("@LineItemMasterID", lineItemMasterID);

                    using (SqlDataReader r = q.ExecuteReader())
                    {
                        if (r.Read() && !r.IsDBNull(0))
                        {
                            // The integer is cast to the enum without a range check, so values
                            // with no named member pass through unchanged.
                            b = (QuoteRowSchemaVersions)r.GetInt32(0);
                        }
                        r.Close();
                    }
                }

				return b;
			}
		}

        /// <summary>
        /// Reads the quote's stored RowVersion as its schema version, falling back by the rules
        /// below when it is missing.
        /// </summary>
        public override QuoteRowSchemaVersions GetQuoteSchemaVersion(Guid QuoteID)
		{
			lock(m_oLockObject)
			{
				// DBVersion1 is the result for a found quote with a NULL RowVersion, and for a
				// missing quote when the latest-schema switch is off.
				QuoteRowSchemaVersions b = QuoteRowSchemaVersions.DBVersion1;

                using (SqlConnection conn = new SqlConnection())
                {
                    conn.ConnectionString = this.sDataBaseLocation;
                    conn.Open();

                    using (SqlCommand q = new SqlCommand("Select Quotes.RowVersion from Quotes where quotes.quoteid = @QuoteID", conn))
                    {
                        SqlParameter QID = new SqlParameter("@QuoteID", SqlDbType.UniqueIdentifier);
                        QID.Value = QuoteID;
                        q.Parameters.Add(QID);

                        q.CommandType = CommandType.Text;
                        q.CommandTimeout = CommandTimeOut;
                        using (SqlDataReader r = q.ExecuteReader())
                        {
                            // Cases: a row holding 2 gives (QuoteRowSchemaVersions)2; a row
                            // holding NULL gives DBVersion1; no row with no AppConfig, or with
                            // SwitchToLatestDBSchemaVersion true, gives SchemaVersion2; no row
                            // with the switch false gives DBVersion1.
                            if (r.Read())
                            {
                                if (!r.IsDBNull(0))
                                {
                                    b = (QuoteRowSchemaVersions)r.GetInt32(0);
                                }
                            }
                            else if (this.AppConfig == null || (this.AppConfig != null && this.AppConfig.SwitchToLatestDBSchemaVersion))
                            {
                                b = QuoteRowSchemaVersions.SchemaVersion2;
                            }
                            r.Close();
                            conn.Close();
                        }
                    }
                }

                return b;
			}
		}

        /// <summary>
        /// The number is resolved first, and each call takes the lock separately. An unknown number
        /// becomes Guid.Empty, which then usually goes down the no-row branch of the Guid overload.
        /// </summary>
        public override QuoteRowSchemaVersions GetQuoteSchemaVersion(string QuoteNumber)
        {
            return GetQuoteSchemaVersion(GetQuoteID(QuoteNumber));
        }

        /// <summary>
        /// The connection from GetSqlConnection is disposed once the static helper returns, and the
        /// lock is held throughout.
        /// </summary>
        public Guid GetQuoteIDFromLineItemMaster(Guid LineItemMasterID)
        {
            lock (m_oLockObject)
            {
                using (SqlConnection conn = GetSqlConnection())
                    return RemoteDataAccessSQLStatic.GetQuoteIDFromLineItemMaster(conn, CommandTimeOut, LineItemMasterID);
            }
        }


		/// <summary>
		/// This function takes in a LineItemID and then returns the QuoteID that that line item is associated with.
		/// It does this by looking up the lineitemmasterid in the lineitems table, then uses
		/// that lineitemmasterid to look up the quoteid in the lineitemmaster.
		/// </summary>
        public override Guid GetQuoteID(Guid LineItemID)
		{
			lock(m_oLockObject)
			{
				// Guid.Empty stays the result when the line item ID has no matching row.
				Guid QuoteID = Guid.Empty;

                // The line item leads to its LineItemMaster row and then to the quote; TOP 1
                // limits the answer to a single QuoteID.
                string SQLString = "Select top 1 Quotes.QuoteID from Quotes inner join lineitemmaster on lineitemmaster.quoteid = quotes.quoteid"
                                    +" inner join lineitems on lineitemmaster.lineitemmasterid = lineitems.lineitemmasterid" 
                                    +" where lineitems.lineitemid = @LineItemID";
                        
                using (SqlConnection conn = new SqlConnection())
                {
                    // This lookup uses m_sFENMEROConnectionNoEnlist as its connection string,
                    // unlike the sDataBaseLocation used by the other lookups here.
                    conn.ConnectionString = this.m_sFENMEROConnectionNoEnlist;
					conn.Open();

                    using (SqlCommand q = new SqlCommand(SQLString, conn))
                    {
                        SqlParameter LID = new SqlParameter("@LineItemID", SqlDbType.UniqueIdentifier);
                        LID.Value = LineItemID;
                        q.Parameters.Add(LID);
                        q.CommandType = CommandType.Text;
                        q.CommandTimeout = CommandTimeOut;
                        using (SqlDataReader r = q.ExecuteReader())
                        {
                            if (r.Read())
                            {
                                QuoteID = r.GetGuid(0);
                            }
                            r.Close();
                            conn.Close();
                        }
                    }
                }

                return QuoteID;
			}
		}


        public override Guid GetQuoteID(string QuoteNumber)
		{
			lock(m_oLockObject)
			{
				// Guid.Empty is returned when no quote has this number.
				Guid QuoteID = Guid.Empty;
                using (SqlConnection conn = new SqlConnection())
                {
                    conn.ConnectionString = this.sDataBaseLocation;
                    conn.Open();

                    // There is no ORDER BY, so if several quotes share a number, which ID comes
                    // back first is not defined.
                    using (SqlCommand q = new SqlCommand("Select QuoteID from Quotes where QuoteNumber = @QuoteNumber", conn))
                    {
                        // The parameter is declared as VarChar of size 50, and SqlClient sends at
                        // most that many characters of the value.
                        SqlParameter Num = new SqlParameter("@QuoteNumber", SqlDbType.VarChar, 50);
                        Num.Value = QuoteNumber;
                        q.Parameters.Add(Num);
                        q.CommandType = CommandType.Text;
                        q.CommandTimeout = CommandTimeOut;
                        using (SqlDataReader r = q.ExecuteReader())
                        {
                            if (r.Read())
                            {
                                QuoteID = r.GetGuid(0);
                            }
                            r.Close();
                            conn.Close();
                        }
                    }
                }
				return QuoteID;
			}
		}



        public override Guid GetQuoteIDByIntegrationID(string IntegrationID)
		{
			lock(m_oLockObject)
			{
				// Guid.Empty means no quote carries this integration ID.
				Guid QuoteID = System.Guid.Empty;
                using (SqlConnection conn = new SqlConnection())
                {
                    conn.ConnectionString = this.sDataBaseLocation;
                    conn.Open();

                    using (SqlCommand q = new SqlCommand("Select QuoteID from Quotes where IntegrationID = @IntegrationID", conn))
                    {
                        // The parameter's SQL type comes from DetermineI18NStatus.GetVarCharType
                        // for this connection string, not from a fixed VarChar as in the
                        // quote-number lookups.
                        SqlParameter Num = new SqlParameter("@IntegrationID", DetermineI18NStatus.GetVarCharType(sDataBaseLocation), 50);
                        Num.Value = IntegrationID;
                        q.Parameters.Add(Num);
                        q.CommandTimeout = CommandTimeOut;
                        q.CommandType = CommandType.Text;
                        using (SqlDataReader r = q.ExecuteReader())
                        {
                            if (r.Read())
                            {
                                QuoteID = r.GetGuid(0);
                            }
                            r.Close();
                            conn.Close();
                        }
                    }
                }
				return QuoteID;
			}
		}


        public override bool QuoteIntegrationIDExists(string IntegrationID)
		{
			lock(m_oLockObject)
			{
				// Runs the same query as GetQuoteIDByIntegrationID, but only whether a first row
				// exists matters.
				bool FoundQuote = false;
                using (SqlConnection conn = new SqlConnection())
                {
                    conn.ConnectionString = this.sDataBaseLocation;
                    conn.Open();

                    using (SqlCommand q = new SqlCommand("Select QuoteID from Quotes where IntegrationID = @IntegrationID", conn))
                    {
                        SqlParameter Num = new SqlParameter("@IntegrationID", DetermineI18NStatus.GetVarCharType(sDataBaseLocation), 50);
                        Num.Value = IntegrationID;
                        q.Parameters.Add(Num);
                        q.CommandTimeout = CommandTimeOut;
                        q.CommandType = CommandType.Text;
                        using (SqlDataReader r = q.ExecuteReader())
                        {
                            if (r.Read())
                            {
                                FoundQuote = true;
                            }
                            r.Close();
                            conn.Close();
                        }
                    }
                }
				return FoundQuote;
			}
		}

		/// <summary>
		/// Returns true if the quote exists.
		/// </summary>
		public override bool QuoteExists(Guid quoteID)
		{
			// This overload takes no lock, unlike the other quote lookups in this class.
			bool FoundQuote = false;
            using (SqlConnection conn = new SqlConnection())
            {
                conn.ConnectionString = this.sDataBaseLocation;
                conn.Open();

                // SELECT 1 is enough here, since only the existence of a row is tested.
                using (SqlCommand cmd = new SqlCommand("Select 1 from Quotes where QuoteID = @QuoteID", conn))
                {
                    // AddWithValue infers a UniqueIdentifier parameter from the Guid value.
                    cmd.Parameters.AddWithValue("@QuoteID", quoteID);
                    cmd.CommandTimeout = CommandTimeOut;
                    cmd.CommandType = CommandType.Text;
                    using (SqlDataReader r = cmd.ExecuteReader())
                    {
                        if (r.Read())
                        {
                            FoundQuote = true;
                        }
                    }
                }
            }
			return FoundQuote;
		}


        /// <summary>
		/// Returns true if the quote exists.
		/// </summary>
        public override bool QuoteExists(string QuoteNumber)
        {
			lock(m_oLockObject)
			{
				// Same lookup as GetQuoteID(string), reduced to whether any row was read.
				bool FoundQuote = false;
                using (SqlConnection conn = new SqlConnection())
                {
                    conn.ConnectionString = this.sDataBaseLocation;
                    conn.Open();

                    using (SqlCommand q = new SqlCommand("Select QuoteID from Quotes where QuoteNumber = @QuoteNumber", conn))
                    {
                        SqlParameter Num = new SqlParameter("@QuoteNumber", SqlDbType.VarChar, 50);
                        Num.Value = QuoteNumber;
                        q.Parameters.Add(Num);
                        q.CommandTimeout = CommandTimeOut;
                        q.CommandType = CommandType.Text;
                        using (SqlDataReader r = q.ExecuteReader())
                        {
                            if (r.Read())
                            {
                                FoundQuote = true;
                            }
                            r.Close();
                            conn.Close();
                        }
                    }
                }
				return FoundQuote;
			}
		}


        /// <summary>
        /// Reports whether the given quote already has a LineItemMaster row with this line number.
        /// </summary>
        public override bool QuoteLineNumberExists(Guid quoteID, int lineNumber)
        {
            lock (m_oLockObject)
            {
                bool returnValue = false;
                // The connection string is passed to the constructor here rather than set on the
                // property afterwards.
                using (SqlConnection conn = new SqlConnection(this.sDataBaseLocation))
                {
                    conn.Open();

                    using (SqlCommand cmd = new SqlCommand(@"SELECT 1 FROM LineItemMaster LIM WHERE LIM.QuoteID = @QuoteID AND LIM.LineNumber = @LineNumber", conn))
                    {
                        SqlParameter par1 = new SqlParameter("@QuoteID", SqlDbType.UniqueIdentifier);
                        par1.Value = quoteID;
                        cmd.Parameters.Add(par1);
                        SqlParameter par2 = new SqlParameter("@LineNumber", SqlDbType.Int);
                        par2.Value = lineNumber;
                        cmd.Parameters.Add(par2);
                        cmd.CommandTimeout = CommandTimeOut;
                        cmd.CommandType = CommandType.Text;
                        using (SqlDataReader r = cmd.ExecuteReader())
                        {
                            if (r.Read())
                            {
                                returnValue = true;
                            }
                        }
                    }
                }
                return returnValue;
            }
        }


        public override ConfiguratorStructList GetAllConfigurators()
		{
			// The overloads below funnel into GetAllConfigurators(bool, int?) with IncludeTestPK
			// false and LCID null by default.
			return this.GetAllConfigurators(null);
		}

        public override ConfiguratorStructList GetAllConfigurators(int? LCID)
        {
            return GetAllConfigurators(false, LCID);
        }

        public override ConfiguratorStructList GetAllConfigurators(bool IncludeTestPK)
        {
            return GetAllConfigurators(IncludeTestPK, null);
        }

        /// <summary>
        /// Returns one entry per configurator and version row selected by the PKVersion rules
        /// below, in fldOrder order, with translated text when an LCID applies.
        /// </summary>
        public override ConfiguratorStructList GetAllConfigurators(bool IncludeTestPK, int? LCID)
        {
            // Same LCID rule as GetNewestVersion: -1 when translation checks are off in
            // configuration, otherwise the current culture's LCID if none was passed.
            if (this.AppConfig != null && !this.AppConfig.CheckForTranslatedPrefsGlobalChanges)
            {
                LCID = -1;
            }
            else if (!LCID.HasValue)
            {
                LCID = System.Globalization.CultureInfo.CurrentCulture.LCID;
            }

			string SQLString;
					
			ConfiguratorStructList AStructList = new ConfiguratorStructList();
			ConfiguratorStruct AConfigStruct;

            using(SqlConnection conn = new SqlConnection())
            {
                conn.ConnectionString = this.sDataBaseLocation;
                conn.Open();

                // Test price kits are included only when the caller asks and the user's security
                // grants InternalTestPK; if the check fails, the normal filtered query runs.
                if (IncludeTestPK && UserSecurityParser.ValidateSecurity(this.GetUserSecurity(), "InternalTestPK"))
                {
                    SQLString = "SELECT     Configurators.ConfiguratorID, Configurators.ConfiguratorName, Configurators.ConfiguratorType, Configurators.AssemblyName, ";
                    SQLString += " Configurators.ClassName, Configurators.LastUpdateCheck, Configurators.TTL, Versions.Version, Versions.VersionID, ";
                    SQLString += "Versions.PKVersion, ";
                    if (LCID == -1)
                    {
                        SQLString += " Versions.WorkingPath, Configurators.GlobalChanges, Configurators.Preferences, Configurators.GlobalChangesSeries, ";
                        SQLString += " Versions.LocalDataAccessType, versions.IncrementalPKType, versions.CompiledPKDLLType";
                        SQLString += " FROM         Configurators INNER JOIN";
                        SQLString += " Versions ON Configurators.ConfiguratorID = Versions.ConfiguratorID";
                        // The version is picked by the highest PKVersion, not by
                        // Configurators.CurrentVersion as in GetNewestVersion. A configurator with
                        // versions at PKVersion 4 and 5 returns the row for 5, whatever its
                        // pktype.
                        SQLString += " WHERE     (Versions.PKVersion =";
                        SQLString += " (SELECT     MAX(pkversion)";
                        SQLString += " FROM          versions";
                        SQLString += " WHERE      versions.configuratorid = configurators.ConfiguratorID))";
                        SQLString += " ORDER BY Configurators.fldOrder";
                    }
                    else
                    {
                        SQLString += " Versions.WorkingPath, Configurators.GlobalChanges, TranslatedPrefsAndGCs.GlobalChanges AS TranslatedGlobalChanges, Configurators.Preferences, TranslatedPrefsAndGCs.Preferences AS TranslatedPreferences, Configurators.GlobalChangesSeries, ";
                        SQLString += " Versions.LocalDataAccessType, versions.IncrementalPKType, versions.CompiledPKDLLType";
                        SQLString += " FROM         Configurators INNER JOIN";
                        SQLString += " Versions ON Configurators.ConfiguratorID = Versions.ConfiguratorID";
                        SQLString += " LEFT JOIN TranslatedPrefsAndGCs";
                        SQLString += " ON TranslatedPrefsAndGCs.ConfiguratorID = Configurators.ConfiguratorID AND TranslatedPrefsAndGCs.LCID = @LCID";
                        SQLString += " WHERE     (Versions.PKVersion =";
                        SQLString += " (SELECT     MAX(pkversion)";
                        SQLString += " FROM          versions";
                        SQLString += " WHERE      versions.configuratorid = configurators.ConfiguratorID))";
                        SQLString += " ORDER BY Configurators.fldOrder";
                    }
                }
                else
                {
                    // Outside the test path, the subquery only considers versions whose pktype is
                    // 0, 3 or NULL.
                    SQLString = "SELECT     Configurators.ConfiguratorID, Configurators.ConfiguratorName, Configurators.ConfiguratorType, Configurators.AssemblyName, ";
                    SQLString += "   Configurators.ClassName, Configurators.LastUpdateCheck, Configurators.TTL, Versions.Version, Versions.VersionID, ";
                    SQLString += "Versions.PKVersion, ";
                    if (LCID == -1)
                    {
                        SQLString += "   Versions.WorkingPath, Configurators.GlobalChanges, Configurators.Preferences, Configurators.GlobalChangesSeries, ";
                        SQLString += "   Versions.LocalDataAccessType, versions.IncrementalPKType, versions.CompiledPKDLLType ";
                        SQLString += " FROM         Configurators INNER JOIN ";
                        SQLString += "   Versions ON Configurators.ConfiguratorID = Versions.ConfiguratorID ";
                        SQLString += " WHERE     (Versions.PKVersion = ";
                        SQLString += "      (SELECT     MAX(pkversion) ";
                        SQLString += "        FROM          versions ";
                        // Example: PKVersion 5 with pktype 1 and PKVersion 4 with pktype 0 give a
                        // maximum of 4 here. A configurator with no qualifying version gets NULL
                        // from the subquery, the comparison fails, and it is left out.
                        SQLString += " WHERE      versions.configuratorid = configurators.ConfiguratorID AND (versions.pktype = 0 OR ";
                        SQLString += " versions.pktype IS NULL or versions.pktype = 3))) ";
                        SQLString += " ORDER BY Configurators.fldOrder ";
                    }
                    else
                    {
                        SQLString += "   Versions.WorkingPath, Configurators.GlobalChanges, TranslatedPrefsAndGCs.GlobalChanges AS TranslatedGlobalChanges, Configurators.Preferences, TranslatedPrefsAndGCs.Preferences AS TranslatedPreferences, Configurators.GlobalChangesSeries, ";
                        SQLString += "   Versions.LocalDataAccessType, versions.IncrementalPKType, versions.CompiledPKDLLType ";
                        SQLString += " FROM         Configurators INNER JOIN ";
                        SQLString += "   Versions ON Configurators.ConfiguratorID = Versions.ConfiguratorID ";
                        SQLString += " LEFT JOIN TranslatedPrefsAndGCs";
                        SQLString += " ON TranslatedPrefsAndGCs.ConfiguratorID = Configurators.ConfiguratorID AND TranslatedPrefsAndGCs.LCID = @LCID ";
                        SQLString += " WHERE     (Versions.PKVersion = ";
                        SQLString += "      (SELECT     MAX(pkversion) ";
                        SQLString += "        FROM          versions ";
                        SQLString += " WHERE      versions.configuratorid = configurators.ConfiguratorID AND (versions.pktype = 0 OR ";
                        SQLString += " versions.pktype IS NULL or versions.pktype = 3))) ";
                        SQLString += " ORDER BY Configurators.fldOrder ";
                    }
                }
                using (SqlCommand cmd = new SqlCommand(SQLString, conn))
                {
                    cmd.CommandTimeout = CommandTimeOut;
                    cmd.CommandType = CommandType.Text;
                    cmd.Parameters.AddWithValue("@ConfigID", this.GetConfiguratorID(ConfiguratorTypes.MainPriceKit).ToString());
                    cmd.Parameters.AddWithValue("@LCID", LCID);
                    using (SqlDataReader r = cmd.ExecuteReader())
                    {

                        // Each row becomes its own ConfiguratorStruct. Several version rows that
                        // share the maximum PKVersion produce several entries for one
                        // configurator.
                        while (r.Read())
                        {
                            AConfigStruct = new ConfiguratorStruct();
                            AConfigStruct.AssemblyName = (string)r["AssemblyName"];
                            AConfigStruct.ClassName = (string)r["ClassName"];
                            AConfigStruct.ConfiguratorID = (Guid)r["ConfiguratorID"];
                            AConfigStruct.ConfiguratorName = (string)r["ConfiguratorName"];
                            AConfigStruct.LastUpdateCheck = (DateTime)r["LastUpdateCheck"];
                            AConfigStruct.TTL = (int)r["TTL"];
                            AConfigStruct.VersionNumber = (int)r["Version"];
                            AConfigStruct.Version = (Guid)r["VersionID"];
                            AConfigStruct.WorkingPath = (string)r["WorkingPath"];
                            AConfigStruct.PKVersion = (int)r["PkVersion"];
                            AConfigStruct.ConfiguratorType = (int)r["ConfiguratorType"];
                            if (r["IncrementalPKType"] != DBNull.Value)
                                AConfigStruct.IncrementalPKType = (int)r["IncrementalPKType"];
                            if (r["CompiledPKDLLType"] != DBNull.Value)
                                AConfigStruct.CompiledPKDLLType = (int)r["CompiledPKDLLType"];
                            if (r["LocalDataAccessType"] != DBNull.Value)
                                AConfigStruct.LocalDataAccessType = (int)r["LocalDataAccessType"];
                            // These lookups use the overloads without a connection argument, while
                            // the reader is still open on conn.
                            AConfigStruct.PKVersionXML = GetPKVersionXML(AConfigStruct.ConfiguratorType, AConfigStruct.PKVersion);
                            AConfigStruct.BrandPKVersionInformation = GetBrandPKVersions(AConfigStruct.ConfiguratorType, AConfigStruct.PKVersion);
                            AConfigStruct.BrandIDs = new List<Int32>(AConfigStruct.BrandPKVersionInformation.Keys);
                            // Same translation fallback as GetNewestVersion: a non-empty
                            // translation, then the base column, then "".
                            if (LCID != -1 && r["TranslatedGlobalChanges"] != DBNull.Value && r["TranslatedGlobalChanges"].ToString() != "")
                            {
                                AConfigStruct.GlobalChanges = (string)r["TranslatedGlobalChanges"];
                            }
                            else if (r["GlobalChanges"] != DBNull.Value)
                            {
                                AConfigStruct.GlobalChanges = (string)r["GlobalChanges"];
                            }
                            else
                            {
                                AConfigStruct.GlobalChanges = "";
                            }
                            if (LCID != -1 && r["TranslatedPreferences"] != DBNull.Value && r["TranslatedPreferences"].ToString() != "")
                            {
                                AConfigStruct.Preferences = (string)r["TranslatedPreferences"];
                            }
                            else if (r["Preferences"] != DBNull.Value)
                            {
                                AConfigStruct.Preferences = (string)r["Preferences"];
                            }
                            else
                            {
                                AConfigStruct.Preferences = "";
                            }
                            if (r["GlobalChangesSeries"] != DBNull.Value)
                                AConfigStruct.GlobalChangesSeries = (string)r["GlobalChangesSeries"];
                            else
                                AConfigStruct.GlobalChangesSeries = "";

                            // Entries are added in reader order, which follows
                            // Configurators.fldOrder.
                            AStructList.Add(AConfigStruct);
                        }
                    }
                }
            }

			// With no rows the list is empty, never null.
			return AStructList;
		}


        /// <summary>
        /// Saves the quote inside a transaction unless it is already archived, and reports the
        /// history ID, the timestamps and the first-save flag through out parameters.
        /// </summary>
        public override void AddSmartQuote(clsQuotation quote, HistoryAction? overrideHistoryAction,
                   out Guid quoteHistoryID, out bool wasLikelyFirstSave, out DateTime quoteLastModified, out DateTime existingQuoteLastModified)
        {
            // The out parameters get defaults first, so they are assigned on every path, including
            // an archived quote.
            wasLikelyFirstSave = false;
            quoteHistoryID = Guid.Empty;
            quoteLastModified = DateTime.MinValue;
            existingQuoteLastModified = DateTime.MinValue;
            Exception finalException = null;

            try
            {
                using (SqlConnection conn = GetSqlConnection())
                {
                    // The archive check runs before any transaction is created, so an archived
                    // quote is never written.
                    if (this.QuoteExistsInArchive(quote.QuotationID, conn))
                    {
                        // The archive exception is stored, not thrown, so the catch below does not
                        // wrap it; it reaches the caller unchanged after the connection is
                        // disposed.
                        finalException = new Exception(string.Format(ZALDETIA.RemoteDataAccessSQL.RemoteDataAccessSQLResources.Strings.QuoteArchivedExceptionMessage, GetQuoteArchiveDate(quote.QuotationID).ToShortDateString()));
                    }
                    else
                    {
                        // Set by CreateTransactionScopeForSaveQuote to say whether it changed
                        // conn's isolation level, which the finally block then restores.
                        bool conn_isolationlevel_changed = false;
                        try
                        {
                            // The scope may come back null, so Complete is guarded below.
                            using (TransactionScope transaction = CreateTransactionScopeForSaveQuote(conn, out conn_isolationlevel_changed))
                            {
                                // SaveQuote works on the same connection that the scope was
                                // created for.
                                SaveQuote(quote, overrideHistoryAction, out quoteHistoryID, out wasLikelyFirstSave, out quoteLastModified, conn, out existingQuoteLastModified);
                                // Complete runs only if SaveQuote returns normally; if it throws,
                                // the scope is disposed without Complete and the transaction is
                                // rolled back.
                                if (transaction != null)
                                    transaction.Complete();
                            }
                        }
                        finally
                        {
                            // Runs even when the save fails, so conn's isolation level is reset
                            // before the using block disposes it.
                            if (conn_isolationlevel_changed)
                                ResetIsolationLevel(conn);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // Any failure in the archive check, the transaction or the save is rethrown under
                // the resource message QuoteSaveExceptionMessage, with the original as
                // InnerException.
                throw new Exception(ZALDETIA.RemoteDataAccessSQL.RemoteDataAccessSQLResources.Strings.QuoteSaveExceptionMessage, ex);
            }

            // Reached only when nothing was thrown above. A non-null value here is the archive
            // exception, which is thrown last.
            if (finalException != null)
            {
                throw finalException;
            }
        }
	}

}
