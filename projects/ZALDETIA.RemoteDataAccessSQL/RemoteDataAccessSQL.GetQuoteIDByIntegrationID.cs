/*
 * Provides quote data access for the SQL-backed remote layer: small lookups against Quotes and
 * LineItemMaster, loading the latest configurator versions with language-specific preferences and
 * global changes, and saving a whole quote. Every query runs through m_oRetry.ExecuteWithRetry,
 * which supplies the connection and, for saves, a transaction; most lookups also hold
 * m_oLockObject. A save starts at the public AddSmartQuote and AddQuote overloads and runs in one
 * retried delegate that checks the archive and then calls SaveQuote. SaveQuote reads the existing
 * row through GetExistingQuote, then writes the header rows, child tables and history in a fixed
 * order on the connection and transaction it was given.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Globalization;
using System.Linq;
using System.Web;
using TormeVex;
using TormeVex.Commissions;
using TormeVex.Custom;
using TormeVex.Quotation;
using TormeVex.Quotation.Commissions;
using TormeVex.Specification;
using TormeVex.StockUnit;
using TormeVex.UpdatePKBusinessLogic;
using TormeVex.UpdatePKBusinessLogic.StockUnit;
using TormeVex.VendorMapping;
using TormeVex.WebServices;
using ZALDETIA.DataAccess.Helper;
using ZALDETIA.IDataAccess;
using ZALDETIA.Data.SqlClient;
using WeltaRia;
using ZALDETIA.RemoteDataAccessSQL.Commissions;
using ZALDETIA.RemoteDataAccessSQL.RemoteDataAccessSQLResources;
using ZALDETIA.RemoteDataAccessSQL.Extensions;
using ZALDETIA.RemoteDataAccessSQL.Workflow;
using ZALDETIA.ResourceSchedulingDataAccess;
using ZALDETIA.ServiceBroker;
using ZALDETIA.User;
using BaseCampIntegrationLibrary;
using Calendar;
using LogUtility;
using Newtonsoft.Json;
using ResourceSchedulingClassLibrary;
using FENMERO.ParadigmSqlRetry.SqlServer;
using Logging = TormeVex.Logging;

namespace ZALDETIA.RemoteDataAccessSQL
{
    public partial class RemoteDataAccessSQL : ARemoteDataAccessSQL
    {
        #region Quotes

        /// <summary>
        /// Returns the QuoteID of the first row whose IntegrationID matches, or Guid.Empty when
        /// none does; returnValue is declared inside the delegate, so each retry attempt starts
        /// again from Guid.Empty.
        /// </summary>
        public override Guid GetQuoteIDByIntegrationID(string IntegrationID)
        {
            lock (m_oLockObject)
            {
                return m_oRetry.ExecuteWithRetry(conn =>
                {
                    var returnValue = Guid.Empty;
                    using (SqlCommand DAQuote = new SqlCommand("Select QuoteID from Quotes where IntegrationID = @IntegrationID", conn))
                    {
                        // The parameter's SQL type comes from GetVarCharType for this connection
                        // string and its size is 50, so a string longer than 50 characters is
                        // truncated before it is compared.
                        var integrationIDParam = new SqlParameter("@IntegrationID", ParadigmPlus.DetermineI18NStatus.GetVarCharType(ConnectionString), 50) { Value = IntegrationID };
                        DAQuote.Parameters.Add(integrationIDParam);

                        // CommandTimeOut bounds this query; a timeout is raised as a SqlException
                        // inside the retry delegate.
                        DAQuote.CommandTimeout = CommandTimeOut;
                        DAQuote.CommandType = CommandType.Text;
                        using (var dr = DAQuote.ExecuteReader())
                        {
                            // Only the first row is read; if several quotes share an
                            // IntegrationID, the one returned depends on the order SQL Server
                            // yields, since the query has no ORDER BY.
                            if (dr.Read())
                            {
                                returnValue = dr.GetGuid(0);
                            }
                        }
                    }
                    return returnValue;
                });
            }
        }

        /// <summary>
        /// Runs the same query as GetQuoteIDByIntegrationID but reports only whether any row came
        /// back, for callers that don't need the ID itself.
        /// </summary>
        public override Boolean QuoteIntegrationIDExists(string IntegrationID)
        {
            lock (m_oLockObject)
            {
                return m_oRetry.ExecuteWithRetry(conn =>
                {
                    var returnValue = false;
                    using (SqlCommand DAQuote = new SqlCommand("Select QuoteID from Quotes where IntegrationID = @IntegrationID", conn))
                    {
                        var integrationIDParam = new SqlParameter("@IntegrationID", ParadigmPlus.DetermineI18NStatus.GetVarCharType(ConnectionString), 50) { Value = IntegrationID };
                        DAQuote.Parameters.Add(integrationIDParam);

                        DAQuote.CommandTimeout = CommandTimeOut;
                        DAQuote.CommandType = CommandType.Text;
                        using (var dr = DAQuote.ExecuteReader())
                        {
                            if (dr.Read())
                            {
                                returnValue = true;
                            }
                        }
                    }
                    return returnValue;
                });
            }
        }

        /// <summary>
        /// Checks for a quote by primary key; unlike the other lookups here it does not take
        /// m_oLockObject, and AddWithValue infers a uniqueidentifier parameter from the Guid.
        /// </summary>
        public override Boolean QuoteExists(Guid quoteID)
        {
            var returncode = false;
            return m_oRetry.ExecuteWithRetry(conn =>
            {
                using (SqlCommand sqlCMD = new SqlCommand("Select 1 from Quotes where QuoteID = @QuoteID", conn))
                {
                    sqlCMD.Parameters.AddWithValue("@QuoteID", quoteID);

                    sqlCMD.CommandTimeout = CommandTimeOut;
                    sqlCMD.CommandType = CommandType.Text;
                    using (SqlDataReader dr = sqlCMD.ExecuteReader())
                    {
                        if (dr.Read())
                        {
                            returncode = true;
                        }
                    }
                }

                return returncode;
            });
        }

        /// <summary>
        /// Looks up by QuoteNumber with a fixed VarChar(50) parameter rather than the
        /// connection-dependent type used for IntegrationID, so numbers longer than 50 characters
        /// are truncated before comparison.
        /// </summary>
        public override Boolean QuoteExists(string QuoteNumber)
        {
            lock (m_oLockObject)
            {
                Boolean returncode = false;
                return m_oRetry.ExecuteWithRetry(conn =>
                {
                    using (SqlCommand sqlCMD = new SqlCommand("Select QuoteID from Quotes where QuoteNumber = @QuoteNumber", conn))
                    {
                        var quoteNumberParam = new SqlParameter("@QuoteNumber", SqlDbType.VarChar, 50) { Value = QuoteNumber };
                        sqlCMD.Parameters.Add(quoteNumberParam);

                        sqlCMD.CommandTimeout = CommandTimeOut;
                        sqlCMD.CommandType = CommandType.Text;
                        using (SqlDataReader dr = sqlCMD.ExecuteReader())
                        {
                            if (dr.Read())
                            {
                                returncode = true;
                            }
                        }
                    }
                    return returncode;
                });
            }
        }

        /// <summary>
        /// True when the quote already has a LineItemMaster row with that LineNumber; both
        /// parameters are typed explicitly as uniqueidentifier and int, so no type is inferred.
        /// </summary>
        public override Boolean QuoteLineNumberExists(Guid quoteID, int lineNumber)
        {
            lock (m_oLockObject)
            {
                Boolean returncode = false;
                return m_oRetry.ExecuteWithRetry(conn =>
                {
                    const string sqlQuery =
                        "SELECT 1 FROM LineItemMaster LIM WHERE LIM.QuoteID = @QuoteID AND LIM.LineNumber = @LineNumber";

                    using (SqlCommand sqlCMD = new SqlCommand(sqlQuery, conn))
                    {
                        var quoteParam = new SqlParameter("@QuoteID", SqlDbType.UniqueIdentifier) { Value = quoteID };
                        sqlCMD.Parameters.Add(quoteParam);

                        var lineNumberParam = new SqlParameter("@LineNumber", SqlDbType.Int) { Value = lineNumber };

                        sqlCMD.Parameters.Add(lineNumberParam);

                        sqlCMD.CommandTimeout = CommandTimeOut;
                        sqlCMD.CommandType = CommandType.Text;
                        using (SqlDataReader dr = sqlCMD.ExecuteReader())
                        {
                            if (dr.Read())
                            {
                                returncode = true;
                            }
                        }
                    }
                    return returncode;
                });
            }
        }

        /// <summary>
        /// The three shorter overloads all funnel into GetAllConfigurators(bool, int?); with no
        /// arguments, test PKs are excluded and a null LCID is passed, which the full overload
        /// replaces with the current culture's LCID.
        /// </summary>
        public override ConfiguratorStructList GetAllConfigurators()
        {
            return GetAllConfigurators(null);
        }

        public override ConfiguratorStructList GetAllConfigurators(int? LCID)
        {
            return GetAllConfigurators(false, LCID);
        }

        public override ConfiguratorStructList GetAllConfigurators(Boolean IncludeTestPK)
        {
            return GetAllConfigurators(IncludeTestPK, null);
        }

        /// <summary>
        /// Get all the list of configurators that are published.
        /// Uses the client current language id.
        /// </summary>
        /// <returns></returns>
        public override ConfiguratorStructList GetAllConfigurators(Boolean IncludeTestPK, int? LCID)
        {
            // If the app config has CheckForTranslatedPrefsGlobalChanges set to false, set the LCID to -1
            // so the shell will load the in-database system pref and GCs (rather than the translated version)
            if (AppConfig != null && !AppConfig.CheckForTranslatedPrefsGlobalChanges)
            {
                // -1 is the marker the rest of the method checks to pick the query texts without
                // the TranslatedPrefsAndGCs join and to read only the untranslated columns; it
                // overrides any LCID the caller passed.
                LCID = -1;
            }
            // Otherwise, if not specified, use the current culture's LCID
            else if(!LCID.HasValue)
            {
                // For example, a thread culture of fr-FR gives 1036, which is then sent as @LCID
                // to select that language's row in TranslatedPrefsAndGCs.
                LCID = System.Globalization.CultureInfo.CurrentCulture.LCID;
            }

            // Each retry attempt builds the SQL text and a new ConfiguratorStructList from
            // scratch, so a failed attempt leaves no partial rows in the list finally returned.
            return m_oRetry.ExecuteWithRetry(conn =>
            {
                string sql1;
                ConfiguratorStructList oReturn = new ConfiguratorStructList();
                // Test PKs are included only when they are requested and the user's security also
                // grants InternalTestPK; otherwise the filtered query below is used, even when
                // IncludeTestPK is true.
                if (IncludeTestPK && ZALDETIA.User.UserSecurityParser.ValidateSecurity(GetUserSecurity(), "InternalTestPK"))
                {
                    sql1 = "SELECT     Configurators.ConfiguratorID, Configurators.ConfiguratorName, Configurators.ConfiguratorType, Configurators.AssemblyName, ";
                    sql1 += " Configurators.ClassName, Configurators.LastUpdateCheck, Configurators.TTL, Versions.Version, Versions.VersionID, ";
                    sql1 += "Versions.PKVersion, ";
                    if (LCID == -1)
                    {
                        sql1 += " Versions.WorkingPath, Configurators.GlobalChanges, Configurators.Preferences, Configurators.GlobalChangesSeries, ";
                        sql1 += " Versions.LocalDataAccessType, versions.IncrementalPKType, versions.CompiledPKDLLType";
                        sql1 += " FROM         Configurators INNER JOIN";
                        sql1 += " Versions ON Configurators.ConfiguratorID = Versions.ConfiguratorID";
                        // For each configurator, keeps only the Versions row whose PKVersion
                        // equals that configurator's highest PKVersion, with no filter on pktype,
                        // so a test version can be the one returned.
                        sql1 += " WHERE     (Versions.PKVersion =";
                        sql1 += " (SELECT     MAX(pkversion)";
                        sql1 += " FROM          versions";
                        sql1 += " WHERE      versions.configuratorid = configurators.ConfiguratorID))";
                        sql1 += " ORDER BY Configurators.fldOrder";
                    }
                    else
                    {
                        sql1 += " Versions.WorkingPath, Configurators.GlobalChanges, TranslatedPrefsAndGCs.GlobalChanges AS TranslatedGlobalChanges, Configurators.Preferences, TranslatedPrefsAndGCs.Preferences AS TranslatedPreferences, Configurators.GlobalChangesSeries, ";
                        sql1 += " Versions.LocalDataAccessType, versions.IncrementalPKType, versions.CompiledPKDLLType";
                        sql1 += " FROM         Configurators INNER JOIN";
                        sql1 += " Versions ON Configurators.ConfiguratorID = Versions.ConfiguratorID";
                        // The LEFT JOIN keeps configurators that have no translation for @LCID;
                        // their translated columns come back as DBNull and the reader loop falls
                        // back to the base columns.
                        sql1 += " LEFT JOIN TranslatedPrefsAndGCs";
                        sql1 += " ON TranslatedPrefsAndGCs.ConfiguratorID = Configurators.ConfiguratorID AND TranslatedPrefsAndGCs.LCID = @LCID";
                        sql1 += " WHERE     (Versions.PKVersion =";
                        sql1 += " (SELECT     MAX(pkversion)";
                        sql1 += " FROM          versions";
                        sql1 += " WHERE      versions.configuratorid = configurators.ConfiguratorID))";
                        sql1 += " ORDER BY Configurators.fldOrder";
                    }
                }
                else
                {
                    sql1 = "SELECT     Configurators.ConfiguratorID, Configurators.ConfiguratorName, Configurators.ConfiguratorType, Configurators.AssemblyName, ";
                    sql1 += "   Configurators.ClassName, Configurators.LastUpdateCheck, Configurators.TTL, Versions.Version, Versions.VersionID, ";
                    sql1 += "Versions.PKVersion, ";
                    if (LCID == -1)
                    {
                        sql1 += "   Versions.WorkingPath, Configurators.GlobalChanges, Configurators.Preferences, Configurators.GlobalChangesSeries, ";
                        sql1 += "   Versions.LocalDataAccessType, versions.IncrementalPKType, versions.CompiledPKDLLType ";
                        sql1 += " FROM         Configurators INNER JOIN ";
                        sql1 += "   Versions ON Configurators.ConfiguratorID = Versions.ConfiguratorID ";
                        sql1 += " WHERE     (Versions.PKVersion = ";
                        sql1 += "      (SELECT     MAX(pkversion) ";
                        sql1 += "        FROM          versions ";
                        // Here the MAX is taken only over versions whose pktype is 0, 3 or NULL,
                        // so a newer version of any other pktype is never selected. Example:
                        // PKVersion 5 with pktype 0 and PKVersion 6 with pktype 1 yield version 5.
                        sql1 += " WHERE      versions.configuratorid = configurators.ConfiguratorID AND (versions.pktype = 0 OR ";
                        sql1 += " versions.pktype IS NULL or versions.pktype = 3))) ";
                        sql1 += " ORDER BY Configurators.fldOrder ";
                    }
                    else
                    {
                        sql1 += "   Versions.WorkingPath, Configurators.GlobalChanges, TranslatedPrefsAndGCs.GlobalChanges AS TranslatedGlobalChanges, Configurators.Preferences, TranslatedPrefsAndGCs.Preferences AS TranslatedPreferences, Configurators.GlobalChangesSeries, ";
                        sql1 += "   Versions.LocalDataAccessType, versions.IncrementalPKType, versions.CompiledPKDLLType ";
                        sql1 += " FROM         Configurators INNER JOIN ";
                        sql1 += "   Versions ON Configurators.ConfiguratorID = Versions.ConfiguratorID ";
                        sql1 += " LEFT JOIN TranslatedPrefsAndGCs";
                        sql1 += " ON TranslatedPrefsAndGCs.ConfiguratorID = Configurators.ConfiguratorID AND TranslatedPrefsAndGCs.LCID = @LCID ";
                        sql1 += " WHERE     (Versions.PKVersion = ";
                        sql1 += "      (SELECT     MAX(pkversion) ";
                        sql1 += "        FROM          versions ";
                        sql1 += " WHERE      versions.configuratorid = configurators.ConfiguratorID AND (versions.pktype = 0 OR ";
                        sql1 += " versions.pktype IS NULL or versions.pktype = 3))) ";
                        sql1 += " ORDER BY Configurators.fldOrder ";
                    }
                }

                using (var oConfigCMD1 = new SqlCommand(sql1, conn))
                {
                    oConfigCMD1.CommandTimeout = CommandTimeOut;
                    oConfigCMD1.CommandType = CommandType.Text;
                    oConfigCMD1.Parameters.AddWithValue("@ConfigID", GetConfiguratorID(ConfiguratorTypes.ProductType, conn).ToString());
                    oConfigCMD1.Parameters.AddWithValue("@LCID", LCID);

                    using (var oConfigReader1 = oConfigCMD1.ExecuteReader())
                    {
                        // Builds one ConfiguratorStruct per returned row, in
                        // Configurators.fldOrder order; the required columns are cast directly, so
                        // a DBNull in any of them throws InvalidCastException and ends the whole
                        // call.
                        while (oConfigReader1.Read())
                        {
                            ConfiguratorStruct oConfig = new ConfiguratorStruct();
                            oConfig.AssemblyName = (String)oConfigReader1["AssemblyName"];
                            oConfig.ClassName = (String)oConfigReader1["ClassName"];
                            oConfig.ConfiguratorID = (Guid)oConfigReader1["ConfiguratorID"];
                            oConfig.ConfiguratorName = (String)oConfigReader1["ConfiguratorName"];
                            oConfig.LastUpdateCheck = (DateTime)oConfigReader1["LastUpdateCheck"];
                            oConfig.TTL = (Int32)oConfigReader1["TTL"];
                            oConfig.VersionNumber = (Int32)oConfigReader1["Version"];
                            oConfig.Version = (Guid)oConfigReader1["VersionID"];
                            oConfig.WorkingPath = (String)oConfigReader1["WorkingPath"];
                            oConfig.PKVersion = (Int32)oConfigReader1["PkVersion"];
                            oConfig.ConfiguratorType = (Int32)oConfigReader1["ConfiguratorType"];
                            // These three type columns may be NULL; when they are, the struct
                            // keeps its default value for that field.
                            if (oConfigReader1["IncrementalPKType"] != DBNull.Value)
                            {
                                oConfig.IncrementalPKType = (Int32)oConfigReader1["IncrementalPKType"];
                            }
                            if (oConfigReader1["CompiledPKDLLType"] != DBNull.Value)
                            {
                                oConfig.CompiledPKDLLType = (Int32)oConfigReader1["CompiledPKDLLType"];
                            }
                            if (oConfigReader1["LocalDataAccessType"] != DBNull.Value)
                            {
                                oConfig.LocalDataAccessType = (Int32)oConfigReader1["LocalDataAccessType"];
                            }
                            // The PK version XML and the brand version map are fetched for each
                            // row from its configurator type and PK version, and BrandIDs is a new
                            // list holding that map's keys.
                            oConfig.PKVersionXML = GetPKVersionXML(oConfig.ConfiguratorType, oConfig.PKVersion);
                            oConfig.BrandPKVersionInformation = GetBrandPKVersions(oConfig.ConfiguratorType, oConfig.PKVersion);
                            oConfig.BrandIDs = new List<int>(oConfig.BrandPKVersionInformation.Keys);
                            if (LCID == -1)
                            {
                                if (oConfigReader1["GlobalChanges"] != DBNull.Value)
                                {
                                    oConfig.GlobalChanges = (String)oConfigReader1["GlobalChanges"];
                                }
                                else
                                {
                                    oConfig.GlobalChanges = "";
                                }
                            }
                            else
                            {
                                // A translated value is used only when it is present and
                                // non-empty; an empty translation falls back to the base column,
                                // and a DBNull base column gives "". Example:
                                // TranslatedGlobalChanges "" with GlobalChanges "X" gives "X".
                                if (oConfigReader1["TranslatedGlobalChanges"] != DBNull.Value
                                    && oConfigReader1["TranslatedGlobalChanges"].ToString() != "")
                                {
                                    oConfig.GlobalChanges = (String) oConfigReader1["TranslatedGlobalChanges"];
                                }
                                else if (oConfigReader1["GlobalChanges"] != DBNull.Value)
                                {
                                    oConfig.GlobalChanges = (String) oConfigReader1["GlobalChanges"];
                                }
                                else
                                {
                                    oConfig.GlobalChanges = "";
                                }
                            }
                            if (LCID == -1)
                            {
                                if (oConfigReader1["Preferences"] != DBNull.Value)
                                {
                                    oConfig.Preferences = (String)oConfigReader1["Preferences"];
                                }
                                else
                                {
                                    oConfig.Preferences = "";
                                }
                            }
                            else
                            {
                                // Preferences use the same fallback as GlobalChanges: a non-empty
                                // translation, else the base value, else "".
                                if (oConfigReader1["TranslatedPreferences"] != DBNull.Value
                                    && oConfigReader1["TranslatedPreferences"].ToString() != "")
                                {
                                    oConfig.Preferences = (String)oConfigReader1["TranslatedPreferences"];
                                }
                                else if (oConfigReader1["Preferences"] != DBNull.Value)
                                {
                                    oConfig.Preferences = (String)oConfigReader1["Preferences"];
                                }
                                else
                                {
                                    oConfig.Preferences = "";
                                }
                            }
                            // GlobalChangesSeries has no translated form, so it is read the same
                            // way for every LCID, and DBNull becomes "".
                            if (oConfigReader1["GlobalChangesSeries"] != DBNull.Value)
                            {
                                oConfig.GlobalChangesSeries = (String)oConfigReader1["GlobalChangesSeries"];
                            }
                            else
                            {
                                oConfig.GlobalChangesSeries = "";
                            }
                            oReturn.Add(oConfig);
                        }
                    }
                }
                return oReturn;
            });
        }

        #region Save Quote

        #region Quote Save/Add specific methods

        /// <summary>
        /// Main save entry point; the archive check and SaveQuote run in one retried delegate on
        /// its connection and transaction, and the out values are copied only after
        /// ExecuteWithRetry returns without throwing.
        /// </summary>
        public override void AddSmartQuote(clsQuotation quote, HistoryAction? overrideHistoryAction, out Guid quoteHistoryID, out Boolean wasLikelyFirstSave, out DateTime quoteLastModified,out DateTime existingQuoteLastModified)
        {
                // Using temp values above becuase if out parameters are updated here the out variables
                // are updated for any failed retry attempts.
                Exception oArchiveException = null;
                Guid quoteHistoryIDtemp;
                Boolean wasLikelyFirstSavetemp;
                DateTime quoteLastModifiedtemp;
                DateTime existingQuoteLastModifiedtemp;
            // The out parameters get defaults first so that they are assigned even when an
            // exception leaves the method.
            wasLikelyFirstSave = false;
            quoteHistoryID = Guid.Empty;
            quoteLastModified = DateTime.MinValue;
            existingQuoteLastModified = DateTime.MinValue;
            try
            {
                quoteHistoryIDtemp = Guid.Empty;
                wasLikelyFirstSavetemp = false;
                quoteLastModifiedtemp = DateTime.MinValue;
                existingQuoteLastModifiedtemp = DateTime.MinValue;

                // !!!!! Make sure to use "oConn" for all SQLCommand, SQLDataAdapter objects in this method and any sub methods.
                // Otherwise can cause "deadlocked" thread.
                // Usually we do not have to worry about this cause we use the ExecuteWithRetry, but here we need to do some saving first
                // so we need to pass the connection into the save method. Just don't accidentally use the global connection.

                m_oRetry.ExecuteWithRetry((oConn, trans) =>
                {
                    // First, verify quote exists in archive
                    if (QuoteExistsInArchive(quote.QuotationID, oConn, trans))
                    {
                        // The archive message includes the archive date, read by
                        // GetQuoteArchiveDate from the quote ID alone; the exception is only
                        // stored here and thrown after the retry, so it is not retried and is not
                        // wrapped in QuoteSaveExceptionMessage.
                        oArchiveException = new Exception(string.Format(Strings.QuoteArchivedExceptionMessage,
                                                                        GetQuoteArchiveDate(quote.QuotationID).ToShortDateString()));
                        return;
                    }

                    // SaveQuote receives oConn and trans so that all its writes share this
                    // attempt's transaction; its results go into the temp variables, not the out
                    // parameters.
                    SaveQuote(quote, overrideHistoryAction, out quoteHistoryIDtemp, out wasLikelyFirstSavetemp, out quoteLastModifiedtemp, oConn, trans, out existingQuoteLastModifiedtemp);
                });
                // When the archive check returned early, these copies still hold the defaults set
                // above (Guid.Empty, false, DateTime.MinValue).
                quoteHistoryID = quoteHistoryIDtemp;
                wasLikelyFirstSave = wasLikelyFirstSavetemp;
                quoteLastModified = quoteLastModifiedtemp;
                existingQuoteLastModified = existingQuoteLastModifiedtemp;
            }
            catch (Exception oEx)
            {
                // Any failure from the retry, including one thrown by SaveQuote or its helpers,
                // reaches the caller with QuoteSaveExceptionMessage as its message and the
                // original exception as InnerException.
                throw new Exception(Strings.QuoteSaveExceptionMessage, oEx);
            }

            // Thrown after the try/catch so the archive message reaches the caller directly rather
            // than as an inner exception.
            if (oArchiveException != null)
            {
                throw oArchiveException;
            }

        }

        #region New methods with integrated history

        /// <summary>
        /// Writes one quote and everything attached to it using only conn and trans. The order
        /// matters: the existing row is read before anything is written, and the previous history
        /// XML is loaded before the Quotes row changes. Header rows go in before children, parents,
        /// price items and the other tables, and history is generated last so it can compare the
        /// saved state with prevHistoryXml.
        /// </summary>
        private void SaveQuote(clsQuotation quote, HistoryAction? overrideHistoryAction, out Guid quoteHistoryID,
            out Boolean wasLikelyFirstSave, out DateTime quoteLastModified, SqlConnection conn, SqlTransaction trans, out DateTime existingQuoteLastModified)
        {
            wasLikelyFirstSave = false;
            quoteHistoryID = Guid.Empty;
            quoteLastModified = DateTime.MinValue;

             // Is this truly the first QuoteSave for this quote?
            // This is a speed improvement in 30.22
            QuoteExistingData existingData = GetExistingQuote(quote.QuotationID, conn, trans);
            // A save counts as likely first when no Quotes row exists or when QuoteExistingData
            // reports the stored row as a stub.
            wasLikelyFirstSave = !existingData.QuoteExists || existingData.QuoteSeemsLikeStub;

            quoteLastModified = existingData.NewQuoteLastModified;
            existingQuoteLastModified = existingData.ExistingQuoteLastModified;
           
            // Update ProjectInfo
            SaveProjectInfo(quote);

            // Verify user quote number
            if (string.IsNullOrEmpty(quote.UserQuoteNumber))
            {
                // A blank user quote number is filled from the stored QuoteNumber when there is
                // one, and only otherwise from GetNextQuoteNumber, so re-saving a quote that
                // already has a number keeps it.
                if (string.IsNullOrEmpty(existingData.QuoteNumber))
                {
                    quote.UserQuoteNumber = GetNextQuoteNumber();
                }
                else
                {
                    quote.UserQuoteNumber = existingData.QuoteNumber;
                }
            }

            // Ensure LastServerUpdate is not out of date.
            if (quote.LastServerUpdate < existingData.LastServerUpdate)
            {
                // LastServerUpdate only moves forward: an older value on the incoming quote is
                // raised to the stored one, and a newer one is kept.
                quote.LastServerUpdate = existingData.LastServerUpdate;
            }

            // Load Database History
            string prevHistoryXml;
            if (existingData.QuoteExists)
            {
                // The previous history XML is taken before the Quotes row is overwritten, because
                // GenerateQuoteHistory later compares the new history with it.
                prevHistoryXml = LoadOrCreateQuoteHistoryXML(quote.QuotationID, existingData, conn, trans);
                // Clearing HistoryXMLComp means that FillQuoteParameters and
                // SaveQuoteSchemaIndependentFunctions, which receive existingData later, no longer
                // see the compressed bytes.
                existingData.HistoryXMLComp = null;
            }
            else
            {
                // A new quote has no earlier history, so the later comparison starts from an empty
                // string.
                prevHistoryXml = string.Empty;
            }

            // Update Quotes table and UpdateQuoteErrorStatusAndMessage
            using (SqlCommand cmd = CreateCommand(conn, null, CommandType.Text, trans))
            {
                // @QuoteID is added before FillQuoteParameters, and the same parameter object is
                // passed to SetUpdateCommandFromParameters as the key parameter.
                SqlParameter quoteIDParam = cmd.Parameters.AddWithValue("@QuoteID", quote.QuotationID);
                FillQuoteParameters(cmd, quote, existingData);
                // Update or insert is chosen from the existence flag read at the start of
                // SaveQuote; the table is not queried again here.
                if (existingData.QuoteExists)
                {
                    SetUpdateCommandFromParameters("Quotes", cmd, quoteIDParam);
                }
                else
                {
                    SetInsertCommandFromParameters("Quotes", cmd);
                }
                cmd.ExecuteNonQuery();
            }
            
            // The error status and message are written by a separate static helper on the same
            // connection and transaction, after the Quotes row has been inserted or updated.
            RemoteDataAccessSQLStatic.UpdateQuoteErrorStatusAndMessage(quote.QuotationID, quote.QuoteError, quote.QuoteErrorMessage,
                CommandTimeOut, conn, trans);

            // Update Quotes2
            using (SqlCommand cmd = CreateCommand(conn, null, CommandType.Text, trans))
            {
                SqlParameter quoteIDParam = cmd.Parameters.AddWithValue("@QuoteID", quote.QuotationID);

                // Check for existence in Quotes2 since it is a new table.
                cmd.CommandText = "SELECT 1 FROM Quotes2 WHERE QuoteID = @QuoteID";
                // ExecuteScalar returns null when no row matches, so a non-null result means
                // Quotes2 already holds this quote; the same command is then filled with the
                // column parameters and given its update or insert statement.
                bool existsInQuote2 = cmd.ExecuteScalar() != null;
                // Quotes2 is stamped with quoteLastModified, which was taken from
                // existingData.NewQuoteLastModified at the top of SaveQuote.
                FillQuotes2Parameters(cmd, quote, quoteLastModified);
                if (existsInQuote2)
                {
                    SetUpdateCommandFromParameters("Quotes2", cmd, quoteIDParam);
                }
                else
                {
                    SetInsertCommandFromParameters("Quotes2", cmd);
                }
                cmd.ExecuteNonQuery();
            }

            // Cleared once both header rows, Quotes and Quotes2, have been written.
            quote.LastQuoteHeaderChange = DateTime.MinValue;

            // Update quote children (including child packages)
            UpdateQuoteChildren(quote, conn, existingData.NewQuoteLastModified, trans);

            // Update quote parents
            UpdateQuoteParents(quote, conn, existingData.NewQuoteLastModified, trans);

            // Update Price Items
            UpdatePriceItems(quote, conn, trans);

            // Like the child and parent updates before it, this receives
            // existingData.NewQuoteLastModified, so the rows written in one save carry the same
            // timestamp.
            SaveQuoteRowSchemaVersionTwoTables(quote, conn, existingData.NewQuoteLastModified, trans);

            // Quote children independent of schemaVersion

            // Save the schema agnostic tables, like extra item properties.
            SaveQuoteSchemaIndependentFunctions(quote, conn, existingData, trans);

            // Save setup charges here so the UI doesn't have to resolve the potential for duplicates.
            SaveSetupCharges(quote.SetupCharges, quote.QuotationID, conn, trans);

            // Warranty info is saved only when it contains data; otherwise this step writes
            // nothing for it.
            if (quote.WarrantyInfo.ContainsData)
            {
                SaveQuoteWarrantyInfo(quote, conn, trans);
            }

            SaveQuoteAccessoriesManaged(quote, conn, trans);

            // The custom stored procedure runs only when the app config names one, and it runs
            // inside the same transaction.
            if (AppConfig != null && AppConfig.CustomStoredProcedureToExecuteOnSQLSave != string.Empty)
            {
                ExecuteCustomStoredProcedureOnSQLSave(quote, conn, trans);
            }

            // An order-hold release entry is recorded only for an existing quote flagged
            // ForceReorderFromVendor, and it is saved before the main history entry below.
            if (existingData.QuoteExists && quote.ForceReorderFromVendor)
            {
                HistoryEntry orderHoldRecord = new HistoryEntry
                {
                    HistoryAction = HistoryAction.DeniedOrderReportedHoldRelease,
                    ID = Guid.NewGuid(),
                    QuoteID = quote.QuotationID,
                    Note = "Vendor system sync issue � forced to re-order"
                };
                SaveQuoteHistory(orderHoldRecord, conn, existingData.NewQuoteLastModified, trans);
            }

            // The new history XML is built and stored first, then GenerateQuoteHistory compares it
            // with prevHistoryXml to build the HistoryEntry. The ID returned by SaveQuoteHistory
            // is both the out value and the parent ID passed to the deleted-line history below.
            HistoryXMLCreation oHX = new HistoryXMLCreation(this, AppConfig);
            QuoteHistory oQH = oHX.CreateQuoteHistoryXML(quote, conn, trans);
            SaveQuoteHistoryXML(quote.QuotationID, oQH.GetSerialization(), conn, trans);
            HistoryEntry hist = oHX.GenerateQuoteHistory(quote, oQH, prevHistoryXml, overrideHistoryAction, conn, trans);
            quoteHistoryID = SaveQuoteHistory(hist, conn,  existingData.NewQuoteLastModified, trans);

            // Post-processing if we weren't saving a new quote
            if (existingData.QuoteExists)
            {
                // Save LineItemMaster Deleted History
                List<HistoryEntryLineItem> lisDeleteLineItemHistory = oHX.GenerateDeletedLineItemMasterHistory(quote, quoteHistoryID, conn, trans);

                // Each deleted-line record goes to the line item history writer or to the
                // LineItemMaster history writer, depending on its LineItemHistoryType.
                foreach (HistoryEntryLineItem history in lisDeleteLineItemHistory)
                {
                    if (history.LineItemHistoryType == LineItemHistoryTypes.LineItem)
                    {
                        SaveLineItemHistory(history, conn, existingData.NewQuoteLastModified, trans);
                    }
                    else
                    {
                        SaveLineItemMasterHistory(history, conn, existingData.NewQuoteLastModified, trans);
                    }
                }

                // Update order holds
                UpdateOrderHolds(conn, quote, trans);

                // Per-seat, per-session "linkage" between a user and opportunities. This is implemented server-side, but
                // needs to be cleaned up server-side when an opportunity is cancelled.
                if (quote.Status == QuoteStatus.CanceledOpportunity)
                {
                    // The user linkage is removed only for existing quotes saved with
                    // CanceledOpportunity status.
                    RemoveInspireUserLinkageForDeletedQuote(conn, quote.QuotationID, trans);
                }
            }
        }

        /// <summary>
        /// Reads the server time and the stored quote row in one two-statement batch; QuoteExists
        /// is set only when the second result has a row, and when it doesn't, only ServerTime is
        /// filled here.
        /// </summary>
        private QuoteExistingData GetExistingQuote(Guid quoteID, SqlConnection conn, SqlTransaction trans)
        {
            QuoteExistingData qed = new QuoteExistingData(quoteID);

            const string existingQuoteSql = 
                "SELECT GetDate() AS ServerTime ; SELECT QuoteNumber, LastServerUpdate, CreationDate, HistoryXMLComp, QuoteLastModified FROM Quotes WHERE QuoteID = @QuoteID";

            using (SqlCommand cmd = CreateCommand(conn, existingQuoteSql, CommandType.Text, trans))
            {
                cmd.Parameters.AddWithValue("@QuoteID", quoteID);
                using (SqlDataReader rdr = cmd.ExecuteReader())
                {
                    if (rdr.Read())
                    {
                        // The first result set is GetDate(), so ServerTime comes from the database
                        // clock rather than the client's.
                        qed.ServerTime = rdr.GetDateTime(0);
                    }
                    // NextResult is needed to move the reader on to the Quotes result set; without
                    // it the next Read would stay on the time result.
                    rdr.NextResult();

                    if (rdr.Read())
                    {
                        qed.QuoteExists = true;
                        // Each nullable column is checked first because GetString and GetDateTime
                        // throw on DBNull; a NULL column leaves the QuoteExistingData value
                        // unchanged.
                        if (!rdr.IsDBNull(0))
                        {
                            qed.QuoteNumber = rdr.GetString(0);
                        }
                        if (!rdr.IsDBNull(1))
                        {
                            qed.LastServerUpdate = rdr.GetDateTime(1);
                        }
                        if (!rdr.IsDBNull(2))
                        {
                            qed.CreationDate = rdr.GetDateTime(2);
                        }
                        if (!rdr.IsDBNull(3))
                        {
                            // HistoryXMLComp is read as raw bytes, and SaveQuote hands them to
                            // LoadOrCreateQuoteHistoryXML through existingData.
                            qed.HistoryXMLComp = (byte[])rdr[3];
                        }
                        if (!rdr.IsDBNull(4))
                        {
                            qed.ExistingQuoteLastModified = rdr.GetDateTime(4);
                        }
                    }
                }
            }

            return qed;
        }


        #endregion New methods with integrated history

        #endregion Quote Save/Add specific methods

        /// <summary>
        /// Saves the quote to the database.
        /// </summary>
        /// <param name="oQD"></param>
        public override Boolean AddSmartQuote(clsQuotation oQD, Guid gUserID)
        {
            // Convenience overload that discards the history ID and forwards the quote and gUserID
            // to the three-argument overload.
            Guid quoteHistoryID = Guid.Empty;
            return AddSmartQuote(oQD, gUserID, out quoteHistoryID);
        }

        /// <summary>
        /// Saves the quote to the database.
        /// </summary>
        /// <param name="oQD"></param>
        public override Boolean AddSmartQuote(clsQuotation oQD, Guid gUserID, out Guid quoteHistoryID)
        {
            // Runs the save with no history action override and returns true whenever it
            // completes, since failures arrive as exceptions from the six-argument AddSmartQuote.
            Boolean wasLikelyFirstSave;
            DateTime quoteLastModified;
            DateTime existingQuoteLastModified;
            AddSmartQuote(oQD, null, out quoteHistoryID, out wasLikelyFirstSave, out quoteLastModified, out existingQuoteLastModified);
            return (true);
        }

        /// <summary>
        /// Saves quote to database.  Nulls are not written out.
        /// Inserts item if not in database,
        /// Updates if Item exists.
        /// </summary>
        /// <param name="oQD">A Smart Quote object</param>
        public override Boolean AddQuote(clsQuotation oQD)
        {
            Guid quoteHistoryID = Guid.Empty;
            return AddQuote(oQD, out quoteHistoryID);
        }

        public override Boolean AddQuote(clsQuotation oQD, out Guid quoteHistoryID)
        {
            // A null quote returns false with an empty history ID and writes nothing; any other
            // quote goes through the same save as AddSmartQuote.
            if (oQD == null)
            {
                quoteHistoryID = Guid.Empty;
                return (false);
            }
            Boolean wasLikelyFirstSave;
            DateTime quoteLastModified;
            DateTime existingQuoteLastModified;
            AddSmartQuote(oQD, null, out quoteHistoryID, out wasLikelyFirstSave, out quoteLastModified, out existingQuoteLastModified);
            return (true);
        }

        /// <summary>
        /// Saves the DealerVendors collection into the DealerVendors database table.
        /// </summary>
        /// <param name="oQD"></param>
        /// <param name="pplusConn"></param>
        /// <param name="trans"></param>
        private void SaveDealerVendorQuotes(clsQuotation oQD, SqlConnection pplusConn, SqlTransaction trans)
        {
            // Every stored DealerVendorQuotes row for the quote is deleted first, so the
            // collection below replaces what was stored rather than merging with it.
            DeleteDealerVendorQuotes(oQD.QuotationID, pplusConn, trans);
            
            // Cannot insert into a DB table with an IDENTITY column, unless using the DataAdapter.UpdateCommand method.
            SqlDataAdapter DADealerVendors = new SqlDataAdapter(new SqlCommand("select * from DealerVendorQuotes where 1=0", pplusConn, trans) { CommandType = CommandType.Text });
            DADealerVendors.MissingSchemaAction = MissingSchemaAction.AddWithKey;
            SqlCommandBuilder cb = new SqlCommandBuilder(DADealerVendors);
            DADealerVendors.MissingSchemaAction = MissingSchemaAction.AddWithKey;
            DataSet DADealerVendorsDS = new DataSet();
            DADealerVendors.Fill(DADealerVendorsDS, "DealerVendorQuotes");

            foreach (DealerVendorQuote dv in oQD.DealerVendors)
            {
                DataRow row = DADealerVendorsDS.Tables[0].NewRow();
                row["QuoteID"] = oQD.QuotationID;
                row["DealerVendorID"] = dv.VendorID;
                row["DealerVendorQuoteNumber"] = dv.QuoteNumber;
                row["DealerVendorQuoteID"] = dv.QuoteID;
                row["LineItemCount"] = dv.LineItemCount;
                // QuoteXML is stored compressed through Zip.ZipData.
                row["QuoteXML"] = Zip.ZipData(dv.QuoteXML);
                // Draft is stored as NULL in VendorQuoteStatus; every other status is stored as
                // its byte value.
                if (dv.VendorQuoteStatus != QuoteStatus.Draft)
                {
                    row["VendorQuoteStatus"] = (byte)dv.VendorQuoteStatus;
                }
                else
                {
                    row["VendorQuoteStatus"] = DBNull.Value;
                }
                // Null and empty error messages are both stored as NULL.
                if (!string.IsNullOrEmpty(dv.ErrorMessage))
                {
                    row["ErrorMessage"] = dv.ErrorMessage;
                }
                else
                {
                    row["ErrorMessage"] = DBNull.Value;
                }

                DADealerVendorsDS.Tables[0].Rows.Add(row);
            }
            // Update sends one insert for each row added above, all on pplusConn within trans.
            DADealerVendors.Update(DADealerVendorsDS, "DealerVendorQuotes");
        }

        private void DeleteDealerVendorQuotes(Guid QuoteID, SqlConnection pplusConn, SqlTransaction trans)
        {
            // Runs the DeleteDealerVendorQuotes stored procedure with @QuoteID inside the caller's
            // transaction.
            SqlCommand Cmd = new SqlCommand("DeleteDealerVendorQuotes", pplusConn, trans);
            Cmd.Parameters.AddWithValue("@QuoteID", QuoteID);
            Cmd.CommandType = CommandType.StoredProcedure;
            Cmd.ExecuteNonQuery();
        }

        private void ExecuteCustomStoredProcedureOnSQLSave(clsQuotation oQD, SqlConnection pplusConn, SqlTransaction trans)
        {
            if (AppConfig != null)
            {
                // The procedure name comes straight from AppConfig, and the procedure receives
                // @QuoteID as its only parameter inside the save's transaction.
                SqlCommand Cmd = new SqlCommand(AppConfig.CustomStoredProcedureToExecuteOnSQLSave, pplusConn, trans);
                Cmd.Parameters.AddWithValue("@QuoteID", oQD.QuotationID);
                Cmd.CommandType = CommandType.StoredProcedure;
                Cmd.ExecuteNonQuery();
            }
        }

        #endregion Save Quote

        #endregion Quotes
    }
}
