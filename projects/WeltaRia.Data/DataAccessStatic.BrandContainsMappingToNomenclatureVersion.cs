/*
 * Reads guided-product-selection mappings, client grouping memberships, local SQLToAccess database
 * paths and grille app and pattern objects from an open database connection, and assigns filter
 * types to grille questions and answers. The two nomenclature methods first resolve the requested
 * version with GetNomenclatureVersionForBackendName and then query window-set mappings by its
 * backend name. Client grouping IDs go through RunCachedLookup, which receives a delegate that
 * runs two queries and merges direct and indirect memberships. The grille loader calls
 * BuildProductFilterRulesHash before its per-question loop, so the rule hash and key exist before
 * any rule lookups.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using TormeVex;
using TormeVex.ProductGroups;
using TormeVex.CentralizedProductFiltering;
using ZALDETIA.LocalDataAccess;
using WeltaRia.Data.Cache;
using System.Data.SQLite;
using System.IO;

namespace WeltaRia.Data
{
	internal partial class DataAccessStatic
	{
		#region Transitional Methods

		/// <summary>
		/// Returns true when at least one type-1 template window set is mapped to the resolved
		/// version, and false for schemas older than v89 or when the version cannot be resolved. It
		/// runs the same join as GetGuidedProductSelectionMappingsForVersion but reads at most one
		/// row.
		/// </summary>
		internal static bool BrandContainsMappingToNomenclatureVersion(NomenclatureVersion nomenclatureVersion, IDbConnection connection, DBSchemaVersions schemaVersion, bool remote)
		{
			if (schemaVersion < DBSchemaVersions.v89_00_00_000) // older backends are not compatible with NomenclatureVersion-based GPS
			{
				return false;
			}

			NomenclatureVersion existingNomenclatureVersion = GetNomenclatureVersionForBackendName(connection, remote, schemaVersion, nomenclatureVersion);
			if (existingNomenclatureVersion == null)
			{
				return false;
			}

			using (IDbCommand command = connection.CreateCommand())
			{
				// {0} and {1} hold the row-limit syntax for each provider; for SQLite the text
				// becomes "SELECT  NATWS... @BackendName LIMIT 1", otherwise "SELECT TOP 1
				// NATWS... @BackendName ".
				const string sql =
					"SELECT {0} " +
					"NATWS.NomenclatureAnswerID, " +
					"NATWS.WindowSetID, " +
					"WS.TreeID, " +
					"STSF.SeriesFamilyID " +
					"FROM (((NomenclatureAnswersToWindowSets  NATWS " +
					"INNER JOIN NomenclatureVersions NV ON NV.ID = NATWS.VersionID) " +
					"INNER JOIN WindowSets WS ON WS.WindowSetID = NATWS.WindowSetID) " +
					"INNER JOIN Templates T ON WS.SeriesID = T.ID) " +
					"INNER JOIN SeriesToSeriesFamily STSF ON T.ID = STSF.SeriesID " +
					"WHERE T.Type = 1 AND NV.BackendName = @BackendName {1}";

				if (connection is SQLiteConnection)
				{
					command.CommandText = string.Format(sql, string.Empty, "LIMIT 1");
				}
				else
				{
					command.CommandText = string.Format(sql, "TOP 1", string.Empty);
				}

				IDbDataParameter parameter = command.CreateParameter();
				parameter.ParameterName = "@BackendName";
				parameter.DbType = DbType.String;
				// The backend name comes from the resolved version, not from the argument, so the
				// lookup uses the stored spelling.
				parameter.Value = existingNomenclatureVersion.VersionBackendName;
				command.Parameters.Add(parameter);

				using (IDataReader reader = command.ExecuteReader())
				{
					// Only whether a first row exists matters; no column is read.
					return reader.Read();
				}
			}
		}

		/// <summary>
		/// Builds one GpsWindowSetMapping per window set for the version, each with the set of
		/// nomenclature answer IDs mapped to it. An empty list comes back for pre-v89 schemas, an
		/// unresolved version or no matching rows.
		/// </summary>
		internal static List<GpsWindowSetMapping> GetGuidedProductSelectionMappingsForVersion(NomenclatureVersion nomenclatureVersion, IDbConnection connection, DataProviderType? providerType, DBSchemaVersions schemaVersion)
		{
			List<GpsWindowSetMapping> guidedProductSelectionMappings = new List<GpsWindowSetMapping>();
			if (schemaVersion < DBSchemaVersions.v89_00_00_000) // older backends are not compatible with NomenclatureVersion-based GPS
			{
				return guidedProductSelectionMappings;
			}

			// A null providerType is treated as remote, the same convention
			// GetClientGroupingIdsImplementation uses for its table hint.
			bool remote = (providerType == null);
			NomenclatureVersion existingNomenclatureVersion = GetNomenclatureVersionForBackendName(connection, remote, schemaVersion, nomenclatureVersion);
			if (existingNomenclatureVersion == null)
			{
				return guidedProductSelectionMappings;
			}

			using (IDbCommand command = connection.CreateCommand())
			{
				// The ORDER BY on WindowSetID is needed by the grouping loop below, which starts a
				// new mapping whenever the window set ID changes; unsorted rows would split one
				// window set into several mappings.
				command.CommandText =
					"SELECT " +
					"NATWS.NomenclatureAnswerID, " +
					"NATWS.WindowSetID, " +
					"WS.TreeID, " +
					"STSF.SeriesFamilyID " +
					"FROM (((NomenclatureAnswersToWindowSets  NATWS " +
					"INNER JOIN NomenclatureVersions NV ON NV.ID = NATWS.VersionID) " +
					"INNER JOIN WindowSets WS ON WS.WindowSetID = NATWS.WindowSetID) " +
					"INNER JOIN Templates T ON WS.SeriesID = T.ID) " +
					"INNER JOIN SeriesToSeriesFamily STSF ON T.ID = STSF.SeriesID " +
					"WHERE T.Type = 1 AND NV.BackendName = @BackendName " +
					"ORDER BY NATWS.WindowSetID";

				IDbDataParameter parameter = command.CreateParameter();
				parameter.ParameterName = "@BackendName";
				parameter.DbType = DbType.String;
				parameter.Value = existingNomenclatureVersion.VersionBackendName;
				command.Parameters.Add(parameter);

				using (IDataReader reader = command.ExecuteReader())
				{
					// int.MinValue is a sentinel, so the first row always starts a new mapping.
					int currentWindowSetId = int.MinValue;
					GpsWindowSetMapping currentMapping = null;

					while (reader.Read())
					{
						int windowSetId = Convert.ToInt32(reader["WindowSetID"]);
						// Example: rows (5, a1), (5, a2), (7, a3) give two mappings: window set 5
						// with {a1, a2} and 7 with {a3}. TreeID and SeriesFamilyID are taken from
						// the first row of each group only.
						if (windowSetId != currentWindowSetId)
						{
							currentWindowSetId = windowSetId;
							currentMapping = new GpsWindowSetMapping();
							currentMapping.WindowSetID = windowSetId;
							currentMapping.BrandProductTreeNodeID = Convert.ToInt32(reader["TreeID"]);
							currentMapping.SeriesFamilyID = Convert.ToInt32(reader["SeriesFamilyID"]);
							currentMapping.AnswerIDs = new HashSet<Guid>();
							guidedProductSelectionMappings.Add(currentMapping);
						}

						// A HashSet drops an answer ID that appears twice for the same window set.
						currentMapping.AnswerIDs.Add(DBFactory.GetGUID(providerType, reader["NomenclatureAnswerID"]));
					}
				}
			}

			return guidedProductSelectionMappings;
		}

		#endregion

		#region PKClientGrouping helper methods

		/// <summary>
		/// True when groupID is among the client's direct or indirect PK client groupings; a null
		/// client gives an empty set and so false.
		/// </summary>
		internal static bool IsClientInPKClientGrouping(IDbConnection connection, DataProviderType? providerType, int groupID, ClientInfo client, DBSchemaVersions schemaVersion, FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings cacheSettings)
		{
			HashSet<int> groupIds = GetClientGroupingIds(connection, providerType, client, schemaVersion, cache, cacheSettings);
			return groupIds.Contains(groupID);
		}

		/// <summary>
		/// A null client returns a new empty set without touching the cache.
		/// </summary>
		internal static HashSet<int> GetClientGroupingIds(IDbConnection connection, DataProviderType? providerType, ClientInfo client, DBSchemaVersions schemaVersion, FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings cacheSettings)
		{
			if (client == null)
			{
				return new HashSet<int>();
			}

			// The cache key joins the prefix, ClientID, IntegrationID and IntegrationID2 with
			// KeySeparator; string.Join writes a null element as an empty string, so a null and an
			// empty IntegrationID2 produce the same key.
			return RunCachedLookup(cache, cacheSettings, DataAccessCacheTimeToLiveSettings.CacheTypes.PKClientGroupingIds, string.Join(KeySeparator, new string[] { "PKClientGroupingIds", client.ClientID.ToString(), client.IntegrationID, client.IntegrationID2 }),
				() => GetClientGroupingIdsImplementation(connection, providerType, client, schemaVersion));
		}

		/// <summary>
		/// Gathers grouping IDs in two passes on one reused command: direct assignments matched in
		/// SQL, then grouping-to-grouping links matched in memory against client.Groupings.
		/// </summary>
		private static HashSet<int> GetClientGroupingIdsImplementation(IDbConnection connection, DataProviderType? providerType, ClientInfo client, DBSchemaVersions schemaVersion)
		{
			HashSet<int> groupIds = new HashSet<int>();
			if (client != null)
			{
				// The hint is appended only when providerType is null.
				string sqlSuffix = (providerType == null) ? " with (NOLOCK)" : String.Empty;
				using (IDbCommand command = connection.CreateCommand())
				{
					// first, get the list of PKClientGroupings directly to which this ClientInfo is assigned (if any)
					command.CommandText = "select PKClientGroupingID from PKClientGroupingsToClients" + sqlSuffix + " where (ClientID = @ClientID or (IntegrationID = @IntegrationID and (IntegrationID2 = @IntegrationID2 or ((IntegrationID2 is null or IntegrationID2 = '') and @IntegrationID2 is null))))";
					DBFactory.AddParameterGuid(command, "@ClientID", client.ClientID, providerType);
					// From schema v102 the integration IDs are bound as Unicode strings, before
					// that as ANSI strings, both with length 50.
					if (schemaVersion >= DBSchemaVersions.v102_00_00_000)
					{
						DBFactory.AddParameterUnicodeString(command, "@IntegrationID", client.IntegrationID, 50, false);
						DBFactory.AddParameterUnicodeString(command, "@IntegrationID2", client.IntegrationID2, 50, true);
					}
					else
					{
						DBFactory.AddParameterAnsiString(command, "@IntegrationID", client.IntegrationID, 50, false);
						DBFactory.AddParameterAnsiString(command, "@IntegrationID2", client.IntegrationID2, 50, true);
					}
					using (IDataReader reader = command.ExecuteReader())
					{
						while (reader.Read())
						{
							// Column 0 is PKClientGroupingID, the only selected column.
							groupIds.Add(reader.GetInt32(0));
						}
					}

					// next, get the additional PKClientGroupings to which the ClientInfo indirectly belongs
					// note that it will be all in-memory processing from here on -- it's just tricky to assemble the SQL to avoid n+1 queries here
					if (client.Groupings != null && client.Groupings.Count > 0)
					{
						// The whole link table is read with no WHERE clause, and each row is
						// tested with client.Groupings.Contains, which keeps this to one query
						// instead of one per grouping.
						command.CommandText = "select ClientGroupingID, IntegrationID, IntegrationID2, PKClientGroupingID from PKClientGroupingsToClientGroupings" + sqlSuffix;
						// The command still holds the parameters of the first query; they are
						// cleared because the new text uses none.
						command.Parameters.Clear();
						using (IDataReader reader = command.ExecuteReader())
						{
							while (reader.Read())
							{
								// Ordinals 0 to 3 follow the SELECT order: ClientGroupingID,
								// IntegrationID, IntegrationID2, PKClientGroupingID.
								Guid clientGroupingID = DBFactory.GetGUID(providerType, reader[0]);
								string integrationID = reader.IsDBNull(1) ? null : reader.GetString(1);
								string integrationID2 = reader.IsDBNull(2) ? null : reader.GetString(2);

								if (client.Groupings.Contains(clientGroupingID, integrationID, integrationID2))
								{
									// Adding to the set merges indirect IDs with direct ones
									// without duplicates.
									groupIds.Add(reader.GetInt32(3));
								}
							}
						}
					}
				}
			}

			return groupIds;
		}

		#endregion

		/// <summary>
		///   Builds a Hash Table with Product Group ObjectFilterType based on FilterType from lowest to highest and then GUID. 
		///   This speeds up determine linked filter types.
		/// </summary>
		/// <param name="cpfRuleSets">CentralizedProductFilterRuleSet</param>
		/// <param name="oProductGroupKey"></param>
		internal static void BuildProductFilterRulesHash(ref CentralizedProductFilterRuleSet cpfRuleSets, ref ProductGroupKey oProductGroupKey)
		{
			// The hash is built only while empty, so repeated calls reuse the existing table.
			if (cpfRuleSets.FilterRulesHash.Count == 0)
			{
				cpfRuleSets.BuildFilterRulesHashTable();
			}

			// A null key is replaced by a new one; because it is passed by ref, the caller's
			// variable receives it.
			if (oProductGroupKey == null)
			{
				oProductGroupKey = new ProductGroupKey();
			}
		}

		/// <summary>
		/// Returns the full local path of the SQLToAccess database. The relative path is first
		/// rewritten by SQLToAccessHelper; a result ending in ".db3" (case-sensitive) is placed
		/// under localTLSUserAppPath, any other under rootlocalDbPath.
		/// </summary>
		internal static string GetLocalSqlToAccessDBFullPath(string sqlToAccessDbRelativePath, ParadigmPlusAppConfig appConfig, string rootlocalDbPath)
		{
			string folderToSearchForSqlToAccessDB;

			string localTLSUserAppPath = rootlocalDbPath;
			// In a terminal session, with the shared app folder enabled and SQLToAccessDB among
			// the shared databases, the base becomes the terminal server's true base directory;
			// otherwise it stays rootlocalDbPath.
			if (appConfig.UseSharedAppFolderForTerminalServices && appConfig.SharedDatabasesForTerminalServices.HasFlag(SharedDatabasesForTerminalServices.SQLToAccessDB) && TormeVex.TerminalServer.TerminalServer.IsTerminalSession())
			{
				localTLSUserAppPath = TormeVex.TerminalServer.TerminalServer.GetTrueBaseDirectory();
			}

			sqlToAccessDbRelativePath = SQLToAccessHelper.UpdateFileNameAndExtensionForSqlToAccessRelativePath(sqlToAccessDbRelativePath, localTLSUserAppPath);
			if (sqlToAccessDbRelativePath.EndsWith(".db3"))
			{
				folderToSearchForSqlToAccessDB = localTLSUserAppPath;
			}
			else
			{
				folderToSearchForSqlToAccessDB = rootlocalDbPath;
			}

			// Leading backslashes are stripped because Path.Combine returns the second argument
			// alone when it is rooted; "\\Data\\x.db3" becomes "Data\\x.db3" before combining.
			return Path.Combine(folderToSearchForSqlToAccessDB, sqlToAccessDbRelativePath.Trim().TrimStart('\\'));
		}

		/// <summary>
		/// Splits the resolved full path into a backend folder and the remaining part, then passes
		/// both with the root path and password key to SQLToAccessHelper.
		/// </summary>
		internal static IDbConnection GetLocalSQLToAccessDBConnection(string sqlToAccessDbRelativePath, string sqlToAccessPasswordAccessKey, ParadigmPlusAppConfig appConfig, string rootlocalDbPath)
		{
			string localSqlToAccessDbPath = GetLocalSqlToAccessDBFullPath(sqlToAccessDbRelativePath, appConfig, rootlocalDbPath);

			//Finds the index of the slash for the SQLToAccessDb Instance on the backend.
			int indexSlash = localSqlToAccessDbPath.LastIndexOf(sqlToAccessDbRelativePath);
			if (indexSlash < 0)
			{
				// The relative part was rewritten before combining, so split at the last separator.
				indexSlash = localSqlToAccessDbPath.LastIndexOf(Path.DirectorySeparatorChar);
			}
			// Example with the fallback: "C:\\App\\Data\\x.db3" splits at the last separator into
			// the folder "C:\\App\\Data" and the remainder "\\x.db3", which keeps its leading
			// separator.
			string sqlToDbAccessBackendpath = localSqlToAccessDbPath.Substring(0, indexSlash);
			return SQLToAccessHelper.GetSQLToAccessDBConnection(localSqlToAccessDbPath.Remove(0, indexSlash), rootlocalDbPath,sqlToDbAccessBackendpath, sqlToAccessPasswordAccessKey);
		}

		/// <summary>
		/// Sets FilterType on every question and answer in the list and clears their
		/// ActiveProductGroup. Each item starts at InvalidType, tries a product group lookup with
		/// the full key, falls back to a lookup by question or answer ID only, and for grille apps
		/// can have the result replaced by the CPF rule set.
		/// </summary>
		private static void LoadGrilleQuestionProductGroups(
							QuestionList questions,
							int WID,
							int WSID,
							int GID,
							bool IsGrilleApp,
							bool bUseProductGroups,
							ProductGroupKey oProductGroupKey,
							clsProductGroupsHelper ProductGroupHelper,
							LinkedObjectsForProductGroupsFlags UsedProductGroupObjectFilterTypes,
							Hashtable ProductGroups,
							Guid ClientID,
							string BusinessSegmentCode,
							CentralizedProductFilterRuleSet cpfRuleSets,
							FilteringTypes GrilleFilterType
						  )
		{
			LinkedObjectsForProductGroupsFlags proGroupFlagQuestion, cpfrQuestionFlag,
				proGroupFlagQuestionAnswer, cpfRQuestionAnswerFlag;
			LinkedObjectsForProductGroups pGroupLookupTypeQuestion, cpfRLinkedObjectQuestion,
				pGroupLookupTypeQuestionAnswer, cpfRLinkedObjectTypeQuestionAnswer;

			// IsGrilleApp picks the flags and linked-object types for grille apps; otherwise the
			// price-matrix flags are used with the plain grille part lookup types.
			if (IsGrilleApp)
			{
				proGroupFlagQuestion = LinkedObjectsForProductGroupsFlags.GrillePartQuestion;
				cpfrQuestionFlag = LinkedObjectsForProductGroupsFlags.QuestionExpressionRule;
				proGroupFlagQuestionAnswer = LinkedObjectsForProductGroupsFlags.GrillePartAnswer;
				cpfRQuestionAnswerFlag = LinkedObjectsForProductGroupsFlags.AnswerExpressionRule;
				pGroupLookupTypeQuestion = LinkedObjectsForProductGroups.GrillePartQuestion_GrilleApp;
				cpfRLinkedObjectQuestion = LinkedObjectsForProductGroups.QuestionExpressionRule_GrillePartQuestion_GrilleApp;
				pGroupLookupTypeQuestionAnswer = LinkedObjectsForProductGroups.GrillePartAnswer_GrilleApp;
				cpfRLinkedObjectTypeQuestionAnswer = LinkedObjectsForProductGroups.AnswerExpressionRule_GrillePartAnswer_GrilleApp;
			}
			else
			{
				proGroupFlagQuestion = LinkedObjectsForProductGroupsFlags.GrillePriceMatrixPartQuestion;
				cpfrQuestionFlag = LinkedObjectsForProductGroupsFlags.GrillePriceMatrixQuestionExpressionRule;
				proGroupFlagQuestionAnswer = LinkedObjectsForProductGroupsFlags.GrillePriceMatrixPartAnswer;
				cpfRQuestionAnswerFlag = LinkedObjectsForProductGroupsFlags.GrillePriceMatrixAnswerExpressionRule;
				pGroupLookupTypeQuestion = LinkedObjectsForProductGroups.GrillePartQuestion;
				cpfRLinkedObjectQuestion = LinkedObjectsForProductGroups.QuestionExpressionRule_GrillePartQuestion;
				pGroupLookupTypeQuestionAnswer = LinkedObjectsForProductGroups.GrillePartAnswer;
				cpfRLinkedObjectTypeQuestionAnswer = LinkedObjectsForProductGroups.AnswerExpressionRule_GrillePartAnswer;

			}

			// Each lookup is enabled only when product groups are in use and its flag is among
			// UsedProductGroupObjectFilterTypes.
			bool useProGrpGrillePartQuestion = bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(proGroupFlagQuestion, UsedProductGroupObjectFilterTypes);
			bool useProGrpGrillePartAnswer = bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(cpfrQuestionFlag, UsedProductGroupObjectFilterTypes);
			bool useProGrpGrillePartQuestionAnswer = bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(proGroupFlagQuestionAnswer, UsedProductGroupObjectFilterTypes);
			bool useCpfGrillePartAnswer = bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(cpfRQuestionAnswerFlag, UsedProductGroupObjectFilterTypes);
			// CPF - Create FilterRules Hash
			bool useCpfrQuestion_Entire = (cpfRuleSets != null && cpfRuleSets.Count > 0 && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.QuestionExpressionRule, cpfRuleSets.UsedFilterTypes));
			bool useCpfrQuestionAnswer_Entire = (cpfRuleSets != null && cpfRuleSets.Count > 0 && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.GrilleAppAnswerExpressionRule, cpfRuleSets.UsedFilterTypes));

			if (useCpfrQuestion_Entire || useCpfrQuestionAnswer_Entire)
			{
				// Run before the loop so the rule hash and key exist for the
				// DetermineObjectRuleFilterType calls; it writes to this method's parameters only.
				DataAccessStatic.BuildProductFilterRulesHash(ref cpfRuleSets, ref oProductGroupKey);
			}

			foreach (Question question in questions)
			{
				// Default to InvalidType, not Product Group. This is the image/text permission
				FilteringTypes objectFilterType = FilteringTypes.InvalidType;

				question.ActiveProductGroup = null;

				if (useProGrpGrillePartQuestion)
				{
					// The shared key is overwritten by each SetData call, so every lookup sets all
					// the data it needs first.
					oProductGroupKey.SetData(pGroupLookupTypeQuestion, WSID, WID, GID, question.QuestionID);
					objectFilterType = ProductGroupHelper.GetObjectFilterType(
						ProductGroups,
						oProductGroupKey,
						ClientID,
						BusinessSegmentCode,
						question);
				}

				// The fallback lookup by question ID only runs only when the full-key lookup gave
				// no filter type.
				if (useProGrpGrillePartAnswer && (objectFilterType == FilteringTypes.InvalidType))
				{
					oProductGroupKey.SetData(cpfRLinkedObjectQuestion, question.QuestionID);

					objectFilterType = ProductGroupHelper.GetObjectFilterType(
						ProductGroups,
						oProductGroupKey,
						ClientID,
						BusinessSegmentCode,
						question);
				}

				// For grille apps whose GrilleFilterType is InvalidType or Product, the CPF result
				// replaces whatever the product group lookups produced.
				if (((IsGrilleApp && (GrilleFilterType == FilteringTypes.InvalidType || GrilleFilterType == FilteringTypes.Product)) && useCpfrQuestion_Entire))
				{
					oProductGroupKey.SetData(LinkedObjectsForProductGroups.QuestionExpressionRule_GrillePartQuestion_GrilleApp, question.QuestionID, null, null, null);
					objectFilterType = cpfRuleSets.DetermineObjectRuleFilterType(oProductGroupKey);
				}

				// Assigned before the answer loop because the answer-level CPF check below reads
				// question.FilterType.
				question.FilterType = objectFilterType;

				// Default to InvalidType, not Product Group. This is the image/text permission
				foreach (Answer answer in question.Answers)
				{
					// Reset for each answer so one answer's result does not carry into the next.
					objectFilterType = FilteringTypes.InvalidType;

					answer.ActiveProductGroup = null;

					// adding more fine-level Grille Answer filtering

					if (useProGrpGrillePartQuestionAnswer)
					{
						// The answer key adds answer.ID to the same window set, window, grille and
						// question IDs used for the question.
						oProductGroupKey.SetData(pGroupLookupTypeQuestionAnswer, WSID, WID, GID, question.QuestionID, answer.ID);
						objectFilterType = ProductGroupHelper.GetObjectFilterType(
							ProductGroups,
							oProductGroupKey,
							ClientID,
							BusinessSegmentCode,
							answer);
					}

					if (useCpfGrillePartAnswer && (objectFilterType == FilteringTypes.InvalidType))
					{
						// The fallback uses only the answer ID under the answer expression-rule
						// linked object.
						oProductGroupKey.SetData(cpfRLinkedObjectTypeQuestionAnswer, answer.ID);

						objectFilterType = ProductGroupHelper.GetObjectFilterType(
							ProductGroups,
							oProductGroupKey,
							ClientID,
							BusinessSegmentCode,
							answer);
					}

					// adding more fine-level Grident Answer filtering via CPFR
					if (((IsGrilleApp && (question.FilterType == FilteringTypes.InvalidType || question.FilterType == FilteringTypes.Product)) && useCpfrQuestionAnswer_Entire))
					{
						oProductGroupKey.SetData(LinkedObjectsForProductGroups.AnswerExpressionRule_GrillePartQuestionAnswer_GrilleApp, question.QuestionID, answer.ID, null, null);
						objectFilterType = cpfRuleSets.DetermineObjectRuleFilterType(oProductGroupKey);
					}

					answer.FilterType = objectFilterType;
				}
			}

		}

		/// <summary>
		/// This function removes all of the trees that only have timeline nodes in them. This is done so 
		/// that the tree will not display in the home tab if there is no leaf node under it.
		/// </summary>
		/// <param name="Tree"></param>
		internal static void TrimTreeNodesWithoutWindowSetNodes(IList Tree)
		{
			// Runs from the end so RemoveAt does not shift unvisited items. Children are trimmed
			// first, so a node whose children all get removed is itself removed; for example,
			// folder A holding only an empty folder B loses B and then A. WindowSet nodes are
			// always kept, and every other node must be a NormalTreeNode for the cast to succeed.
			for (int i = Tree.Count - 1; i >= 0; i--)
			{
				TreeNode node1 = (TreeNode)Tree[i];
				if (node1.NodeType != TreeNodeType.WindowSet)
				{
					NormalTreeNode node = (NormalTreeNode)node1;
					if (node.Children != null)
					{
						TrimTreeNodesWithoutWindowSetNodes(node.Children);
					}
					if (node.Children == null || node.Children.Count == 0)
					{
						Tree.RemoveAt(i);
					}
				}
			}
		}

		/// <summary>
		/// Builds a grille app from the current reader row: a clsGrilleApp when the generic object
		/// is requested, otherwise the class DataAccess returns for the row's Moniker, which is
		/// also stored on the object.
		/// </summary>
		private static AGrilleApp CreateGrilleAppFromDataReader(int GAI, IDataReader DataReader, bool UseGenericGrilleAppObject, DBSchemaVersions SchemaVersion, IDataAccess DataAccess, bool EnableTranslator, Translator Translator, bool readHoverText = false)
		{
			object colValue;
			AGrilleApp grille;
			if (UseGenericGrilleAppObject)
			{
				grille = new clsGrilleApp();
			}
			else
			{
				string className = DataReader["Moniker"].ToString();
				grille = (AGrilleApp)DataAccess.GetGrilleAppClass(GAI, className);
				grille.Moniker = className;
			}

			grille.GAI = GAI;
			// Numeric columns are read as decimal, then narrowed to float.
			grille.BarThickness = (float)Convert.ToDecimal(DataReader["BarThickness"]);
			grille.ExteriorOffset = (float)Convert.ToDecimal(DataReader["ExteriorOffset"]);
			grille.InteriorOffset = (float)Convert.ToDecimal(DataReader["InteriorOffset"]);
			grille.InternalOffset = (float)Convert.ToDecimal(DataReader["InternalOffset"]);
			grille.LightSpeedOffsetHead = (float)Convert.ToDecimal(DataReader["LightSpeedOffsetHead"]);
			grille.LightSpeedOffsetSide = (float)Convert.ToDecimal(DataReader["LightSpeedOffsetSide"]);
			grille.MinDistance = (float)Convert.ToDecimal(DataReader["MinDistance"]);
			grille.TDL = Convert.ToBoolean(DataReader["TDL"]);
			grille.Order = Convert.ToInt32(DataReader["GrilleAppOrder"]);
			// Translate is keyed by table, the GAI as text and the column name.
			grille.DisplayName = Translate(DataReader["DisplayName"].ToString(), TranslationTables.GrilleApp, grille.GAI.ToString(), "DisplayName", EnableTranslator, Translator);
			// Read HelpImage
			if ((int)SchemaVersion >= 10)
			{
				colValue = DataReader["HelpImage"];
				if (colValue != DBNull.Value)
				{
					grille.HelpImage = colValue.ToString().Trim();
				}

				colValue = DataReader["HelpDescription"];
				if (colValue != DBNull.Value)
				{
					grille.HelpDescription = Translate(colValue.ToString(), TranslationTables.GrilleApp, GAI.ToString(), "HelpDescription", EnableTranslator, Translator).Trim();
				}
			}

			//this feature needs V88+ dbs only because we don't publish translations if the column isn't present
			// so, if we allow loading earlier dbs, we'll end up showing blank hovers where you used to have
			// a "not translated" message
			if (readHoverText && (int)SchemaVersion >= 88)
			{
				// Hover text is read only when the caller asks and the raw schema value is at
				// least 88.
				grille.HoverText = Translate(DataReader["HoverText"].ToString(), TranslationTables.GrilleAppHoverTexts, GAI.ToString(), "Text", EnableTranslator, Translator).Trim();
			}

			return grille;
		}

		/// <summary>
		/// Builds a grille pattern from the current reader row, choosing a generic clsGrillePattern
		/// or the class DataAccess returns for the Moniker, then fills display name, order and
		/// columns present in the schema.
		/// </summary>
		private static AGrillePattern CreateGrillePatternFromDataReader(int GPI, IDataReader DataReader, bool UseGenericGrillePatternObject, IDataAccess DataAccess, bool EnableTranslator, Translator Translator, DBSchemaVersions SchemaVersion)
		{
			AGrillePattern grillePattern;
			object colVal;
			if (UseGenericGrillePatternObject)
			{
				grillePattern = new clsGrillePattern();
			}
			else
			{
				string className = DataReader["Moniker"].ToString();
				grillePattern = (AGrillePattern)DataAccess.GetGrillePatternClass(GPI, className);
				grillePattern.Moniker = className;
			}

			grillePattern.GPI = GPI;
			grillePattern.DisplayName = Translate(DataReader["DisplayName"].ToString(), TranslationTables.GrillePattern, grillePattern.GPI.ToString(), "DisplayName", EnableTranslator, Translator);
			grillePattern.Order = Convert.ToInt32(DataReader["GrillePatternOrder"]);

			//Read new v63 fields.
			if ((int)SchemaVersion >= (int)DBSchemaVersions.v63_00_00_000)
			{
				colVal = DataReader["BackendName"];
				if (colVal != DBNull.Value) { grillePattern.BackendName = colVal.ToString().Trim(); }

				colVal = DataReader["IsStandardPattern"];
				if (colVal != DBNull.Value) { grillePattern.IsStandardGrillePattern = Convert.ToBoolean(colVal); }

				colVal = DataReader["ParentGrillePatternID"];
				if (colVal != DBNull.Value) { grillePattern.ParentGrillePatternID = Convert.ToInt32(colVal); }
			}

			// Read HelpImage
			if ((int)SchemaVersion >= (int)DBSchemaVersions.v10_00_00_000)
			{
				colVal = DataReader["HelpImage"];
				if (colVal != DBNull.Value)
				{
					grillePattern.HelpImage = colVal.ToString().Trim();
				}
				colVal = DataReader["HelpDescription"];
				if (colVal != DBNull.Value)
				{
					grillePattern.HelpDescription = Translate(colVal.ToString(), TranslationTables.GrillePattern, GPI.ToString(), "HelpDescription", EnableTranslator, Translator).Trim();
				}
			}

			return grillePattern;
		}

	}//END: class DataAccessStatic
}//END: namespace WeltaRia.Data
