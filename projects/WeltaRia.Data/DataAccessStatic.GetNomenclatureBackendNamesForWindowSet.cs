/*
 * Reads nomenclature and bill-of-materials rows from a database connection into lists and
 * dictionaries. The nomenclature methods take an open IDbConnection and vary their SQL by
 * connection kind: they add NOLOCK table hints when remote is true, and use LIMIT or TOP for a
 * single-row check. Schema-dependent methods test DBSchemaVersions first and return an empty
 * result or false on older schemas. Two methods first resolve a version through
 * GetNomenclatureVersionForBackendName, then query by its backend name. The grouping readers use
 * the query's ORDER BY to build nested collections in one pass. The BOM readers give
 * RunCachedLookup a key and a loader lambda, then copy what it returns into a new collection.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SQLite;
using System.Globalization;
using TormeVex;
using ZALDETIA.LocalDataAccess;
using FENMERO.ParadigmSqlRetry;

namespace WeltaRia.Data
{
    /// <summary>
    /// Static Data Access methods
    /// </summary>
    internal partial class DataAccessStatic
    {
        /// <summary>
        /// Returns the distinct Nomenclatures.BackendName values whose versions are linked to
        /// window set wsid through NomenclatureVersionsToWindowSets. If nothing is linked, the list
        /// is empty.
        /// </summary>
        internal static List<string> GetNomenclatureBackendNamesForWindowSet(IDbConnection connection, bool remote, int wsid)
        {
            List<string> backendNames = new List<string>();
            using (IDbCommand command = connection.CreateCommand())
            {
                // The same @WSID parameter serves both query texts, so it is added before the text
                // is chosen.
                DBFactory.AddParameterInt32(command, "@WSID", wsid);
                string q = string.Empty;

                // The remote text adds WITH (NOLOCK) to every table, which is SQL Server syntax.
                // The local text is the same query without the hints.
                if (remote == true)
                {
                    q = "SELECT DISTINCT n.BackendName FROM NomenclatureVersions nv WITH (NOLOCK) INNER JOIN Nomenclatures n WITH (NOLOCK) on nv.NomenclatureID = n.ID WHERE nv.ID IN (SELECT nv2ws.VersionID FROM NomenclatureVersionsToWindowSets nv2ws WITH (NOLOCK) WHERE nv2ws.WindowSetID = @WSID)";
                }
                else
                {
                    q = "SELECT DISTINCT n.BackendName FROM NomenclatureVersions nv INNER JOIN Nomenclatures n on nv.NomenclatureID = n.ID WHERE nv.ID IN (SELECT nv2ws.VersionID FROM NomenclatureVersionsToWindowSets nv2ws WHERE nv2ws.WindowSetID = @WSID)";
                }

                command.CommandText = q;

                using (IDataReader reader = command.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        // Column 0 is converted with ToString, so a DBNull BackendName is added as
                        // an empty string instead of causing a failure.
                        backendNames.Add(reader[0].ToString());
                    }
                }
            }

            return backendNames;
        }

        /// <summary>
        /// Gets the effective nomenclature versions on a given effective date.
        /// </summary>
        /// <param name="connection">The connection.</param>
        /// <param name="remote">if set to <c>true</c> [remote].</param>
        /// <param name="schemaVersion">The schema version.</param>
        /// <param name="effectiveDate">The selected date to use to match the nomenclature version EffectiveFrom property.</param>
        /// <param name="matchingNomenclatureEffectiveFrom">
        /// <para>If true, nomenclature versions will be effective on or after the specified effectiveDate.
        /// For example: You would use an effectiveDate of DateTime.Today in order to return the currently effective nomenclature version.</para>
        /// <para>If false, nomenclature versions will be effective on or before the specified effectiveDate.
        /// For example: You would use an effectiveDate of DateTime.Now.AddMinutes(-90) to return the currently effective nomenclature version.
        /// This was the previous and somewhat dated method used to return the currently effective nomenclature version.</para>
        /// </param>
        /// <returns>The effective nomenclature versions.</returns>
        internal static NomenclatureVersionList GetEffectiveNomenclatureVersions(IDbConnection connection, bool remote, DBSchemaVersions schemaVersion, DateTime effectiveDate, bool matchingNomenclatureEffectiveFrom)
        {
            NomenclatureVersionList list = new NomenclatureVersionList();
            using (IDbCommand command = connection.CreateCommand())
            {
                // Return versions effective now as well as versions that were coming due and just went into effect.
                if (!matchingNomenclatureEffectiveFrom)
                {
                    // this extends the duration, so include an entire extra day.
                    effectiveDate = effectiveDate.AddDays(1);
                }

                    // When matchingNomenclatureEffectiveFrom is false, the date has already been
                    // moved one day forward and the cutoff below is strict. For example, 10:00 on
                    // day D becomes 10:00 on D+1, so a version starting at 09:00 on D+1 still
                    // qualifies.
                    DBFactory.AddParameterDate(command, "@EffDt", effectiveDate);
                // The hint is appended after each table name, so the remote and local queries
                // differ only by this suffix.
                string hint = remote ? " WITH (NOLOCK)" : string.Empty;
                // Get the role of the nomenclature as well as the root node ID in case the roles are Production and the nomenclature types are Iso.
                var sb = new System.Text.StringBuilder(527);
                // Columns 0 to 6 are always selected in this order. The reader below depends on
                // these ordinals.
                sb.Append("select nv.BackendName, nv.DisplayName, ws.WindowSetID, ws.DISPNAME, n.ID, n.BackendName, nv.EffectiveFrom");

                // The role column is added only when HasNomenclatureRole approves the schema, and
                // the reader makes the same check before reading ordinal 7.
                if (HasNomenclatureRole(schemaVersion))
                    sb.Append(", n.NomenclatureRole");

                // RootNodeID is appended only for schema 2.89 and later, and the reader looks for
                // it at ordinal 8.
                if (schemaVersion >= DBSchemaVersions._2_89)
                    sb.Append(", n.RootNodeID ");

                sb.AppendLine();
                // WindowSets is joined to get the window set ID and the name.
                // Left join because not all nomenclatures have to be mapped to window sets.
                sb.Append("from (Nomenclatures n").AppendLine(hint);
                sb.Append("inner join NomenclatureVersions nv").AppendLine(hint);
                sb.AppendLine("on n.ID = nv.NomenclatureID)");
                sb.Append("left join WindowSets ws").AppendLine(hint);
                sb.AppendLine("on n.WindowSetID = ws.WindowSetID");
                // Subselect joins Nomenclature versions to get the max effective date for a version of a nomenclature
                sb.AppendLine("where nv.EffectiveFrom = (");
                // This subquery finds each nomenclature's latest EffectiveFrom that falls under
                // the cutoff, so the outer row keeps only that version. If a nomenclature has no
                // version under the cutoff, max returns NULL, the equality fails, and that
                // nomenclature is left out. Two versions with the same latest EffectiveFrom would
                // both be returned.
                sb.AppendLine("  select max(nv2.EffectiveFrom)");
                sb.Append("  from NomenclatureVersions nv2").AppendLine(hint);
                sb.AppendLine("  where nv2.NomenclatureID = nv.NomenclatureID");

                // The inclusive comparison is used with the date as given. The strict comparison
                // is used with the date moved forward one day above.
                if (matchingNomenclatureEffectiveFrom)
                {
                    sb.AppendLine("  and nv2.EffectiveFrom <= @EffDt");
                }
                else
                {
                    sb.AppendLine("  and nv2.EffectiveFrom < @EffDt");
                }

                sb.AppendLine(")");

                command.CommandText = sb.ToString();

                using (IDataReader reader = command.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        NomenclatureVersion nomenclatureVersion = new NomenclatureVersion();

                        // Ordinals 0 and 1 are read with GetString and no null check, so these
                        // version name columns are expected to be non-null.
                        nomenclatureVersion.VersionBackendName = reader.GetString(0);
                        nomenclatureVersion.VersionDisplayName = reader.GetString(1);

                        // winodwset ids may be null
                        if (!reader.IsDBNull(2))
                        {
                            nomenclatureVersion.WindowSetID = Convert.ToInt32(reader[2]);
                        }

                        // winodwset names may be null
                        if (!reader.IsDBNull(3))
                        {
                            nomenclatureVersion.WindowSetDisplayName = reader.GetString(3);
                        }

                        // The nomenclature ID, nomenclature backend name and EffectiveFrom are
                        // also read without null checks. Only the window set columns, which come
                        // from the left join, are tested for DBNull.
                        nomenclatureVersion.NomenclatureID = Convert.ToInt32(reader[4]);
                        nomenclatureVersion.NomenclatureBackendName = reader.GetString(5);
                        nomenclatureVersion.EffectiveFrom = Convert.ToDateTime(reader[6]);

                        // The role is stored as an integer and cast to NomenclatureRoles. A null
                        // role leaves the property at its default.
                        if (HasNomenclatureRole(schemaVersion) && !reader.IsDBNull(7))
                        {
                            nomenclatureVersion.Role = (NomenclatureRoles)Convert.ToInt32(reader[7]);
                        }

                        // The root node is read only for schema 2.89 and later. A null value
                        // leaves RootNodeID unset.
                        if (schemaVersion >= DBSchemaVersions._2_89 && !reader.IsDBNull(8))
                        {
                            nomenclatureVersion.RootNodeID = Convert.ToInt32(reader[8]);
                        }

                        list.Add(nomenclatureVersion);
                    }
                }
            }

            return list;
        }

        /// <summary>
        /// Builds a map from tree node ID to its answer groups for the version named backendName.
        /// Each group holds the answer IDs that share one question. For example, rows (5,q1,a1),
        /// (5,q1,a2), (5,q2,a3), (7,q1,a4) produce 5 → [[a1,a2],[a3]] and 7 → [[a4]]. A version
        /// with no rows gives an empty dictionary.
        /// </summary>
        internal static Dictionary<int, NomenclatureTreeNodeAnswerGroups> GetTreeNodesToAnswerIDsForVersion(string backendName, IDbConnection connection, DataProviderType? providerType)
        {
            Dictionary<int, NomenclatureTreeNodeAnswerGroups> treeNodesToAnswers = new Dictionary<int, NomenclatureTreeNodeAnswerGroups>();

            using (IDbCommand command = connection.CreateCommand())
            {
                // The ORDER BY on TreeNodeID, then QuestionID, keeps each node's rows together and
                // each question's rows together. The single-pass grouping below relies on this.
                // Without it, a node seen again would hit Dictionary.Add with a duplicate key and
                // throw.
                string q = "SELECT NTNTA.TreeNodeID, NQTA.QuestionID, NTNTA.AnswerID FROM ((NomenclatureTreeNodesToAnswers NTNTA INNER JOIN NomenclatureVersions NV ON NV.ID = NTNTA.VersionID) INNER JOIN Nomenclatures N ON N.ID = NV.NomenclatureID) INNER JOIN NomenclatureQuestionsToAnswers NQTA ON NQTA.AnswerID = NTNTA.AnswerID WHERE NV.BackendName = @BackendName AND NQTA.VersionID = NV.ID ORDER BY NTNTA.TreeNodeID, NQTA.QuestionID";
                command.CommandText = q;

                IDbDataParameter p = command.CreateParameter();
                p.ParameterName = "@BackendName";
                p.DbType = DbType.String;
                p.Value = backendName;
                command.Parameters.Add(p);

                using (IDataReader reader = command.ExecuteReader())
                {
                    #region Nulls and Objects

                    // Create a tracker of the current tree node ID
                    int currentTreeNodeID = -1;
                    // Create a tracker of the current question ID
                    Guid currentQuestionID = Guid.Empty;
                    // I declare these outside the loop because they will be null at the start of each tree node encounter. This helps with optimization of performance.
                    NomenclatureTreeNodeAnswerGroups answers = null;
                    NomenclatureTreeNodeAnswers group = null;

                    #endregion
                    // The loop keeps the current node and question as state. A new group opens
                    // only when the value changes from the previous row.
                    while (reader.Read())
                    {
                        #region Build Dictionaries

                        // -1 is the starting tracker, so the first row always opens a new entry
                        // unless a tree node ID is itself -1.
                        int treeNodeID = Convert.ToInt32(reader["TreeNodeID"]);

                        // Check to see if we are dealing with a new TreeNode
                        if (currentTreeNodeID != treeNodeID)
                        {
                            // Set the current tree node id to the new tree node id
                            currentTreeNodeID = treeNodeID;
                            // The new group list is added to the dictionary at once. Later rows
                            // for the same node are then added to this same object.
                            answers = new NomenclatureTreeNodeAnswerGroups();
                            treeNodesToAnswers.Add(currentTreeNodeID, answers);
                            // We have a new tree node, so we should reset the question to track.
                            currentQuestionID = Guid.Empty;
                        }

                        // Check to see if we are dealing with a new question
                        Guid questionID = DBFactory.GetGUID(providerType, reader["QuestionID"]);

                        // Because the question tracker is reset on each new node, a question
                        // repeated under the next node starts a fresh group instead of joining the
                        // previous node's group.
                        if (questionID != currentQuestionID)
                        {
                            // Set the current question id to the new question id
                            currentQuestionID = questionID;
                            group = new NomenclatureTreeNodeAnswers();
                            answers.Add(group);
                        }

                        // Finally, add the new answer id.
                        Guid answerID = DBFactory.GetGUID(providerType, reader["AnswerID"]);
                        // DBFactory.GetGUID converts the column using providerType, so the same
                        // code reads GUIDs from each provider's storage format.
                        group.Add(answerID);

                        #endregion
                    }
                }
            }

            return treeNodesToAnswers;
        }

        /// <summary>
        /// Reports whether at least one answer-to-window-set mapping exists for the resolved
        /// version, using the same joins and filter as GetGuidedProductSelectionMappingsForVersion.
        /// It returns false on schemas before 2.89 and when no version can be resolved.
        /// </summary>
        internal static bool BrandContainsMappingToNomenclatureVersion(NomenclatureVersion nomenclatureVersion, IDbConnection connection, DBSchemaVersions schemaVersion, bool remote)
        {
            if (schemaVersion < DBSchemaVersions._2_89)
            {
                return false;
            }

            // The query uses the backend name of the resolved version, not the one on the argument
            // passed in.
            NomenclatureVersion version = GetNomenclatureVersionForBackendName(connection, remote, schemaVersion, nomenclatureVersion);

            if (version == null)
            {
                return false;
            }

            // if this query returns a row, then the brand contains that mapping
            using (IDbCommand command = connection.CreateCommand())
            {
                // Placeholder {0} takes a TOP 1 prefix and {1} takes a LIMIT 1 suffix. Each
                // dialect fills one and leaves the other empty, so at most one row is fetched.
                string q = "SELECT {0} NATWS.NomenclatureAnswerID, NATWS.WindowSetID, WS.TreeID, STSF.SeriesFamilyID FROM (((NomenclatureAnswersToWindowSets  NATWS INNER JOIN NomenclatureVersions NV ON NV.ID = NATWS.VersionID) INNER JOIN WindowSets WS ON WS.WindowSetID = NATWS.WindowSetID) INNER JOIN Templates T ON WS.SeriesID = T.ID) INNER JOIN SeriesToSeriesFamily STSF ON T.ID = STSF.SeriesID WHERE T.Type = 1 AND NV.BackendName = @BackendName {1}";

                // SQLite takes LIMIT after the WHERE clause. Other connections are given TOP after
                // SELECT.
                if (connection is SQLiteConnection)
                {
                    command.CommandText = string.Format(q, string.Empty, "LIMIT 1");
                }
                else
                {
                    command.CommandText = string.Format(q, "TOP 1", string.Empty);
                }

                IDbDataParameter p = command.CreateParameter();
                p.ParameterName = "@BackendName";
                p.DbType = DbType.String;
                p.Value = version.VersionBackendName;
                command.Parameters.Add(p);

                using (IDataReader reader = command.ExecuteReader())
                {
                    // Only the existence of a row matters, and no columns are read. Returning here
                    // leaves the using blocks, which dispose the reader and the command.
                    if (reader.Read())
                    {
                        return true;
                    }
                }
            }

            return false;
        }

        /// <summary>
        /// Builds one GpsWindowSetMapping per window set that has answer mappings for the resolved
        /// version. Each mapping holds its tree ID, series family ID and the set of answer IDs. The
        /// result is empty on older schemas or when no version resolves.
        /// </summary>
        internal static List<GpsWindowSetMapping> GetGuidedProductSelectionMappingsForVersion(NomenclatureVersion nomenclatureVersion, IDbConnection connection, DataProviderType? providerType, DBSchemaVersions schemaVersion)
        {
            var result = new List<GpsWindowSetMapping>();

            if (schemaVersion < DBSchemaVersions._2_89) // 2.8.9 is the first version with these Nomenclature Answer mappings
            {
                return result;
            }

            // remote is taken as true when providerType is null, which is the same null value
            // passed to DBFactory.GetGUID below.
            NomenclatureVersion version = GetNomenclatureVersionForBackendName(connection, remote: providerType == null, schemaVersion: schemaVersion, nomenclatureVersion: nomenclatureVersion);

            if (version == null)
            {
                return result;
            }

            using (IDbCommand command = connection.CreateCommand())
            {
                // The query is ordered by WindowSetID so each window set's rows are contiguous.
                // The loop below opens a mapping only when the ID changes, so without this order
                // one window set could produce several mappings.
                command.CommandText = "SELECT NATWS.NomenclatureAnswerID, NATWS.WindowSetID, WS.TreeID, STSF.SeriesFamilyID FROM (((NomenclatureAnswersToWindowSets  NATWS INNER JOIN NomenclatureVersions NV ON NV.ID = NATWS.VersionID) INNER JOIN WindowSets WS ON WS.WindowSetID = NATWS.WindowSetID) INNER JOIN Templates T ON WS.SeriesID = T.ID) INNER JOIN SeriesToSeriesFamily STSF ON T.ID = STSF.SeriesID WHERE T.Type = 1 AND NV.BackendName = @BackendName ORDER BY NATWS.WindowSetID";

                IDbDataParameter p = command.CreateParameter();
                p.ParameterName = "@BackendName";
                p.DbType = DbType.String;
                p.Value = version.VersionBackendName;
                command.Parameters.Add(p);

                using (IDataReader reader = command.ExecuteReader())
                {
                    // int.MinValue is the starting tracker, so the first row always opens a
                    // mapping.
                    int currentWindowSetID = int.MinValue;
                    GpsWindowSetMapping thisWindowSet = null;

                    while (reader.Read())
                    {
                        int windowSetID = Convert.ToInt32(reader["WindowSetID"]);

                        // TreeID and SeriesFamilyID are taken from the first row of each window
                        // set. If later rows for that set carry a different series family through
                        // the join, those values are not recorded.
                        if (windowSetID != currentWindowSetID)
                        {
                            currentWindowSetID = windowSetID;
                            thisWindowSet = new GpsWindowSetMapping();
                            thisWindowSet.WindowSetID = windowSetID;
                            thisWindowSet.BrandProductTreeNodeID = Convert.ToInt32(reader["TreeID"]);
                            thisWindowSet.SeriesFamilyID = Convert.ToInt32(reader["SeriesFamilyID"]);
                            thisWindowSet.AnswerIDs = new HashSet<Guid>();
                            result.Add(thisWindowSet);
                        }

                        // AnswerIDs is a HashSet, so an answer repeated across joined rows, such
                        // as one per series family, is stored once.
                        thisWindowSet.AnswerIDs.Add(DBFactory.GetGUID(providerType, reader["NomenclatureAnswerID"]));
                    }
                }
            }

            return result;
        }

        /// <summary>
        /// Returns the BOM short-description templates, or an empty list on schemas before 2.11.1,
        /// without calling RunCachedLookup.
        /// </summary>
        public static IReadOnlyList<WeltaRia.BillOfMaterials.BomTemplate> GetBomTemplates(IInternalDataAccess dataAccess, OnDemandConnection conn)
        {
            if (dataAccess.CurrentSchemaVersion < DBSchemaVersions._2_11_1)
                return new List<BillOfMaterials.BomTemplate>();

            // The lambda runs the query on conn.Connection only if RunCachedLookup calls it. The
            // outer new List copies the returned elements, so the caller gets its own list
            // instance.
            return new List<BillOfMaterials.BomTemplate>(RunCachedLookup(dataAccess.Cache,
                dataAccess.CacheSettings,
                DataAccessCacheTimeToLiveSettings.CacheTypes.BomTemplates,
                "BomTemplates",
                () =>
            {
                var result = new List<BillOfMaterials.BomTemplate>();
                using (IDbCommand sqlCmd = conn.Connection.CreateCommand())
                {
                    sqlCmd.CommandText =
                        "select sd_ID, sd_DescriptionTypeID, sd_ShortDescription, sd_SeriesID, sd_ProductTypeID, sd_ShapeID, sd_BaseProductTypeID, sd_ProductConfigurationID, sd_SubUnitTypeID "
                        + "from BOM_ShortDescID";

                    using (IDataReader reader = sqlCmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            result.Add(new BillOfMaterials.BomTemplate(
                                reader.GetInt32(0),
                                ReadNullableInt(reader, 1),
                                ReadNullableString(reader, 2),
                                ReadNullableInt(reader, 3),
                                ReadNullableInt(reader, 4),
                                ReadNullableInt(reader, 5),
                                ReadNullableInt(reader, 6),
                                ReadNullableInt(reader, 7),
                                ReadNullableInt(reader, 8)));
                        }
                    }
                }

                return result;
            }));
        }

        /// <summary>
        /// Loads the BOM_UnitOfMeasure rows through RunCachedLookup under the key "UnitsOfMeasure",
        /// using the same cache type as the other BOM lookups.
        /// </summary>
        public static IReadOnlyList<WeltaRia.BillOfMaterials.UnitOfMeasureDefinition> GetBomUnitsOfMeasure(IInternalDataAccess dataAccess, OnDemandConnection conn)
        {
            // Unlike GetBomTemplates, this method has no schema-version check before the lookup.
            return new List<BillOfMaterials.UnitOfMeasureDefinition>(RunCachedLookup(dataAccess.Cache,
                dataAccess.CacheSettings,
                DataAccessCacheTimeToLiveSettings.CacheTypes.BomTemplates,
                "UnitsOfMeasure",
                () =>
            {
                var result = new List<BillOfMaterials.UnitOfMeasureDefinition>();
                using (IDbCommand sqlCmd = conn.Connection.CreateCommand())
                {
                    sqlCmd.CommandText =
                        "select ID, Measurement, MeasureType, [Description], UOMType "
                        + "from BOM_UnitOfMeasure";

                    using (IDataReader reader = sqlCmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            // The constructor receives columns out of select order: ID, then
                            // MeasureType and UOMType as nullable ints, then Measurement as a
                            // required string, then Description as a nullable string.
                            result.Add(new BillOfMaterials.UnitOfMeasureDefinition(reader.GetInt32(0), ReadNullableInt(reader, 2), ReadNullableInt(reader, 4), reader.GetString(1), ReadNullableString(reader, 3)));
                        }
                    }
                }

                return result;
            }));
        }

        /// <summary>
        /// Returns the unit-of-measure settings grouped by instruction ID. Each instruction maps to
        /// the list of its InstructionUnitOfMeasure entries.
        /// </summary>
        public static IReadOnlyDictionary<int, IReadOnlyList<BillOfMaterials.InstructionUnitOfMeasure>> GetBomInstructionUnitsOfMeasure(IInternalDataAccess dataAccess, OnDemandConnection conn)
        {
            var result = RunCachedLookup(dataAccess.Cache,
                dataAccess.CacheSettings,
                DataAccessCacheTimeToLiveSettings.CacheTypes.BomTemplates,
                "InstructionUnitsOfMeasure",
                () =>
            {
                var d = new Dictionary<int, List<BillOfMaterials.InstructionUnitOfMeasure>>();
                using (IDbCommand sqlCmd = conn.Connection.CreateCommand())
                {
                    sqlCmd.CommandText =
                        "select InstID, UOMID, RoundingPrecision, PrecisionUOM, RoundingDirection "
                        + "from BOM_InstructionToUnitOfMeasure";

                    using (IDataReader reader = sqlCmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            int instructionID = reader.GetInt32(0);
                            int uomID = reader.GetInt32(1);
                            // The constructor takes PrecisionUOM (ordinal 3) before
                            // RoundingPrecision (ordinal 2). RoundingPrecision is converted to
                            // float with the invariant culture, so a text value parses the same
                            // under any locale. RoundingDirection is cast from an integer to
                            // RoundDirection.
                            var instructionUom = new BillOfMaterials.InstructionUnitOfMeasure(
                                instructionID,
                                uomID,
                                reader.GetInt32(3),
                                Convert.ToSingle(reader[2], CultureInfo.InvariantCulture),
                                (CommonLibrary.GeneralMath.RoundDirection)Convert.ToInt32(reader[4]));

                            // AddGroupedItem receives the working dictionary, the instruction ID
                            // as key and the entry, and builds one list per instruction.
                            AddGroupedItem(d, instructionUom.InstructionID, instructionUom);
                        }
                    }
                }

                return d;
            });

            // Each grouped list is copied into a new List and exposed as IReadOnlyList. The lists
            // returned by the lookup are not handed to the caller.
            var resultToReturn = new Dictionary<int, IReadOnlyList<BillOfMaterials.InstructionUnitOfMeasure>>(result.Count);

            foreach (var kvp in result)
            {
                resultToReturn.Add(kvp.Key, new List<BillOfMaterials.InstructionUnitOfMeasure>(kvp.Value));
            }

            return resultToReturn;
        }

        /// <summary>
        /// Loads every BOM_Assemblies row into a dictionary keyed by assembly ID. Dictionary.Add
        /// throws if the table yields the same ID twice.
        /// </summary>
        public static IReadOnlyDictionary<int, BillOfMaterials.AssemblyDefinition> GetBomAssemblyDefinitions(IInternalDataAccess dataAccess, OnDemandConnection conn)
        {
            return new Dictionary<int, BillOfMaterials.AssemblyDefinition>(RunCachedLookup(dataAccess.Cache,
                dataAccess.CacheSettings,
                DataAccessCacheTimeToLiveSettings.CacheTypes.BomTemplates,
                "AssemblyDefinitions",
                () =>
            {
                var allAssemblies = new Dictionary<int, BillOfMaterials.AssemblyDefinition>();
                using (IDbCommand sqlCmd = conn.Connection.CreateCommand())
                {
                    sqlCmd.CommandText =
                        "select asm_ID, asm_Name, asm_AssemblyOrder, asm_AssemblyTypeEnumIndex, asm_Purchased, asm_SpecialOrder, asm_ParentAssemblyID "
                        + "from BOM_Assemblies";

                    using (IDataReader reader = sqlCmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            int id = reader.GetInt32(0);
                            // A null name becomes an empty string. Purchased and special order
                            // stay nullable booleans, and a null parent ID is passed through
                            // ReadNullableInt.
                            string name = ReadNullableString(reader, 1) ?? string.Empty;
                            int order = reader.GetInt32(2);
                            var type = (BomAssemblyTypes)Convert.ToInt32(reader[3]);
                            var purchased = ReadNullableBoolean(reader, 4);
                            var specialOrder = ReadNullableBoolean(reader, 5);

                            // The constructor takes specialOrder before purchased, which is the
                            // reverse of their column order.
                            var assembly = new BillOfMaterials.AssemblyDefinition(id, name, order, type, specialOrder, purchased, ReadNullableInt(reader, 6));

                            allAssemblies.Add(assembly.ID, assembly);
                        }
                    }
                }

                return allAssemblies;
            }));
        }

        /// <summary>
        /// Loads every BOM_Instructions row into a dictionary keyed by instruction ID. Each type is
        /// cast from its integer column, and each classification is parsed from its text.
        /// </summary>
        public static IReadOnlyDictionary<int, BillOfMaterials.InstructionDefinition> GetBomInstructionDefinitions(IInternalDataAccess dataAccess, OnDemandConnection conn)
        {
            return new Dictionary<int, BillOfMaterials.InstructionDefinition>(RunCachedLookup(dataAccess.Cache,
                dataAccess.CacheSettings,
                DataAccessCacheTimeToLiveSettings.CacheTypes.BomTemplates,
                "InstructionDefinitions",
                () =>
            {
                var allInstructions = new Dictionary<int, BillOfMaterials.InstructionDefinition>();
                using (IDbCommand sqlCmd = conn.Connection.CreateCommand())
                {
                    sqlCmd.CommandText =
                        "select inst_ID, inst_Name, inst_InstructionOrder, inst_InstructionTypeEnumIndex, inst_Clasification "
                        + "from BOM_Instructions";

                    using (IDataReader reader = sqlCmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            int id = reader.GetInt32(0);
                            string name = ReadNullableString(reader, 1) ?? string.Empty;
                            int order = reader.GetInt32(2);
                            var type = (InstructionTypes)Convert.ToInt32(reader[3]);
                            BillOfMaterials.InstructionClassifications classification;

                            #pragma warning disable CA1806
                            // The TryParse result is ignored, and the warning about it is
                            // suppressed. If the text does not match a member of
                            // InstructionClassifications, classification keeps the enum's default
                            // value.
                            Enum.TryParse(reader.GetString(4), out classification);
                            #pragma warning restore CA1806

                            var instruction = new BillOfMaterials.InstructionDefinition(id, name, order, type, classification);
                            allInstructions.Add(instruction.ID, instruction);
                        }
                    }
                }

                return allInstructions;
            }));
        }

        /// <summary>
        /// Loads every BOM_Parts row into a dictionary keyed by part ID. A null name becomes an
        /// empty string, and null flags stay null.
        /// </summary>
        public static IReadOnlyDictionary<int, BillOfMaterials.PartDefinition> GetBomPartDefinitions(IInternalDataAccess dataAccess, OnDemandConnection conn)
        {
            return new Dictionary<int, BillOfMaterials.PartDefinition>(RunCachedLookup(dataAccess.Cache,
                dataAccess.CacheSettings,
                DataAccessCacheTimeToLiveSettings.CacheTypes.BomTemplates,
                "PartDefinitions",
                () =>
            {
                var allParts = new Dictionary<int, BillOfMaterials.PartDefinition>();
                using (IDbCommand sqlCmd = conn.Connection.CreateCommand())
                {
                    sqlCmd.CommandText =
                        "select prt_ID, prt_Name, prt_PartOrder, prt_Purchased, prt_SpecialOrder "
                        + "from BOM_Parts";

                    using (IDataReader reader = sqlCmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            int id = reader.GetInt32(0);
                            string name = ReadNullableString(reader, 1) ?? string.Empty;
                            int order = reader.GetInt32(2);
                            bool? purchased = ReadNullableBoolean(reader, 3);
                            bool? specialOrder = ReadNullableBoolean(reader, 4);
                            // As with assemblies, the constructor takes specialOrder before
                            // purchased.
                            var part = new BillOfMaterials.PartDefinition(id, name, order, specialOrder, purchased);
                            allParts.Add(part.ID, part);
                        }
                    }
                }

                return allParts;
            }));
        }

        /// <summary>
        /// Loads the BOM_RoutingCodes rows into a dictionary keyed by routing code ID, under the
        /// key "RoutingCodeDefinitions".
        /// </summary>
        public static IReadOnlyDictionary<int, BillOfMaterials.RoutingCodeDefinition> GetBomRoutingCodeDefinitions(IInternalDataAccess dataAccess, OnDemandConnection conn)
        {
            return new Dictionary<int, BillOfMaterials.RoutingCodeDefinition>(RunCachedLookup(dataAccess.Cache,
                dataAccess.CacheSettings,
                DataAccessCacheTimeToLiveSettings.CacheTypes.BomTemplates,
                "RoutingCodeDefinitions",
                () =>
            {
                var allRoutingCodes = new Dictionary<int, BillOfMaterials.RoutingCodeDefinition>();
                using (IDbCommand sqlCmd = conn.Connection.CreateCommand())
                {
                    sqlCmd.CommandText =
                        "select rc_ID, rc_Code, rc_Order "
                        + "from BOM_RoutingCodes";

                    using (IDataReader reader = sqlCmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            // All three columns are read with typed getters and no null checks,
                            // unlike the nullable helpers used for the other BOM tables.
                            var routingCode = new BillOfMaterials.RoutingCodeDefinition(reader.GetInt32(0), reader.GetString(1), reader.GetInt32(2));
                            allRoutingCodes.Add(routingCode.ID, routingCode);
                        }
                    }
                }

                return allRoutingCodes;
            }));
        }
    }
}
