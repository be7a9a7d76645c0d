/*
 * Loads entry-door and grille configuration from the local database: glass offset groups with
 * their offsets, question assignments for an entry door group, the group's size type, grille
 * question group data, the stored schema version and price-mod translations. Each query is
 * assembled per call, and the provider type decides the SQL dialect (TOP or LIMIT, lock hints
 * through AppendWithNoLock). Columns, filters and follow-up queries are added only when the schema
 * version is new enough. Question-assignment and size-type lookups go through RunCachedLookup,
 * with a private uncached overload supplying the value. The public question wrappers then resolve
 * assignment IDs against the unit's own question groups.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Globalization;
using TormeVex;
using ZALDETIA.LocalDataAccess;
using ZALDETIA.ParadigmSqlRetry;
using IStockUnitData;
using PKError;
using Trace;
using FENMERO;
using FENMERO.ParadigmSqlRetry;

using NormalSymbol = System.Collections.Generic.Dictionary<int, System.Collections.ArrayList>;
using LineSymbol = System.Collections.Generic.Dictionary<KeyValuePair<int, int>, System.Collections.ArrayList>;
using System.Data;
using WeltaRia.Data.Cache;
using ParadigmPlus;

namespace WeltaRia.Data
{
    internal partial class DataAccessStatic
    {
        #region Helper Methods

        /// <summary>
        /// Finds one offset group whose case matches the glass answer and either this slab
        /// definition or the wildcard slab ID -1. It then loads that group's offsets and, on newer
        /// schemas, its daylight-opening offsets. Returns null when no case matches. Example: cases
        /// exist for slab IDs -1 and 12; asking for slab 12 sorts 12 first and picks its group,
        /// while asking for slab 7 matches only the -1 row.
        /// </summary>
        private static EntryDoorSlabGlassOffsetGroup GetEntryDoorSlabGlassOffsetGroup(OnDemandConnection connection, DataProviderType? localDataProviderType, DBSchemaVersions schemaVersion, int groupId, 
            EntryDoorSlabDefinition slabDefinition, Answer mainGlassAnswer)
        {
            // Null inputs are turned into plain values here, so the parameters below always get a
            // value instead of dereferencing null.
            Guid mainGlassID = mainGlassAnswer != null ? mainGlassAnswer.ID : Guid.Empty;
            int slabDefinitionID = slabDefinition != null ? slabDefinition.ID : 0;

            EntryDoorSlabGlassOffsetGroup offsetGroup = null;
            using (var command = connection.Connection.CreateCommand())
            {
                var bldrGroup = new StringBuilder();
                bldrGroup.Append("SELECT ");
                // SQLite has no TOP, so for it the single-row limit is added as LIMIT 1 at the end
                // of the statement instead; every other provider gets TOP 1 here.
                if (localDataProviderType != DataProviderType.SQLite)
                {
                    bldrGroup.Append("TOP 1 ");
                }
                bldrGroup.Append("OG.Name, OG.ID FROM EntryDoorSlabGlassOffsetGroups OG").AppendWithNoLock(localDataProviderType).AppendLine();
                bldrGroup.Append("INNER JOIN EntryDoorSlabGlassOffsetCases OC").AppendWithNoLock(localDataProviderType).AppendLine(" ON OC.GroupID = OG.ID");
                bldrGroup.AppendLine("WHERE (OC.SlabDefinitionID = -1 OR OC.SlabDefinitionID = @SlabDefinitionID)");
                // Only schemas that have the EntryDoorGroupID column filter by group; on older
                // ones groupId is ignored. The parameter at the matching check below must stay
                // under the same condition as this clause.
                if (schemaVersion >= DBSchemaVersions.v3_4_0_5708)
                {
                    bldrGroup.AppendLine("AND OG.EntryDoorGroupID = @EntryDoorGroupID");
                }

                bldrGroup.AppendLine(" AND OC.GlassAnswerID = @GlassAnswerID");
                // Descending order puts a real slab ID ahead of the -1 wildcard, so a
                // slab-specific case wins over the generic one when both match.
                bldrGroup.AppendLine("ORDER BY OC.SlabDefinitionID DESC");
                if (localDataProviderType == DataProviderType.SQLite)
                {
                    bldrGroup.Append("LIMIT 1");
                }
                command.CommandText = bldrGroup.ToString();

                DBFactory.AddParameterInt32(command, "@SlabDefinitionID", slabDefinitionID);
                DBFactory.AddParameterGuid(command, "@GlassAnswerID", mainGlassID, localDataProviderType);
                if (schemaVersion >= DBSchemaVersions.v3_4_0_5708)
                {
                    DBFactory.AddParameterInt32(command, "@EntryDoorGroupID", groupId);
                }

                // The query already returns at most one row; the loop takes the first row and
                // breaks, leaving offsetGroup null when nothing was returned.
                using (var reader = command.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        offsetGroup = new EntryDoorSlabGlassOffsetGroup(Convert.ToInt32(reader["ID"]), reader["Name"].ToString());
                        // The case added is built from the requested slab definition and a clone
                        // of the requested glass answer, not from the matched database row; a null
                        // answer stays null through the ?. call.
                        offsetGroup.Cases.Add(new EntryDoorSlabGlassOffsetCase(slabDefinition, (Answer)(mainGlassAnswer?.Clone())));
                        break;
                    }
                }

                // Offsets are only queried once a group was found, and both follow-up queries
                // reuse the same command object.
                if(offsetGroup != null)
				{
                    var offsetBldr = new StringBuilder();
                    var offsetDaylightBldr = new StringBuilder();

                    offsetBldr.AppendLine("SELECT [Order], CenterOffsetX, OffsetX, OffsetY FROM EntryDoorSlabGlassOffsets").AppendWithNoLock(localDataProviderType).AppendLine();
                    offsetBldr.AppendLine("WHERE GroupID = @ID ORDER BY [Order]");
                    // The daylight-opening query exists only from schema 5807 on; for older
                    // schemas this builder stays empty, and its length or the same version check
                    // is used below to skip it.
                    if (schemaVersion >= DBSchemaVersions.v3_4_0_5807)
					{
                        offsetDaylightBldr.AppendLine("SELECT ID, OffsetType, OffsetValue FROM EntryDoorDaylightOpeningOffsets").AppendWithNoLock(localDataProviderType).AppendLine();
                        offsetDaylightBldr.AppendLine("WHERE GroupID = @ID");
                    }

                    // The first query's parameters must be cleared before reuse; both follow-up
                    // statements bind only @ID, the found group's ID.
                    command.Parameters.Clear();
                    DBFactory.AddParameterInt32(command, "@ID", offsetGroup.ID);

                    // SQL Server CE runs the two statements as separate commands, each with its
                    // own reader, instead of one batch.
                    if (localDataProviderType.HasValue && localDataProviderType == DataProviderType.SqlServerCE)
                    {
                        command.CommandText = offsetBldr.ToString();
                        using (var reader = command.ExecuteReader())
                        {
                            EntryDoorSlabGlassOffsetsRead(reader, offsetGroup);
                        }
                        
                        //Split up queries for ce use case...(will run into the results of the "other" query sets if ONLY the first result is read)
                        if(offsetDaylightBldr.Length > 0)
						{
                            command.CommandText = offsetDaylightBldr.ToString();
                            using (var reader = command.ExecuteReader())
                            {
                                EntryDoorDaylightOpeningOffsetsRead(reader, offsetGroup);
                            }
                        }

                    }
                    else
                    {
                        //Multiline reader seems to be throwing exceptions so chained the queries instead and read the results as a single reader.
                        command.CommandText = String.Join(";\n", new string[] { offsetBldr.ToString(), offsetDaylightBldr.ToString() });

                        // Outside CE both statements run as one batch; when the daylight builder
                        // is empty the batch holds only the offsets statement plus a trailing
                        // separator.
                        using (var reader = command.ExecuteReader())
						{
                            EntryDoorSlabGlassOffsetsRead(reader, offsetGroup);

                            // NextResult moves the reader to the second statement's rows; the
                            // version check keeps it from being called when only one statement was
                            // sent.
                            if (schemaVersion >= DBSchemaVersions.v3_4_0_5807 && reader.NextResult())
                            {
                                EntryDoorDaylightOpeningOffsetsRead(reader, offsetGroup);
                            }
                        }
                    }
                }
            }

            return offsetGroup;
        }

        /// <summary>
        /// Adds one offset per row, tagged with the group's ID, in the [Order] sequence the query
        /// sorted by. A NULL CenterOffsetX becomes false and a NULL OffsetX becomes 0.
        /// CenterOffsetX passes through Int32 first, so 1 gives true and 0 gives false.
        /// </summary>
        private static void EntryDoorSlabGlassOffsetsRead(IDataReader reader, EntryDoorSlabGlassOffsetGroup offsetGroup)
		{
            while (reader.Read())
            {
                offsetGroup.Offsets.Add(new EntryDoorSlabGlassOffset(offsetGroup.ID,
                    Convert.ToInt32(reader["Order"]), reader["CenterOffsetX"] != DBNull.Value ? Convert.ToBoolean(Convert.ToInt32(reader["CenterOffsetX"])) : false,
                    reader["OffsetX"] != DBNull.Value ? Convert.ToSingle(reader["OffsetX"]) : 0, Convert.ToSingle(reader["OffsetY"])));
            }
        }

        /// <summary>
        /// Adds one daylight-opening offset per row; OffsetType is a plain integer cast to
        /// DaylightOpeningOffsetType, so a stored number with no named member is still accepted as
        /// is.
        /// </summary>
        private static void EntryDoorDaylightOpeningOffsetsRead(IDataReader reader, EntryDoorSlabGlassOffsetGroup offsetGroup)
		{
			while (reader.Read())
			{
				offsetGroup.DaylightOpeningOffsets.Add(new EntryDoorDaylightOpeningOffset()
				{
					GroupID = offsetGroup.ID,
					ID = Convert.ToInt32(reader["ID"]),
					OffsetType = (DaylightOpeningOffsetType)Convert.ToInt32(reader["OffsetType"]),
					OffsetValue = Convert.ToSingle(reader["OffsetValue"])
				});
			}
		}

        /// <summary>
        /// Returns null for a null unit or a schema older than 4611. Otherwise it maps each
        /// assignment of the unit's entry door group to the matching question on the unit, keeping
        /// FilterOrder order and dropping assignments the unit does not have.
        /// </summary>
        internal static List<Question> GetWindowEntryDoorQuestions(OnDemandConnection connection, DataProviderType? localDataProviderType, DBSchemaVersions schemaVersion, AWindow unit, FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings cacheSettings)
        {
            if (unit == null || schemaVersion < DBSchemaVersions.v3_2_0_4611)
            {
                return null;
            }

            return GetEntryDoorQuestionAssignments(connection, localDataProviderType, schemaVersion, unit.EntryDoorGroupID, cache, cacheSettings)
                .Select(q => unit.QuestionGroups.FindQuestion(q.Id))
                .Where(q => q != null)
                .ToList();
        }

        /// <summary>
        /// Works like the list overload above but keeps only assignments in the requested category
        /// before resolving them against the unit, and wraps the result in a QuestionList.
        /// </summary>
        internal static QuestionList GetEntryDoorQuestions(OnDemandConnection connection, DataProviderType? localDataProviderType, DBSchemaVersions schemaVersion, AWindow unit, EntryDoorQuestionCategories level, FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings cacheSettings)
        {
            if (schemaVersion < DBSchemaVersions.v3_2_0_4611)
            {
                return null;
            }

            if (unit == null)
            {
                return null;
            }

            return new QuestionList(GetEntryDoorQuestionAssignments(connection, localDataProviderType, schemaVersion, unit.EntryDoorGroupID, cache, cacheSettings)
                .Where(q => q.Category == level)
                .Select(q => unit.QuestionGroups.FindQuestion(q.Id))
                .Where(q => q != null)
                .ToList());
        }

        /// <summary>
        /// Picks the first assignment flagged as main glass, in FilterOrder order. Returns null if
        /// there is none or if the unit has no question with that ID.
        /// </summary>
        internal static Question GetEntryDoorMainGlassQuestion(OnDemandConnection connection, DataProviderType? localDataProviderType, DBSchemaVersions schemaVersion, AWindow unit, FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings cacheSettings)
        {
            if (schemaVersion < DBSchemaVersions.v3_2_0_4611)
            {
                return null;
            }

            if (unit == null)
            {
                return null;
            }

            var mainGlass = GetEntryDoorQuestionAssignments(connection, localDataProviderType, schemaVersion, unit.EntryDoorGroupID, cache, cacheSettings)
                .Where(q => q.MainGlass)
                .FirstOrDefault();

            if (mainGlass == null)
            {
                return null;
            }

            return unit.QuestionGroups.FindQuestion(mainGlass.Id);
        }

        /// <summary>
        /// Unlike the other wrappers this has no schema-version check of its own. It pairs each
        /// assignment with the unit's question and skips unresolved ones; Dictionary.Add throws if
        /// two assignments compare as equal keys.
        /// </summary>
        internal static Dictionary<EntryDoorQuestion, Question> GetEntryDoorQuestions(OnDemandConnection connection, DataProviderType? localDataProviderType, DBSchemaVersions schemaVersion, AWindow unit, FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings cacheSettings)
        {
            if (unit == null)
            {
                return null;
            }

            var questions = new Dictionary<EntryDoorQuestion, Question>();
            foreach (var q in GetEntryDoorQuestionAssignments(connection, localDataProviderType, schemaVersion, unit.EntryDoorGroupID, cache, cacheSettings))
            {
                var question = unit.QuestionGroups.FindQuestion(q.Id);
                if (question != null)
                {
                    questions.Add(q, question);
                }
            }
            return questions;
        }

        /// <summary>
        /// The cache key joins the method name and the group ID with KeySeparator, so each group ID
        /// gets a different key. The lambda wraps the uncached overload below, which does the
        /// actual query.
        /// </summary>
        internal static List<EntryDoorQuestion> GetEntryDoorQuestionAssignments(OnDemandConnection connection, DataProviderType? localDataProviderType, DBSchemaVersions schemaVersion, int groupId, FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings cacheSettings)
        {
            return RunCachedLookup(cache, cacheSettings, DataAccessCacheTimeToLiveSettings.CacheTypes.EntryDoorTemplate,
                string.Join(KeySeparator, new object[] { "GetEntryDoorQuestionAssignments", groupId }),
                () => GetEntryDoorQuestionAssignments(connection, localDataProviderType, schemaVersion, groupId));
        }

        private static List<EntryDoorQuestion> GetEntryDoorQuestionAssignments(OnDemandConnection connection, DataProviderType? localDataProviderType, DBSchemaVersions schemaVersion, int groupId)
        {
            var questions = new List<EntryDoorQuestion>();
            using (var command = connection.Connection.CreateCommand())
            {
                var bldr = new StringBuilder();
                bldr.Append("SELECT QuestionID, Category, IsMainGlassQuestion FROM EntryDoorQuestionAssignment").AppendWithNoLock(localDataProviderType).AppendLine();
                // Before schema 5708 there is no GroupID filter, so the assignments of every group
                // are returned whatever groupId is passed.
                if (schemaVersion >= DBSchemaVersions.v3_4_0_5708)
                {
                    bldr.AppendLine("WHERE GroupID = @GroupID");
                }
                bldr.AppendLine("ORDER BY FilterOrder");
                command.CommandText = bldr.ToString();
                if (schemaVersion >= DBSchemaVersions.v3_4_0_5708)
                {
                    DBFactory.AddParameterInt32(command, "@GroupID", groupId);
                }
                using (var reader = command.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        // The question ID is read through DBFactory.GetGUID with the provider
                        // type, because providers return GUID columns in different forms; Category
                        // is cast from its integer value.
                        questions.Add(new EntryDoorQuestion(DBFactory.GetGUID(localDataProviderType, reader["QuestionID"]), (EntryDoorQuestionCategories)Convert.ToInt32(reader["Category"]), Convert.ToBoolean(reader["IsMainGlassQuestion"])));
                    }
                }
            }
            return questions;
        }

        /// <summary>
        /// Cached the same way as the assignment lookup, with the group ID converted to a string
        /// for the key.
        /// </summary>
        internal static EntryDoorGroupSizeType GetEntryDoorGroupSizeType(OnDemandConnection connection, DataProviderType? localDataProviderType, DBSchemaVersions schemaVersion, int groupId, FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings cacheSettings)
        {
            return RunCachedLookup(cache, cacheSettings, DataAccessCacheTimeToLiveSettings.CacheTypes.EntryDoorTemplate,
                string.Join(KeySeparator, new string[] { "GetEntryDoorGroupSizeType", groupId.ToString() }),
                () => GetEntryDoorGroupSizeType(connection, localDataProviderType, schemaVersion, groupId));
        }

        /// <summary>
        /// Falls back to CallSize for schemas older than 7074, for group ID 0, for a missing or
        /// NULL SizeType, and for a stored ID that TryGetFromId cannot match.
        /// </summary>
        private static EntryDoorGroupSizeType GetEntryDoorGroupSizeType(OnDemandConnection connection, DataProviderType? localDataProviderType, DBSchemaVersions schemaVersion, int groupId)
        {
            if (schemaVersion < DBSchemaVersions.v5_0_0_7074)
            {
                return EntryDoorGroupSizeType.CallSize;
            }

            // Group ID 0 returns the default without touching the database.
            if (groupId == 0)
            {
                return EntryDoorGroupSizeType.CallSize;
            }

            using (var command = connection.Connection.CreateCommand())
            {
                var bldr = new StringBuilder("SELECT SizeType FROM EntryDoorGroupDefinitions").AppendWithNoLock(localDataProviderType).AppendLine();
                bldr.AppendLine("WHERE ID = @GroupID");

                command.CommandText = bldr.ToString();
                DBFactory.AddParameterInt32(command, "@GroupID", groupId);

                var val = command.ExecuteScalar();
                if (val == null || val == DBNull.Value)
                {
                    return EntryDoorGroupSizeType.CallSize;
                }

                // TryGetFromId gives null for an unknown ID, and ?? turns that into CallSize.
                // Example: a stored value with no matching member returns CallSize, not an error.
                return TormeVex.AEnumeration.TryGetFromId<EntryDoorGroupSizeType>(Convert.ToInt32(val)) ?? EntryDoorGroupSizeType.CallSize;
            }
        }

        /// <summary>
        /// Reads the first column of the first row of DBSchema. Any exception, missing row or NULL
        /// leaves the value Unknown, and Unknown is then replaced by v1_4_5_0039, so callers never
        /// get Unknown back.
        /// </summary>
        public static DBSchemaVersions GetDBSchemaVersion(IDbConnection Connection, bool RemoteMode)
        {
            DBSchemaVersions schemaVersion = DBSchemaVersions.Unknown;
            try
            {
                using (IDbCommand command = Connection.CreateCommand())
                {
                    // Get the DB Schema from the database.
                    string schemaVersionQuery = "SELECT SchemaVersion FROM DBSchema";

                    // If we are running remote out access then don't 
                    // lock this file. This way the syncer can get in 
                    // there and do work without trumping on our stuff.
                    if (RemoteMode)
                    {
                        // The hint is appended straight after the table name, which is where SQL
                        // Server expects a table hint.
                        schemaVersionQuery += " WITH (NOLOCK)";
                    }

                    command.CommandText = schemaVersionQuery;
                    object val = command.ExecuteScalar();

                    if (val != null && val != DBNull.Value)
                    {
                        schemaVersion = (DBSchemaVersions)Convert.ToInt32(val);
                    }
                }
            }
            catch
            {
                // We're going to eat error here and not report it.
                // It's not a huge issue, just default to the 145 schema version.
            }

            // This also covers a stored value that itself casts to Unknown, not just failed reads.
            if (schemaVersion == DBSchemaVersions.Unknown)
            {
                schemaVersion = DBSchemaVersions.v1_4_5_0039;
            }

            return schemaVersion;
        }

        /// <summary>
        /// When CachedGroup is set, this returns a clone of it without any query. Otherwise it
        /// builds the group, stores a clone in CachedGroup and returns the built instance. Schemas
        /// older than 3011 skip every query, but the empty group is still cached, so later calls
        /// stop at the early return.
        /// </summary>
        public static GrilleQuestionGroup GetGrilleQuestionGroupFull(
            IDbConnection Connection,
            bool RemoteMode,
            DBSchemaVersions SchemaVersion,
            bool EnableTranslator,
            Translator Translator,
            ref GrilleQuestionGroup CachedGroup)
        {
            if (CachedGroup != null)
            {
                return (GrilleQuestionGroup)CachedGroup.Clone();
            }

            GrilleQuestionGroup gqg = new GrilleQuestionGroup();
            if (SchemaVersion >= DBSchemaVersions.v3_1_0_3011)
            {
                // Fills the group's name, order and ID first; the name and the ID are used for the
                // group translation after the questions are read.
                GetGrilleQuestionGroup(Connection, RemoteMode, SchemaVersion, ref gqg);

                using (IDbCommand command = Connection.CreateCommand())
                {
                    string query = "SELECT * FROM GrilleQuestions";

                    // If we are running remote out access then don't 
                    // lock this file. This way the syncer can get in 
                    // there and do work without trumping on our stuff.
                    if (RemoteMode)
                    {
                        query += " WITH (NOLOCK)";
                    }

                    // GQID 1 is read into the group's type question and GQID 2 into its pattern
                    // question; the switch ignores any other row.
                    query += " WHERE GQID = 1 OR GQID = 2";
                    command.CommandText = query;

                    // The rows below write into these two question objects, and the same objects
                    // are translated once reading ends.
                    GrilleQuestion grilleTypeQuestion = gqg.GrilleTypeQuestion;
                    GrilleQuestion grillePatternQuestion = gqg.GrillePatternQuestion;

                    using (IDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            GrilleQuestion grilleQuestion = null;
                            int GQID = Convert.ToInt32(reader["GQID"]);
                            switch (GQID)
                            {
                                case 1:
                                    grilleQuestion = grilleTypeQuestion;
                                    break;
                                case 2:
                                    grilleQuestion = grillePatternQuestion;
                                    break;
                                default:
                                    break;
                            }

                            if (grilleQuestion != null)
                            {
                                // These casts need non-null values in DisplayName, BackendName,
                                // NoneSelectedName and DefaultVisible, because casting DBNull to
                                // string or bool throws.
                                grilleQuestion.DisplayName = (string)reader["DisplayName"];
                                grilleQuestion.BackendName = (string)reader["BackendName"];
                                grilleQuestion.NoneSelectedName = (string)reader["NoneSelectedName"];
                                grilleQuestion.Visible = (bool)reader["DefaultVisible"];

                                // UnansweredStopType is read only on schemas that have the column
                                // and only when it is non-null; otherwise the question keeps its
                                // current value.
                                if (SchemaVersion >= DBSchemaVersions.v3_1_6_3233
                                    && reader["UnansweredStopType"] != DBNull.Value)
                                {
                                    grilleQuestion.UnansweredStopType = (StopTypeEnum)Convert.ToInt32(reader["UnansweredStopType"]);
                                }

                                // MarketingText appears from schema 5309 on; a NULL leaves the
                                // existing text in place.
                                if (SchemaVersion >= DBSchemaVersions.v3_4_0_5309)
                                {
                                    var sValueObj = reader["MarketingText"];
                                    if (sValueObj != DBNull.Value)
                                    {
                                        grilleQuestion.MarketingText = sValueObj.ToString();
                                    }
                                }
                            }
                        }
                    }

                    // Translation happens after the reader is closed, keyed by the group ID that
                    // GetGrilleQuestionGroup set to 1.
                    gqg.Name = Translate(gqg.Name, TranslationTables.GrilleQuestionGroups, gqg.ID.ToString(), "DisplayName", EnableTranslator, Translator);
                    TranslateGrilleQuestion(grilleTypeQuestion, SchemaVersion, EnableTranslator, Translator);
                    TranslateGrilleQuestion(grillePatternQuestion, SchemaVersion, EnableTranslator, Translator);
                }
            }

            // The cache gets its own clone, made after translation, so later calls return
            // translated data.
            CachedGroup = (GrilleQuestionGroup)gqg.Clone();

            return gqg;
        }

        /// <summary>
        /// Translates display name and none-selected name keyed by the question's ID; marketing
        /// text is translated only on schemas where it was also read.
        /// </summary>
        private static void TranslateGrilleQuestion(GrilleQuestion GrilleQuestion, DBSchemaVersions SchemaVersion, bool EnableTranslator, Translator Translator)
        {
            String sID = GrilleQuestion.ID.ToString();
            GrilleQuestion.DisplayName = Translate(GrilleQuestion.DisplayName, TranslationTables.GrilleQuestions, sID, "DisplayName", EnableTranslator, Translator);
            GrilleQuestion.NoneSelectedName = Translate(GrilleQuestion.NoneSelectedName, TranslationTables.GrilleQuestions, sID, "NoneSelectedName", EnableTranslator, Translator);

            if (SchemaVersion >= DBSchemaVersions.v3_4_0_5309)
            {
                GrilleQuestion.MarketingText = Translate(GrilleQuestion.MarketingText, TranslationTables.GrilleQuestions, sID, "MarketingText", EnableTranslator, Translator);
            }
        }

        /// <summary>
        /// A null schema version counts as new enough. Only the row with GQGID 1 is read; if it is
        /// missing, GQG is left as it was, even null. A null GQG is created only once a row exists.
        /// </summary>
        public static void GetGrilleQuestionGroup(
            IDbConnection Connection,
            bool RemoteMode,
            DBSchemaVersions? SchemaVersion,
            ref GrilleQuestionGroup GQG)
        {
            if (!SchemaVersion.HasValue ||
                SchemaVersion.GetValueOrDefault() >= DBSchemaVersions.v3_1_0_3011)
            {
                string query = "SELECT * FROM GrilleQuestionGroup ";

                // If we are running remote out access then don't 
                // lock this file. This way the syncer can get in 
                // there and do work without trumping on our stuff.
                if (RemoteMode)
                {
                    query += "WITH (NOLOCK) ";
                }

                // We assume that the GrilleQuestionGroupID is 1. That should 
                // be it, though.
                query += "WHERE GQGID = 1";

                using (IDbCommand command = Connection.CreateCommand())
                {
                    command.CommandText = query;

                    using (IDataReader reader = command.ExecuteReader())
                    {
                        if (reader.Read())
                        {
                            if (GQG == null)
                            {
                                GQG = new GrilleQuestionGroup();
                            }

                            GQG.BackendName = reader["BackendName"].ToString();
                            GQG.Name = reader["DisplayName"].ToString();
                            // A true DefaultExpandedState starts the group expanded, and false
                            // starts it collapsed.
                            GQG.CurrentState = (Convert.ToBoolean(reader["DefaultExpandedState"]) ? ExpandedState.Expanded : ExpandedState.Collapsed);
                            GQG.GroupOrder = Convert.ToInt32(reader["GQGOrder"]);
                            // The ID is fixed to 1 to match the WHERE clause rather than read from
                            // the row.
                            GQG.ID = 1; // From above, we just assume it is one.
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Returns 0 for schemas older than 3011 and when the GQGID 1 row or its order value is
        /// missing or NULL.
        /// </summary>
        public static int GetGrilleQuestionGroupOrder(
            IDbConnection Connection,
            bool RemoteMode,
            DBSchemaVersions? SchemaVersion)
        {
            int groupOrderVal = 0;
            if (!SchemaVersion.HasValue ||
                SchemaVersion.GetValueOrDefault() >= DBSchemaVersions.v3_1_0_3011)
            {
                string query = "SELECT GQGOrder FROM GrilleQuestionGroup ";

                // If we are running remote out access then don't 
                // lock this file. This way the syncer can get in 
                // there and do work without trumping on our stuff.
                if (RemoteMode)
                {
                    query += "WITH (NOLOCK) ";
                }

                // We assume that the GrilleQuestionGroupID is 1. That should 
                // be it, though.
                query += "WHERE GQGID = 1";

                using (IDbCommand command = Connection.CreateCommand())
                {
                    command.CommandText = query;
                    object o = command.ExecuteScalar();

                    if (o != null && o != DBNull.Value)
                    {
                        groupOrderVal = Convert.ToInt32(o);
                    }
                }
            }

            return groupOrderVal;
        }


        #endregion

        #region NEW

        /// <summary>
        /// Pairs a series ID with a window set ID.
        /// </summary>
        private class WindowSetSeries
        {
            public int SeriesID { get; set; }
            public int WindowSetID { get; set; }
        }

        /// <summary>
        /// Equality and hash use SeriesID only. Example: (series 5, window set 1) and (series 5,
        /// window set 2) compare equal, since WindowSetID plays no part.
        /// </summary>
        private class WindowSetSeriesComparer : IEqualityComparer<WindowSetSeries>
        {
            public bool Equals(WindowSetSeries x, WindowSetSeries y)
            {
                return x.SeriesID.Equals(y.SeriesID);
            }

            public int GetHashCode(WindowSetSeries obj)
            {
                return obj.SeriesID.GetHashCode();
            }
        }

        /// <summary>
        /// Holds a new tree node with its ID set, plus its parent's ID kept beside it, so the node
        /// can be attached to its parent later.
        /// </summary>
        private class TreeNodeWithParent
        {
            public TreeNodeWithParent(int ID, int ParentID)
            {
                TreeNode = new NormalTreeNode();
                TreeNode.ID = ID;
                this.ParentID = ParentID;
            }
            public NormalTreeNode TreeNode { get; set; }
            public int ParentID { get; set; }
        }

        /// <summary>
        /// Loads price-mod name translations for the current culture into TranslationHelper, unless
        /// they are already present. Each row adds one pair of untranslated and translated name. In
        /// remote mode a NOLOCK hint follows each of the two tables.
        /// </summary>
        public static void LoadPriceModsTranslations(System.Data.IDbConnection connection, bool RemoteMode)
        {
            // If translations have already been loaded, don't load them again.
            if (TranslationHelper.HasPriceModsTranslations())
            {
                return;
            }

            System.Text.StringBuilder query = new StringBuilder();
            query.AppendLine("SELECT PM.Name AS Name, PMT.Name as TranslatedName FROM PriceModsIdentityID PM");

            if (RemoteMode)
            {
                query.AppendLine("WITH (NOLOCK)");
            }

            query.AppendLine("INNER JOIN PriceModsTranslations PMT");

            if (RemoteMode)
            {
                query.AppendLine("WITH (NOLOCK)");
            }

            query.AppendLine("ON PM.ID = PMT.ID");
            query.AppendLine("WHERE LCID = @LCID");

            using (IDbCommand command = connection.CreateCommand())
            {
                command.CommandText = query.ToString();

                // Add our language id
                IDbDataParameter parameter = command.CreateParameter();
                parameter.ParameterName = "LCID";
                // The current culture's LCID picks which translations the query returns, for
                // example 1033 for en-US; the same LCID is passed when each pair is stored below.
                parameter.Value = System.Globalization.CultureInfo.CurrentCulture.LCID;
                command.Parameters.Add(parameter);

                using (IDataReader reader = command.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        string untranslatedName = reader["Name"].ToString();
                        string translatedName = reader["TranslatedName"].ToString();

                        // Add it to the global table
                        TranslationHelper.AddPriceModsTranslation(CultureInfo.CurrentCulture.LCID, untranslatedName, translatedName);
                    }
                }
            }
        }

        #endregion
    }
}
