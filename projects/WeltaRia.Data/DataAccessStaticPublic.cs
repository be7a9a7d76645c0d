/*
 * Reads the schema version, the single grille question group with its two questions, the group
 * order and price-mod translations through plain IDbCommand SQL on a caller-supplied open
 * connection. When RemoteMode is true each table reference gets a WITH (NOLOCK) hint placed
 * straight after the table name, before any WHERE or ON clause. GetGrilleQuestionGroupFull first
 * calls GetGrilleQuestionGroup to fill the group, then fills its two questions from
 * GrilleQuestions, translates names and stores a clone in the caller's ref cache, which later
 * calls return cloned instead of querying. The DBSchemaVersions value passed in decides which
 * columns are read at all.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.Text;
using CommonLibrary = TormeVex;

namespace WeltaRia.Data
{
    public class DataAccessStaticPublic
    {
        public static DBSchemaVersions  GetDBSchemaVersion(IDbConnection Connection, bool RemoteMode)
        {
            // Zero serves as the "not read" marker, checked after the query below.
            DBSchemaVersions oDBSchemaVersion = (DBSchemaVersions)0;

            // Any failure here, such as a missing DBSchema table or a non-numeric value, is
            // swallowed and leaves the marker at zero.
            try
            {
                using (IDbCommand cmd = Connection.CreateCommand())
                {
                    string sSQL = "SELECT SchemaVersion FROM DBSchema";
                    if (RemoteMode == true)
                    {
                        sSQL += " WITH (NOLOCK)";
                    }

                    cmd.CommandText = sSQL;
                    object oSchemaVersion = cmd.ExecuteScalar();
                    if (oSchemaVersion != null && oSchemaVersion != System.DBNull.Value)
                    {
                        oDBSchemaVersion = (DBSchemaVersions)Convert.ToInt32(oSchemaVersion);
                    }
                }
            }
            catch
            {
            }

            // Zero from a failure, an empty table, a NULL or a stored 0 all map to
            // ParadigmPlus40Schema, so this method never returns zero.
            if (oDBSchemaVersion == 0)
            {
                oDBSchemaVersion = DBSchemaVersions.ParadigmPlus40Schema;
            }

            return oDBSchemaVersion;
        }

        public static GrilleQuestionGroup GetGrilleQuestionGroupFull(IDbConnection Connection, bool RemoteMode, DBSchemaVersions SchemaVersion, bool EnableTranslator, Translator Translator, ref GrilleQuestionGroup CachedGroup)
        {
            // On a cache hit the connection, schema version and translator arguments are not used;
            // the caller gets CachedGroup.Clone() rather than the cached instance.
            if (CachedGroup != null)
            {
                return (GrilleQuestionGroup)(CachedGroup.Clone());
            }

            GrilleQuestionGroup oQuestionGroup = new GrilleQuestionGroup();

            // For schemas below ParadigmPlus43 an empty new group is returned and still cached
            // below.
            if (SchemaVersion >= DBSchemaVersions.ParadigmPlus43)
            {
                // oQuestionGroup is non-null, so it is filled in place; if no group row exists its
                // fields keep their defaults.
                GetGrilleQuestionGroup(Connection, RemoteMode, SchemaVersion, ref oQuestionGroup);

                using (IDbCommand cmd = Connection.CreateCommand())
                {
                    string sSQL = "SELECT * FROM GrilleQuestions";

                    if (RemoteMode == true)
                    {
                        sSQL += " WITH (NOLOCK)";
                    }

                    sSQL += " WHERE GQID = 1 OR GQID = 2";

                    cmd.CommandText = sSQL;
                    // The group's existing question objects are fetched once and filled by GQID: 1
                    // goes to the type question, 2 to the pattern question, any other ID is
                    // ignored.
                    GrilleQuestion GQT = oQuestionGroup.GrilleTypeQuestion;
                    GrilleQuestion GQPattern = oQuestionGroup.GrillePatternQuestion;

                    using (IDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            GrilleQuestion GQ = null;
                            int intGQID = Convert.ToInt32(reader["GQID"]);
                            switch (intGQID)
                            {
                                case 1:
                                    GQ = GQT;
                                    break;
                                case 2:
                                    GQ = GQPattern;
                                    break;
                            }

                            if (GQ != null)
                            {
                                // These columns are cast directly, so they must not be NULL; a
                                // DBNull here raises InvalidCastException.
                                GQ.DisplayName = (string)reader["DisplayName"];
                                GQ.BackendName = (string)reader["BackendName"];
                                GQ.NoneSelectedName = (string)reader["NoneSelectedName"];
                                GQ.Visible = (bool)reader["DefaultVisible"];

                                // Read only from ParadigmPlus47 on, and a NULL leaves the
                                // question's current stop type unchanged.
                                if (SchemaVersion >= DBSchemaVersions.ParadigmPlus47 && reader["UnansweredStopType"] != DBNull.Value)
                                {
                                    GQ.UnansweredStopType = (CommonLibrary.StopTypeEnum)Convert.ToInt32(reader["UnansweredStopType"]);
                                }

                                if (SchemaVersion >= DBSchemaVersions.ParadigmPlus49)
                                {
                                    // MarketingText is only consulted from ParadigmPlus49 on; a
                                    // NULL keeps the existing text.
                                    object oMarketingText = reader["MarketingText"];
                                    if (oMarketingText != DBNull.Value)
                                    {
                                        GQ.MarketingText = oMarketingText.ToString();
                                    }
                                }
                            }
                        }
                    }

                    // Translation runs after the reader is closed, using the group's ID (1 when a
                    // group row was found) as the element key.
                    oQuestionGroup.Name = DataAccessStatic.Translate(oQuestionGroup.Name, TranslationTables.GrilleQuestionGroup, oQuestionGroup.ID.ToString(),  "DisplayName", EnableTranslator, Translator);
                    TranslateGrilleQuestion(GQT, SchemaVersion, EnableTranslator, Translator);
                    TranslateGrilleQuestion(GQPattern, SchemaVersion, EnableTranslator, Translator);
                }
            }

            // The cache holds its own clone, so changes the caller makes to the returned group do
            // not reach the cached copy.
            CachedGroup = (GrilleQuestionGroup)(oQuestionGroup.Clone());

            return oQuestionGroup;
        }

        /// <summary>
        /// Translates DisplayName and NoneSelectedName, plus MarketingText from ParadigmPlus49 on,
        /// keyed by the question's ID as a string; BackendName is left untranslated.
        /// </summary>
        private static void TranslateGrilleQuestion(GrilleQuestion GrilleQuestion, DBSchemaVersions SchemaVersion, bool EnableTranslator, Translator Translator)
        {
            string sElementID = GrilleQuestion.ID.ToString();
            GrilleQuestion.DisplayName = DataAccessStatic.Translate(GrilleQuestion.DisplayName, TranslationTables.GrilleQuestion, sElementID, "DisplayName", EnableTranslator, Translator);
            GrilleQuestion.NoneSelectedName = DataAccessStatic.Translate(GrilleQuestion.NoneSelectedName, TranslationTables.GrilleQuestion, sElementID, "NoneSelectedName", EnableTranslator, Translator);
            if (SchemaVersion >= DBSchemaVersions.ParadigmPlus49)
            {
                GrilleQuestion.MarketingText = DataAccessStatic.Translate(GrilleQuestion.MarketingText, TranslationTables.GrilleQuestion, sElementID, "MarketingText", EnableTranslator, Translator);
            }
        }

        /// <summary>
        /// A null SchemaVersion counts as new enough. GQG is created only when a row is found and
        /// it was null, so with no row a null GQG stays null.
        /// </summary>
        public static void GetGrilleQuestionGroup(IDbConnection Connection, bool RemoteMode, DBSchemaVersions? SchemaVersion, ref GrilleQuestionGroup GQG)
        {
            if ((SchemaVersion == null) || (SchemaVersion.GetValueOrDefault() >= DBSchemaVersions.ParadigmPlus43))
            {
                string sSQL = "SELECT * FROM GrilleQuestionGroup ";

                if (RemoteMode == true)
                {
                    sSQL += "WITH (NOLOCK) ";
                }

                sSQL += "WHERE GQGID = 1";


                using (IDbCommand cmd = Connection.CreateCommand())
                {
                    cmd.CommandText = sSQL;
                    using (IDataReader reader = cmd.ExecuteReader())
                    {
                        if (reader.Read())
                        {
                            if (GQG == null)
                            {
                                GQG = new GrilleQuestionGroup();
                            }
                            GQG.BackendName = reader["BackendName"].ToString();
                            GQG.Name = reader["DisplayName"].ToString();
                            // A true DefaultExpandedState maps to Expanded, anything false to
                            // Collapsed.
                            GQG.CurrentState = Convert.ToBoolean(reader["DefaultExpandedState"]) ? ExpandedState.Expanded : ExpandedState.Collapsed;
                            GQG.GroupOrder = Convert.ToInt32(reader["GQGOrder"]);
                            // ID is fixed at 1 to match the GQGID filter in the query.
                            GQG.ID = 1;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Returns 0 when the schema is older than ParadigmPlus43, no group row exists or GQGOrder
        /// is NULL.
        /// </summary>
        public static int GetGrilleQuestionGroupOrder(IDbConnection Connection, bool RemoteMode, DBSchemaVersions? SchemaVersion)
        {
            int iGQGOrder = 0;
            if ((SchemaVersion == null) || (SchemaVersion.GetValueOrDefault() >= DBSchemaVersions.ParadigmPlus43))
            {
                string sSQL = "SELECT GQGOrder FROM GrilleQuestionGroup ";

                if (RemoteMode == true)
                {
                    sSQL += "WITH (NOLOCK) ";
                }

                sSQL += "WHERE GQGID = 1";


                using (IDbCommand cmd = Connection.CreateCommand())
                {
                    cmd.CommandText = sSQL;
                    object oGQGOrder = cmd.ExecuteScalar();

                    if (oGQGOrder != null && oGQGOrder != DBNull.Value)
                    {
                        iGQGOrder = Convert.ToInt32(oGQGOrder);
                    }
                }
            }

            return iGQGOrder;
        }

        /// <summary>
        /// Skips the query when TranslationHelper already reports price-mod translations, so rows
        /// are loaded only while none are held.
        /// </summary>
        public static void LoadPriceModsTranslations(IDbConnection connection, bool RemoteMode)
        {
            if (CommonLibrary.TranslationHelper.HasPriceModsTranslations())
            {
                return;
            }

            StringBuilder oQuerySQL = new StringBuilder();

            // Each clause goes on its own line, so each optional NOLOCK hint lands directly after
            // its table name and before the next clause.
            oQuerySQL.AppendLine($@"SELECT PM.Name AS Name, PMT.Name as TranslatedName FROM PriceModsIdentityID PM");
            if (RemoteMode)
            {
                oQuerySQL.AppendLine("WITH (NOLOCK)");
            }

            oQuerySQL.AppendLine($@"INNER JOIN PriceModsTranslations PMT");
            if (RemoteMode)
            {
                oQuerySQL.AppendLine("WITH (NOLOCK)");
            }
            
            oQuerySQL.AppendLine($@"ON PM.ID = PMT.ID");
            oQuerySQL.AppendLine($@"WHERE LCID = @LCID");


            using (IDbCommand cmd = connection.CreateCommand())
            {
                cmd.CommandText = oQuerySQL.ToString();
                var lcidParameter = cmd.CreateParameter();
                lcidParameter.ParameterName = "LCID";
                // The same CurrentCulture LCID filters the rows and keys the stored translations,
                // so for example with culture en-US (LCID 1033) only rows with LCID 1033 are
                // stored under 1033.
                lcidParameter.Value = CultureInfo.CurrentCulture.LCID;

                cmd.Parameters.Add(lcidParameter);

                using (IDataReader reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        string name  = reader["Name"].ToString();
                        string tname = reader["TranslatedName"].ToString();

                        CommonLibrary.TranslationHelper.AddPriceModsTranslation(CultureInfo.CurrentCulture.LCID, name, tname);
                    }
                }
            }
        }
    }
}
