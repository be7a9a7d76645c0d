/*
 * Reads and writes configurator, brand-version and line-item data in SQL Server. Most public
 * methods pass a lambda to m_oRetry.ExecuteWithRetry, which supplies the SqlConnection (and, for
 * writes, a SqlTransaction) and returns the lambda's result. Private helpers take that connection
 * and transaction, so a caller can run several of them in one unit of work. GetPKVersion builds on
 * the others: it reads the configurator row, then fills in the version XML and brand version data
 * through GetPKVersionXML and GetBrandPKVersions. SaveLineItem walks a line item tree depth first
 * and uses data from GetExistingLineItems to choose between insert and update for each line, while
 * SetCatalogVersionFilteringRulesEnabled keeps the shared GlobalSettings cache in step with the
 * database.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Data;
using System.Data.SqlClient;
using System.Data.SqlTypes;
using System.Net.Mail;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.IDataAccess;
using ZALDETIA.StockUnitDataAccess;
using TormeVex;
using TormeVex.Quotation;
using TormeVex.Scheduling;
using TormeVex.SeparationMode;
using ZALDETIA.IStockUnitDataAccess.SqlStockUnits;
using ZALDETIA.ResourceSchedulingDataAccess;
using ZALDETIA.ResourceSchedulingClassLibrary;
using ZALDETIA.Calendar;
using WeltaRiaConfigurator.Services;
using System.Text;
using System.Web;
using ZALDETIA.ParadigmSiteWebAPI.WebAPI;
using System.Net.Http;
using System.Runtime.Caching;
using Calendar;
using Newtonsoft.Json;
using FENMERO.ParadigmSqlRetry.SqlServer;
using ZALDETIA.UnitConfigurationDataAccess;

namespace ZALDETIA.RemoteDataAccessSQL
{
    public partial class RemoteDataAccessSQL : ARemoteDataAccessSQL
    {
        /// <summary>
        /// Returns the brand IDs stored in BrandVersions for one configurator type and PK version.
        /// Only PKBandSaw is queried; for any other ConfiguratorType the lambda skips the query and
        /// returns an empty list, so callers can't tell "no brands" apart from "type not queried".
        /// </summary>
        public override System.Collections.Generic.List<int> GetBrandIDs(int ConfiguratorType, int PKVersion)
        {
            return m_oRetry.ExecuteWithRetry( (SqlConnection conn) =>
            {
                List<int> BrandIDs = new List<int>();
                if (ConfiguratorType == (int)ConfiguratorTypes.PKBandSaw)
                {
                    using (SqlCommand cmd = new SqlCommand("SELECT BrandID FROM BrandVersions WHERE ConfiguratorType = @ConfiguratorType and PKVersion = @PKVersion", conn))
                    {
                        cmd.Parameters.AddWithValue("@ConfiguratorType", ConfiguratorType);
                        cmd.Parameters.AddWithValue("@PKVersion", PKVersion);
                        using (SqlDataReader rs = cmd.ExecuteReader())
                        {
                            // Every row is read, so the list holds each brand ID of this version.
                            while (rs.Read())
                            {
                                // NULL BrandID values are skipped before the read, since GetInt32
                                // cannot read a NULL column.
                                if (!rs.IsDBNull(0))
                                {
                                    BrandIDs.Add(rs.GetInt32(0));
                                }
                            }
                        }
                    }
                }
                return BrandIDs;
            });
        }

        /// <summary>
        /// Returns each distinct brand ID in BrandVersions across all configurator types and
        /// versions. DISTINCT lists a brand once even if it appears under many versions, and NULL
        /// IDs are dropped, so the list may be empty.
        /// </summary>
        public override List<int> GetBrandIDs()
        {
            return m_oRetry.ExecuteWithRetry((SqlConnection conn) =>
            {
                List<int> BrandIDs = new List<int>();
                using (SqlCommand cmd = new SqlCommand("SELECT DISTINCT BrandID FROM BrandVersions", conn))
                {
                    SqlDataReader rs = cmd.ExecuteReader();
                    while (rs.Read())
                    {
                        if (!rs.IsDBNull(0))
                        {
                            // The column is cast straight to int, so BrandID must come back as an
                            // int for this read to succeed.
                            BrandIDs.Add((int)rs["BrandID"]);
                        }
                    }
                    rs.Close();
                }
                return BrandIDs;
            });
        }

        /// <summary>
        /// Runs the overload that takes a connection inside the retry wrapper, so callers get the
        /// version XML without handling a connection.
        /// </summary>
        public override string GetPKVersionXML(int ConfiguratorType, int PKVersion)
        {
            return m_oRetry.ExecuteWithRetry((SqlConnection conn) =>
            {
                return GetPKVersionXML(ConfiguratorType, PKVersion, conn);
            });
        }

        /// <summary>
        /// Reads DLLListXML from PKDLLList for the given type and version on the caller's
        /// connection. Only the first row is read; when there is no row or its value is NULL, the
        /// result is an empty string, never null.
        /// </summary>
        private string GetPKVersionXML(int ConfiguratorType, int PKVersion, SqlConnection conn)
        {
            using (SqlCommand cmd = new SqlCommand("select DLLListXML from PKDLLList where ConfiguratorType = @ConfiguratorType and PKVersion = @PKVersion", conn))
            {
                cmd.Parameters.AddWithValue("@ConfiguratorType", ConfiguratorType);
                cmd.Parameters.AddWithValue("@PKVersion", PKVersion);
                using (SqlDataReader rs = cmd.ExecuteReader())
                {
                    if (rs.Read())
                    {
                        if (!rs.IsDBNull(0))
                        {
                            return rs.GetString(0);
                        }
                    }
                }
            }
            return string.Empty;
        }

        /// <summary>
        /// Forwards with no LCID, so the three-argument overload takes the language from settings
        /// or from the current thread culture.
        /// </summary>
        public override TormeVex.ConfiguratorStruct GetPKVersion(System.Guid ConfiguratorID, int PKVersion)
        {
            return GetPKVersion(ConfiguratorID, PKVersion, (int?)null);
        }

        /// <summary>
        /// Builds the ConfiguratorStruct for ConfiguratorID at its current version with the
        /// matching PKVersion. An LCID of -1 selects the untranslated query; any other LCID
        /// left-joins TranslatedPrefsAndGCs so that translated preferences and global changes can
        /// replace the base ones. The query returns every configurator at that PK version, and the
        /// match on ConfiguratorID happens in the loop, so when no row matches the result is null.
        /// </summary>
        public override TormeVex.ConfiguratorStruct GetPKVersion(System.Guid ConfiguratorID, int PKVersion, int? LCID)
        {
            // When AppConfig is present and turns translation checks off, the LCID argument is
            // replaced with -1 even if a caller passed one. A null AppConfig falls through, so
            // translations are still looked up in that case.
            if (AppConfig != null && !AppConfig.CheckForTranslatedPrefsGlobalChanges)
            {
                LCID = (int?)-1;    //-1 is equal to all languages, which is my checkup later in this method.
            }
            else if (!LCID.HasValue)
            {
                // For example, with translation checking on and no LCID passed, a thread running
                // under en-US yields 1033, which is then sent as @LCID.
                LCID = new System.Globalization.CultureInfo(System.Threading.Thread.CurrentThread.CurrentCulture.LCID).LCID;
            }
            return m_oRetry.ExecuteWithRetry( (SqlConnection conn) =>
            {
                string query;
                if (LCID == (int?)-1)
                {
                    query = "Select Configurators.ConfiguratorID, ConfiguratorName, ConfiguratorType, AssemblyName, ClassName, LastUpdateCheck, TTL, Version, VersionID, Versions.PKVersion, WorkingPath, GlobalChanges, Preferences, localdataaccesstype, IncrementalPKType, CompiledPKDLLType FROM Configurators INNER JOIN Versions ON Configurators.ConfiguratorID = Versions.ConfiguratorID where Configurators.CurrentVersion = Versions.VersionID and Versions.Pkversion = @PKVersion order by fldorder";
                }
                else
                {
                    query = "Select c.ConfiguratorID, c.ConfiguratorName, c.ConfiguratorType, c.AssemblyName, c.ClassName, c.LastUpdateCheck, c.TTL, ";
                    query += "v.Version, v.VersionID, v.PKVersion, v.WorkingPath, c.GlobalChanges, tpg.GlobalChanges AS TranslatedGlobalChanges, c.Preferences, tpg.Preferences AS TranslatedPreferences, ";
                    query += "v.localdataaccesstype, v.IncrementalPKType, v.CompiledPKDLLType ";
                    query += "FROM Configurators c INNER JOIN Versions v ON c.ConfiguratorID = v.ConfiguratorID ";
                    query += " LEFT JOIN TranslatedPrefsAndGCs tpg";
                    query += " ON tpg.ConfiguratorID = c.ConfiguratorID AND tpg.LCID = @LCID";
                    query += " WHERE c.CurrentVersion = v.VersionID and v.Pkversion = @PKVersion ORDER BY c.fldorder";
                }
             
                using (var pkStructCommand = new SqlCommand(query, conn) {CommandType = CommandType.Text, CommandTimeout = CommandTimeOut })
                {
                    // PKVersion is sent as a string, so the server converts it when comparing with
                    // Versions.PKVersion. @LCID is added for both queries; the untranslated query
                    // does not reference it.
                    pkStructCommand.Parameters.AddWithValue("@PKVersion", PKVersion.ToString());
                    pkStructCommand.Parameters.AddWithValue("@LCID", LCID);

                    SqlDataReader rs = pkStructCommand.ExecuteReader();
                    TormeVex.ConfiguratorStruct ConfiguratorStruct = null;
                    while (rs.Read())
                    {
                        // Every row is read even after a match, so if two rows carried the same
                        // ConfiguratorID, the later one would replace the struct built from the
                        // earlier one.
                        if ((Guid)rs["ConfiguratorID"] == ConfiguratorID)
                        {
                            ConfiguratorStruct = new TormeVex.ConfiguratorStruct();
                            // These columns are cast without NULL checks, so each must hold a
                            // value in the matched row. Only the three type columns below are
                            // optional; each keeps the struct's default when NULL.
                            ConfiguratorStruct.AssemblyName = (string)rs["AssemblyName"];
                            ConfiguratorStruct.ClassName = (string)rs["ClassName"];
                            ConfiguratorStruct.ConfiguratorID = (Guid)rs["ConfiguratorID"];
                            ConfiguratorStruct.ConfiguratorName = (string)rs["ConfiguratorName"];
                            ConfiguratorStruct.LastUpdateCheck = (DateTime)rs["LastUpdateCheck"];
                            ConfiguratorStruct.TTL = (int)rs["TTL"];
                            ConfiguratorStruct.VersionNumber = (int)rs["Version"];
                            ConfiguratorStruct.Version = (Guid)rs["VersionID"];
                            ConfiguratorStruct.WorkingPath = (string)rs["WorkingPath"];
                            // SqlDataReader looks up column names without regard to case when
                            // there is no exact match, so "PkVersion" finds the PKVersion column.
                            ConfiguratorStruct.PKVersion = (int)rs["PkVersion"];
                            ConfiguratorStruct.ConfiguratorType = (int)rs["ConfiguratorType"];

                            if (rs["IncrementalPKType"] != DBNull.Value)
                            {
                                ConfiguratorStruct.IncrementalPKType = (int)rs["IncrementalPKType"];
                            }

                            if (rs["CompiledPKDLLType"] != DBNull.Value)
                            {
                                ConfiguratorStruct.CompiledPKDLLType = (int)rs["CompiledPKDLLType"];
                            }

                            if (rs["LocalDataAccessType"] != DBNull.Value)
                            {
                                ConfiguratorStruct.LocalDataAccessType = (int)rs["LocalDataAccessType"];
                            }

                            // The version XML and brand data are looked up by the ConfiguratorType
                            // and PKVersion just read, so these calls must come after those fields
                            // are set. BrandIDs is copied from the keys of the brand information,
                            // so its order follows that collection.
                            ConfiguratorStruct.PKVersionXML = GetPKVersionXML(ConfiguratorStruct.ConfiguratorType, ConfiguratorStruct.PKVersion);
                            ConfiguratorStruct.BrandPKVersionInformation = GetBrandPKVersions(ConfiguratorStruct.ConfiguratorType, ConfiguratorStruct.PKVersion);
                            ConfiguratorStruct.BrandIDs = new System.Collections.Generic.List<int>(ConfiguratorStruct.BrandPKVersionInformation.Keys);
                            // A translated value is used only when translations are on and the
                            // joined value is neither NULL nor empty. Otherwise the base column is
                            // used, or an empty string when that is NULL too. For example, with
                            // LCID 1033 and an empty TranslatedGlobalChanges, GlobalChanges comes
                            // from the Configurators row.
                            if (LCID != (int?)-1 && rs["TranslatedGlobalChanges"] != DBNull.Value && rs["TranslatedGlobalChanges"].ToString() != "")
                            {
                                ConfiguratorStruct.GlobalChanges = (string)rs["TranslatedGlobalChanges"];
                            }
                            else if (rs["GlobalChanges"] != DBNull.Value)
                            {
                                ConfiguratorStruct.GlobalChanges = (string)rs["GlobalChanges"];
                            }
                            else
                            {
                                ConfiguratorStruct.GlobalChanges = "";
                            }

                            // Preferences follow the same three-step fallback as GlobalChanges.
                            if (LCID != (int?)-1 && rs["TranslatedPreferences"] != DBNull.Value && rs["TranslatedPreferences"].ToString() != "")
                            {
                                ConfiguratorStruct.Preferences = (string)rs["TranslatedPreferences"];
                            }
                            else if (rs["Preferences"] != DBNull.Value)
                            {
                                ConfiguratorStruct.Preferences = (string)rs["Preferences"];
                            }
                            else
                            {
                                ConfiguratorStruct.Preferences = "";
                            }
                           
                        }
                    }
                    return ConfiguratorStruct;
                }
            });
        }
        
        /// <summary>
        /// Runs the GetAllPOLineItemStatusIDs stored procedure for one quote and adds one status
        /// entry per returned row, in the order the procedure returns them. A quote with no rows
        /// gives an empty collection.
        /// </summary>
        public TormeVex.Quotation.AllPOLineItemStatusIDsForQuote GetAllPOLineItemStatusIDsForQuote(System.Guid QuoteID)
        {
            return m_oRetry.ExecuteWithRetry((SqlConnection conn) =>
            {
                TormeVex.Quotation.AllPOLineItemStatusIDsForQuote allStatuses = new CommonLibrary.Quotation.AllPOLineItemStatusIDsForQuote();
                using (SqlCommand cmd = new SqlCommand("GetAllPOLineItemStatusIDs", conn))
                {
                    cmd.Parameters.AddWithValue("@QuoteID", QuoteID);
                    cmd.CommandType = CommandType.StoredProcedure;
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            // The -1 values passed to the constructor are overwritten straight
                            // away by the row's columns.
                            CommonLibrary.Quotation.POLineItemStatusCodeIDs thisStatus = new CommonLibrary.Quotation.POLineItemStatusCodeIDs(-1, -1);
                            thisStatus.POLineItemID = (Guid)reader["POLineItemID"];
                            // Convert.ToInt32 accepts whatever numeric column type the procedure
                            // returns, such as smallint or tinyint.
                            thisStatus.StatusCode1ID = Convert.ToInt32(reader["StatusCode1"]);
                            thisStatus.StatusCode2ID = Convert.ToInt32(reader["StatusCode2"]);
                            allStatuses.Add(thisStatus);
                        }
                    }
                }
                return allStatuses;
            });
        }

        /// <summary>
        /// Stores the EnableCatalogVersionFilteringRules setting and mirrors it in the in-memory
        /// GlobalSettings cache. If the database already holds the requested value, only the cache
        /// is updated and nothing is written. Otherwise the row is updated or inserted, client
        /// update times are bumped and PK brand versions are marked for purging, all in the retry
        /// wrapper's transaction. Both paths return true.
        /// </summary>
        public override bool SetCatalogVersionFilteringRulesEnabled(bool Enabled)
        {
            // The cache is loaded first so that the lambda can read and write this.GlobalSettings
            // on either path.
            if (this.GlobalSettings == null)
            {
                this.GlobalSettings = this.GetGlobalSettings();
            }
            return m_oRetry.ExecuteWithRetry( (SqlConnection conn, SqlTransaction trans) => 
            {
                // The setting name is a literal in the SQL, so only the value needs a parameter.
                string query = "SELECT SettingValue FROM GlobalSettings WHERE SettingName = 'EnableCatalogVersionFilteringRules'";
                bool exists = false;
                using (SqlCommand test = new SqlCommand(query, conn, trans))
                {
                    SqlDataReader rs = test.ExecuteReader();
                    if (rs.Read())
                    {
                        exists = true;
                        // The stored value is compared as a Boolean. Values are written as
                        // Enabled.ToString(), that is "True" or "False", and Convert.ToBoolean
                        // reads these back.
                        if (Convert.ToBoolean(rs["SettingValue"]) == Enabled)
                        {
                            if (!this.GlobalSettings.ContainsKey("EnableCatalogVersionFilteringRules"))
                            {
                                this.GlobalSettings.Add("EnableCatalogVersionFilteringRules", new GlobalSetting("EnableCatalogVersionFilteringRules", Enabled.ToString()));
                            }
                            else
                            {
                                this.GlobalSettings["EnableCatalogVersionFilteringRules"].Value = Enabled.ToString();
                            }
                            rs.Close();
                            return true;
                        }
                    }
                    // The reader must be closed before the update or insert below, because a
                    // connection allows only one open reader at a time unless multiple active
                    // result sets are enabled.
                    rs.Close();
                }

                // exists is true when a row was found but held the other value, so that row is
                // updated; when no row exists, the setting is inserted.
                if (exists)
                {
                    using (SqlCommand update = new SqlCommand("UPDATE GlobalSettings SET SettingValue = @SettingValue WHERE SettingName = 'EnableCatalogVersionFilteringRules'", conn, trans))
                    {
                        update.Parameters.AddWithValue("@SettingValue", Enabled.ToString());
                        update.ExecuteNonQuery();
                    }
                }
                else
                {
                    // The INSERT lists no columns, so it depends on GlobalSettings having exactly
                    // a name column and a value column, in that order.
                    using (SqlCommand update = new SqlCommand("INSERT INTO GlobalSettings VALUES ('EnableCatalogVersionFilteringRules', @SettingValue)", conn, trans))
                    {
                        update.Parameters.AddWithValue("@SettingValue", Enabled.ToString());
                        update.ExecuteNonQuery();
                    }
                }
                // This runs inside the same transaction, so the setting change and the client
                // update marker commit or roll back together.
                this.UpdateUserLastUpdatedForAllClient(conn, trans);

                //Need this in case SQL polling is not enabled
                if (!this.GlobalSettings.ContainsKey("EnableCatalogVersionFilteringRules"))
                {
                    this.GlobalSettings.Add("EnableCatalogVersionFilteringRules", new GlobalSetting("EnableCatalogVersionFilteringRules", Enabled.ToString()));
                }
                else
                {
                    this.GlobalSettings["EnableCatalogVersionFilteringRules"].Value = Enabled.ToString();
                }

                //Catalog version filtering options are marked as changed and need to be reloaded.
                MarkPKBrandVersionsForPurging(conn, trans);

                return true;
            });
        }

        /// <summary>
        /// Lists the version numbers for one brand, newest first. For VersionType.BrandVersion it
        /// returns PKBandSaw PK versions that have a PK DLL list file. Any other RuleType reads
        /// CentralizedProductFilterRuleVersions, and IncludeArchivedAndPurged has no effect there.
        /// </summary>
        public override List<int> GetVersionsByBrand(int BrandID, VersionType RuleType, bool IncludeArchivedAndPurged)
        {
            return m_oRetry.ExecuteWithRetry( (SqlConnection conn) =>
            {
                List<int> Versions = new List<int>();
                string strQuery = string.Empty;
                if (RuleType == VersionType.BrandVersion)
                {
                    // NOLOCK reads do not wait on writers' locks, so the list can include rows
                    // from transactions that have not committed.
                    strQuery = @"SELECT DISTINCT BV.PKVersion AS [Version] FROM BrandVersions BV WITH (NOLOCK)";
                    strQuery += Environment.NewLine + @"INNER JOIN Versions V WITH (NOLOCK) ON BV.BrandPKVersion = V.PKVersion";
                    strQuery += Environment.NewLine + @"INNER JOIN Configurators C WITH (NOLOCK) ON V.ConfiguratorID = C.ConfiguratorID";
                    // Requiring BV.PKVersion to equal BV.BrandPKVersion leaves out brand rows that
                    // point at a different version.
                    strQuery += Environment.NewLine + @"WHERE BV.PKVersion = BV.BrandPKVersion AND V.HasPKDLLListFile = 1 AND BrandID = @BrandID";
                    // The configurator type comes from the enum and is joined into the SQL as an
                    // integer, so only BrandID needs a parameter.
                    strQuery += Environment.NewLine + @"AND C.ConfiguratorType = " + (int)TormeVex.ConfiguratorTypes.PKBandSaw;

                    if(IncludeArchivedAndPurged == false)
                    {
                        // A NULL Archive counts as not archived, so rows without the flag still
                        // appear.
                        strQuery += Environment.NewLine + @"AND (V.Archive = 0 OR V.Archive IS NULL)";
                    }

                    strQuery += Environment.NewLine + @"ORDER BY BV.PKVersion DESC";
                }
                else
                {
                    strQuery = @"SELECT CPFRV.VersionNumber AS [Version] FROM CentralizedProductFilterRuleVersions CPFRV WITH (NOLOCK) WHERE BrandID = @BrandID ORDER BY CPFRV.VersionNumber DESC";
                }

                using (SqlCommand versionQuery = new SqlCommand(strQuery, conn)) 
                {
                    versionQuery.Parameters.AddWithValue("@BrandID", BrandID);

                    using (SqlDataReader rs = versionQuery.ExecuteReader())
                    {
                        while (rs.Read())
                        {
                            if (!rs.IsDBNull(0))
                            {
                                // Both queries alias their column as Version, so one read works
                                // for either branch.
                                Versions.Add((int)rs["Version"]);
                            }
                        }
                    }
                }
                return Versions;
            });
        }
        
        /// <summary>
        /// Defaults to including archived and purged versions.
        /// </summary>
        public override List<int> GetVersionsByBrand(int BrandID, VersionType RuleType)
        {
            return GetVersionsByBrand(BrandID, RuleType, true);
        }

        /// <summary>
        /// Returns the brands whose BrandVersions row at the highest PKVersion in Versions points
        /// at a version with a PK DLL list file. The MAX is taken over all of Versions, whatever
        /// the configurator. The HasPKDLLListFile = 1 test also drops brand rows that the LEFT JOIN
        /// could not match.
        /// </summary>
        public override List<int> GetBrandIDsHasPKDLLListFile()
        {
            return m_oRetry.ExecuteWithRetry((SqlConnection conn) =>
            {
                List<int> BrandIDs = new List<int>();
                
                using (SqlCommand cmd = new SqlCommand(@"SELECT DISTINCT BrandID FROM BrandVersions bv LEFT JOIN Versions v ON bv.BrandPKVersion = v.PKVersion
                                WHERE bv.pkversion = (SELECT MAX(pkversion) FROM Versions) AND HasPKDLLListFile = 1", conn))
                {
                    using (SqlDataReader rs = cmd.ExecuteReader())
                    {
                        while (rs.Read())
                        {
                            if (!rs.IsDBNull(0))
                            {
                                BrandIDs.Add((int)rs["BrandID"]);
                            }
                        }
                    }
                }
                return BrandIDs;
            });
        }

        /// <summary>
        /// Reports whether every brand row at the PKBandSaw configurator's highest PK version
        /// points at a version with a PK DLL list file. The loop stops at the first NULL or false
        /// flag; when no rows come back, the result stays true.
        /// </summary>
        public override bool AllBandsHasPKDLLListFile()
        {
            return m_oRetry.ExecuteWithRetry((SqlConnection conn) =>
            {
                bool AllHasPKDLLListFile = true;
                    
                using (SqlCommand cmd = new SqlCommand(@"SELECT v.HasPKDLLListFile FROM BrandVersions bv LEFT JOIN Versions v ON bv.BrandPKVersion = v.PKVersion
                                WHERE bv.pkversion = (SELECT MAX(pkversion) FROM Versions where Versions.ConfiguratorID = @ConfiguratorID) AND v.ConfiguratorID = @ConfiguratorID", conn))
                {
                    // The configurator ID is looked up on the same connection before the query
                    // runs. It is used both in the MAX subquery and for the joined version.
                    cmd.Parameters.AddWithValue("@ConfiguratorID", GetConfiguratorID(ConfiguratorTypes.PKBandSaw, conn));

                    using (SqlDataReader rs = cmd.ExecuteReader())
                    {
                        while (rs.Read())
                        {
                            // The NULL test must come before the cast, since casting DBNull to
                            // bool throws.
                            if (rs["HasPKDLLListFile"] == DBNull.Value)
                            {
                                AllHasPKDLLListFile = false;
                                break;
                            }
                            if (!(bool)rs["HasPKDLLListFile"])
                            {
                                AllHasPKDLLListFile = false;
                                break;
                            }
                        }
                    }
                }
                return AllHasPKDLLListFile;
            });
        }

        /// <summary>
        /// Returns true when any brand row for this PK version and brand joins to a version whose
        /// flag is set. No rows, NULL flags or false flags all give false, and rows read after a
        /// true one leave the result unchanged.
        /// </summary>
        public override bool PKBrandHasDLLListFile(System.Guid ConfiguratorID, int PKVersion, int BrandID)
        {
            return m_oRetry.ExecuteWithRetry((SqlConnection conn) =>
            {
                bool PKBrandHasDLLListFile = false;

                using (SqlCommand cmd = new SqlCommand(@"SELECT v.HasPKDLLListFile FROM BrandVersions bv JOIN Versions v ON bv.BrandPKVersion = v.PKVersion
                                WHERE bv.pkversion = @PKVersion And bv.BrandID = @BrandID", conn))
                {
                    cmd.Parameters.AddWithValue("@BrandID", BrandID);
                    cmd.Parameters.AddWithValue("@PKVersion", PKVersion);

                    using (SqlDataReader rs = cmd.ExecuteReader())
                    {
                        while (rs.Read())
                        {
                            if (rs["HasPKDLLListFile"] != DBNull.Value && (bool)rs["HasPKDLLListFile"])
                            {
                                PKBrandHasDLLListFile = true;
                            }
                        }
                    }
                }
                return PKBrandHasDLLListFile;
            });
        }

        /// <summary>
        /// Checks on the caller's connection whether a LineItemMaster row with this ID exists. One
        /// row is enough, so the result is true as soon as the first row is read.
        /// </summary>
        public bool LineItemMasterExists(Guid LineItemMasterID, SqlConnection pplusConn)
        {
            bool test = false;
            using (SqlCommand rowTest = new SqlCommand("Select LineItemMasterID from LineItemMaster where LineItemMasterid = @LineItemMasterID", pplusConn) { CommandTimeout = CommandTimeOut, CommandType = CommandType.Text })
            {
                rowTest.Parameters.AddWithValue("@LineItemMasterID", LineItemMasterID);
                SqlDataReader rs = rowTest.ExecuteReader();
                if (rs.Read())
                {
                    test = true;
                }
                rs.Close();
            }

            return test;
        }

        /// <summary>
        /// Wraps the overload that takes a connection in the retry wrapper, for callers that have
        /// no connection.
        /// </summary>
        public override bool LineItemMasterExists(System.Guid LineItemMasterID)
        {
            return m_oRetry.ExecuteWithRetry((SqlConnection conn) =>
            {
                return LineItemMasterExists(LineItemMasterID, conn);
            });
        }

        /// <summary>
        /// Saves one line item and, through recursion, its children within the caller's
        /// transaction. existingLines holds what the database already has for this master, and it
        /// decides insert versus update and which status changes are due. A null lineItem is
        /// ignored.
        /// </summary>
        private void SaveLineItem(Guid lineItemMasterID, clsLineItem lineItem, SqlConnection conn, DateTime quoteLastModified, DateTime serverTime, List<LineItemExistingData> existingLines, SqlTransaction trans)
        {
            if (lineItem == null) return;

            LineItemExistingData existingLine = null;
            if (existingLines != null)
            {
                // SingleOrDefault throws if the list holds two entries with the same LineItemID,
                // so the IDs in the list must be unique.
                existingLine = existingLines.SingleOrDefault(x => x.LineItemID == lineItem.LineItemID);
            }
            if (existingLine == null)
            {
                // A line that is not in the list gets a fresh record built from its ID, and that
                // record's values decide the branches below.
                existingLine = new LineItemExistingData(lineItem.LineItemID);
            }

            // Status changes happen before the row is written. A line that is now canceled but was
            // stored as not canceled has its inventory and status updated. A canceled line that
            // was never stored gets the Canceled manufacturing status, set before
            // FillLineItemParameters reads the item.
            if (lineItem.Canceled == CanceledStatus.Canceled)
            {
                if (existingLine.LineExists && existingLine.Canceled == CanceledStatus.NotCanceled)
                {
                    this.UpdateInventoryAndStatusForCanceledLine(lineItem, conn, trans);
                }
                if (!existingLine.LineExists)
                {
                    lineItem.ManufacturingStatus = (int)ScheduledStatus.Canceled;
                }
            }
            else if (existingLine.ManufacturingStatus == ScheduledStatus.Canceled)
            {
                // A line whose stored manufacturing status is Canceled, but which is no longer
                // canceled here, has its manufacturing status updated.
                this.UpdateLIManufacturingStatus(lineItem, conn, trans);
            }
            else if (this.AppConfig != null && this.AppConfig.SeparationMode == SeparationMode.SingleQuoting)
            {
                // This runs only in single-quoting mode, and only when neither cancel case
                // applied.
                this.UpdateCalnoVioLineItemStatuses(lineItem, conn, trans);
            }

            long? lineItemIDInt;


            // The command starts without text. The insert or update builder below fills in the
            // text from the parameters, so every column to save must be added as a parameter
            // first.
            using (SqlCommand lineItemCommand = this.CreateCommand(conn, null, CommandType.Text, trans))
            {
                SqlParameter existsParam = lineItemCommand.Parameters.AddWithValue("@LineItemID", lineItem.LineItemID);
                lineItemCommand.Parameters.AddWithValue("@LineItemMasterID", lineItemMasterID);
                lineItemCommand.Parameters.AddWithValue("@LastModified", serverTime);

                this.FillLineItemParameters(lineItemCommand, lineItem, quoteLastModified, existingLine);

                if (existingLine.LineExists == true)
                {
                    SetUpdateCommandFromParameters("LineItems", lineItemCommand, existsParam);
                }
                else
                {
                    SetInsertCommandFromParameters("LineItems", lineItemCommand);
                }
                lineItemCommand.ExecuteNonQuery();
            }
            // The hash entry is checked after the line row is saved. The stored hash code and
            // check digit are passed along with the new ones.
            if (UseUnitConfigHashing)
            {
                RemoteDataAccessSQLStatic.EnsureUnitDrawingHashEntryExists(lineItem.UnitDrawingHashCode, lineItem.UnitDrawingHashCheckDigit, lineItem.SerializedDrawingPrimesNative, conn, CommandTimeOut,
                    existingLine.UnitDrawingHashCode, existingLine.UnitDrawingHashCodeCheckDigit, trans);
            }
            SaveLineItemSchemaVersionTwoTables(lineItem, conn, quoteLastModified, trans);

            // A PO line is saved when it has data, and always for resource scheduling lines.
            if (lineItem.POLineItem.HaveData() ||
                    lineItem.ConfiguratorType == ConfiguratorTypes.ResourceScheduling)
            {
                SavePOLineItem(lineItem.POLineItem, lineItem.LineItemID, conn, trans);
            }

            //The LineItemID INT is an important piece, please be sure all pieces that have not been updated, are updated.
            lineItemIDInt = existingLine.LineItemIDInt;
            // The integer ID is looked up only when the existing data did not supply it, for
            // example for a line inserted just now.
            if (lineItemIDInt == null)
            {
                lineItemIDInt = GetLineItemIDInt(lineItem.LineItemID, conn, trans);
            }

            //Discounts
            UpdateDiscounts(lineItem, conn, quoteLastModified, trans);

            //Pricing Mods
            UpdatePricingMods(lineItem, conn, HasDeferredConversionCompleted(DeferredConversion.LineItemIDIntPart2, conn, trans) ? lineItemIDInt : null, quoteLastModified, trans);

            //Discount Codes
            UpdateDiscountCodes(lineItem, conn, quoteLastModified, trans);
                    
            //Pricing Mods Customer
            UpdatePricingModsCustomer(lineItem, conn, HasDeferredConversionCompleted(DeferredConversion.CustomerImprovements, conn, trans) ? lineItemIDInt : null, quoteLastModified, trans);

            //Line Item Managed Accessories
            UpdateLineItemManagedAccessories(lineItem, conn, trans);

            SaveLineItemSchemaIndependentFunctions(lineItem, conn, trans);           

            //Line Item Cost Mods
            UpdateCostMods(lineItem, conn, trans);

            // As with the pricing mod calls above, the integer line ID is passed only once the
            // named deferred conversion has completed; before that, the callee gets null.
            UpdateLineItemPromotions(lineItem,conn,HasDeferredConversionCompleted(DeferredConversion.LineItemIDInt, conn, trans) ? lineItemIDInt : null, trans);

            this.UpdateLineItemCustomerIntegrationData(lineItem, conn, quoteLastModified, trans);

            // The flag argument is true for a line that was not stored before, and the integer ID
            // again depends on the LineItemIDInt conversion.
            this.SaveLineItemAppliedCustomerPromotions(lineItem, conn, HasDeferredConversionCompleted(DeferredConversion.LineItemIDInt, conn, trans) ? lineItemIDInt : null, !existingLine.LineExists, quoteLastModified, trans);

            //Child Items
            foreach (clsLineItem childItem in lineItem.LineItems)
            {
                // Children share the same existingLines and transaction, so their insert-or-update
                // choice uses the snapshot read before saving began.
                SaveLineItem(lineItemMasterID, childItem, conn, quoteLastModified, serverTime, existingLines, trans);
                // The parent link is set after the child row has been saved, so the child row
                // exists when its parent ID is updated.
                UpdateLineItemParentID(childItem.LineItemID, lineItem.LineItemID, conn, trans);
            }
        }

        /// <summary>
        /// Deletes the LineItemMaster rows under a parent that are absent from childLines. The IDs
        /// are collected first, and the deletes run after the reader has closed.
        /// </summary>
        private void DeleteChildLineItemMastersNotInCollection(Guid parentLineItemMasterID, LineItemMasterList childLines, SqlConnection conn, SqlTransaction trans)
        {
            List<Guid> lineItemMastersToDelete = new List<Guid>();
            using (SqlCommand cmd = new SqlCommand("select lineitemmasterid from LineItemMaster where ParentLineItemMasterID = @ParentLineItemMasterID", conn, trans))
            {
                cmd.Parameters.AddWithValue("@ParentLineItemMasterID", parentLineItemMasterID);

                List<Guid> subItemLineItemMasterIDs = new List<Guid>();
                using (SqlDataReader rs = cmd.ExecuteReader())
                {
                    while (rs.Read())
                    {
                        subItemLineItemMasterIDs.Add(rs.GetGuid(0));
                    }
                    rs.Close();
                }

                foreach (Guid subItemLineItemMasterID in subItemLineItemMasterIDs)
                {
                    // ContainsID decides which rows to keep, so an empty childLines collection
                    // deletes every child of the parent.
                    if (childLines.ContainsID(subItemLineItemMasterID) == false)
                    {
                        lineItemMastersToDelete.Add(subItemLineItemMasterID);
                    }
                }
            }
            // we can't call DeleteLineItemMaster while the SqlDataReader is open
            // otherwise it will produce a concurrent data connection error
            foreach (Guid lineItemMasterIDToDelete in lineItemMastersToDelete)
            {
                this.DeleteLineItemMaster(conn, lineItemMasterIDToDelete, true, trans);
            }
        }

        /// <summary>
        /// Reads what LineItems already holds for one master, as LineItemExistingData entries each
        /// marked LineExists. With onlyIDs set, only the IDs are filled in; otherwise the cancel
        /// state, manufacturing status, drawing hash and creator flag are read too.
        /// </summary>
        private List<LineItemExistingData> GetExistingLineItems(Guid lineItemMasterID, SqlConnection conn, bool onlyIDs, SqlTransaction trans)
        {
            List<LineItemExistingData> retVal = new List<LineItemExistingData>();

            string query;
            // Before the LineItemIDInt conversion has completed, a NULL column takes its place, so
            // LineItemIDInt stays at ordinal 1 and the later ordinals do not shift.
            if (this.HasDeferredConversionCompleted(DeferredConversion.LineItemIDInt, conn, trans))
            {
                query = "SELECT LineItemID, LineItemIDInt";
            }
            else
            {
                query = "SELECT LineItemID, NULL AS LineItemIDInt";
            }
            if (!onlyIDs)
            {
                query += ", CanceledTiny, ManufacturingStatus, UnitDrawingHashCode, UnitDrawingHashCodeCheckDigit, CreatedByInternalUser";
            }
            query += " FROM LineItems WHERE LineItemMasterID = @LineItemMasterID";

            using (SqlCommand mainTestCommand = this.CreateCommand(conn, query, CommandType.Text, trans))
            {
                mainTestCommand.Parameters.AddWithValue("@LineItemMasterID", lineItemMasterID);

                using (SqlDataReader rs = mainTestCommand.ExecuteReader())
                {
                    while (rs.Read())
                    {
                        LineItemExistingData existingLine = new LineItemExistingData(rs.GetGuid(0));
                        existingLine.LineExists = true;
                        existingLine.LineItemIDInt = rs.IsDBNull(1) ? (long?)null : rs.GetInt64(1);
                        if (!onlyIDs)
                        {
                            // Convert.ToInt32 handles these columns even if they come back as
                            // smaller integer types that GetInt32 would not read. NULL becomes 0
                            // for both enums.
                            existingLine.Canceled = (CanceledStatus)(rs.IsDBNull(2) ? 0 : Convert.ToInt32(rs[2]));
                            existingLine.ManufacturingStatus = (ScheduledStatus)(rs.IsDBNull(3) ? 0 : Convert.ToInt32(rs[3]));
                            // A NULL hash code stays null and a NULL check digit becomes 0. A NULL
                            // creator flag stays null, so callers can tell an unknown value from
                            // false.
                            existingLine.UnitDrawingHashCode = rs.IsDBNull(4) ? null : rs.GetString(4);
                            existingLine.UnitDrawingHashCodeCheckDigit = rs.IsDBNull(5) ? 0 : rs.GetInt32(5);
                            existingLine.CreatedByInternalUser = rs.IsDBNull(6) ? (bool?)null : Convert.ToBoolean(rs[6]);
                        }
                        retVal.Add(existingLine);
                    }
                }
            }
            return retVal;
        }
        
        /// <summary>
        /// Deletes the FaxQueueSecondary row with the matching ID in the caller's transaction; when
        /// no row matches, nothing is deleted and no error is raised.
        /// </summary>
        private void DeleteFaxQueueSecondary(Guid FaxQueueID, SqlConnection pplusConn, SqlTransaction trans)
        {
            using (SqlCommand deleteRow = new SqlCommand("delete from FaxQueueSecondary where ID = @ID", pplusConn, trans))
            {
                deleteRow.Parameters.AddWithValue("@ID", FaxQueueID);
                deleteRow.ExecuteNonQuery();                
            }            
        }
    }
}
