/*
 * Loads entry-door setup data from the local database: a glass offset group with its step and
 * daylight-opening offsets, a group's question assignments and a group's size type. Each query is
 * built with StringBuilder and adjusted per provider (SQLite gets LIMIT, other providers get TOP)
 * and per schema version, with some filters and tables added only from a given version onward. The
 * internal overloads wrap private query methods in RunCachedLookup, keyed by method name and group
 * id. The question helpers map the cached assignments onto the unit's own Question objects by id.
 * Small private helper types for window set series and parent-linked tree nodes close the file.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using TormeVex;
using ZALDETIA.LocalDataAccess;
using WeltaRia.Data.Cache;

#region DataAccessStatic class
namespace WeltaRia.Data
{
	internal partial class DataAccessStatic
	{
		/// <summary>
		/// Delegate shape taking a window set id and a product-filter flag and returning an untyped
		/// object.
		/// </summary>
		internal delegate object GetWindowSet(int WSID, bool checkProductFilters);

		#region GetEntryDoorSlabGlassOffsetGroup (by group id and slab definition)
		/// <summary>
		/// Gets an entry door slab glass offset group
		/// </summary>
		/// <param name="mainGlassAnswer">The main glass answer narrows down the results</param>
		private static EntryDoorSlabGlassOffsetGroup GetEntryDoorSlabGlassOffsetGroup(OnDemandConnection connection, DataProviderType? localDataProviderType, DBSchemaVersions schemaVersion, int groupId, EntryDoorSlabDefinition slabDefinition, Answer mainGlassAnswer)
		{
			// Null inputs are replaced by placeholder values so the parameters can always be
			// bound. The case added below still receives the caller's original slab definition and
			// answer objects.
			Guid mainGlassAnswerId = mainGlassAnswer == null ? Guid.Empty : mainGlassAnswer.ID;
			int slabDefinitionID = slabDefinition == null ? 0 : slabDefinition.ID;

			EntryDoorSlabGlassOffsetGroup retOffsetGroup = null;
			using (IDbCommand cmd = connection.Connection.CreateCommand())
			{
				StringBuilder sqlStatement = new StringBuilder();

				#region Fetch basic group (non-nested) data
				sqlStatement.Append("SELECT ");
				// A null provider type also takes this branch, because null != SQLite, so only
				// SQLite gets the LIMIT form below.
				if (localDataProviderType != DataProviderType.SQLite)
				{
					sqlStatement.Append("TOP 1 ");
				}
				sqlStatement.Append("OG.Name, OG.ID FROM EntryDoorSlabGlassOffsetGroups OG");
				sqlStatement.AppendWithNoLock(localDataProviderType).AppendLine();
				sqlStatement.Append("INNER JOIN EntryDoorSlabGlassOffsetCases OC");
				sqlStatement.AppendWithNoLock(localDataProviderType).AppendLine(" ON OC.GroupID = OG.ID");
				// Rows with SlabDefinitionID -1 match any slab. With the descending sort, a
				// specific id such as 12 sorts before -1, so an exact slab case wins over the
				// generic one.
				sqlStatement.AppendLine("WHERE (OC.SlabDefinitionID = -1 OR OC.SlabDefinitionID = @SlabDefinitionID)");
				// Before Sixty_Seven there is no group filter, so a matching case from any group
				// can be returned.
				if (schemaVersion >= DBSchemaVersions.Sixty_Seven)
				{
					//older schemas don't filter by this
					sqlStatement.AppendLine("AND OG.EntryDoorGroupID = @EntryDoorGroupID");
				}
				sqlStatement.AppendLine(" AND OC.GlassAnswerID = @GlassAnswerID");
				sqlStatement.AppendLine("ORDER BY OC.SlabDefinitionID DESC");
				if (localDataProviderType == DataProviderType.SQLite)
				{
					sqlStatement.Append("LIMIT 1");
				}

				cmd.CommandText = sqlStatement.ToString();
				DBFactory.AddParameterInt32(cmd, "@SlabDefinitionID", slabDefinitionID);
				DBFactory.AddParameterGuid(cmd, "@GlassAnswerID", mainGlassAnswerId, localDataProviderType);
				// This condition must stay in step with the one that adds the clause to the SQL,
				// or the statement and its parameters will not match.
				if (schemaVersion >= DBSchemaVersions.Sixty_Seven)
				{
					//older schemas don't filter by this
					DBFactory.AddParameterInt32(cmd, "@EntryDoorGroupID", groupId);
				}

				using (IDataReader reader = cmd.ExecuteReader())
				{
					// Only the first row is used, because of the break. With no row,
					// retOffsetGroup stays null, the offset queries are skipped and the method
					// returns null.
					while (reader.Read())
					{
						retOffsetGroup = new EntryDoorSlabGlassOffsetGroup(Convert.ToInt32(reader["ID"]), reader["Name"].ToString());

						// The case is built from the caller's slab definition and a clone of the
						// answer, not from database columns.
						retOffsetGroup.Cases.Add(new EntryDoorSlabGlassOffsetCase(slabDefinition, (Answer)(mainGlassAnswer != null ? mainGlassAnswer.Clone() : null)));

						break;
					}
				}
				#endregion

				if (retOffsetGroup != null)
				{
					#region Fetch Step offsets
					StringBuilder sqlOffsets = new StringBuilder();
					StringBuilder sqlDaylightOpeningOffsets = new StringBuilder();

					sqlOffsets.AppendLine("SELECT [Order], CenterOffsetX, OffsetX, OffsetY FROM EntryDoorSlabGlassOffsets");
					sqlOffsets.AppendWithNoLock(localDataProviderType).AppendLine();
					sqlOffsets.AppendLine("WHERE GroupID = @ID ORDER BY [Order]");

					// Below EightySix this builder stays empty, which the two execution branches
					// below rely on.
					if (schemaVersion >= DBSchemaVersions.EightySix)
					{
						sqlDaylightOpeningOffsets.AppendLine("SELECT ID, OffsetType, OffsetValue FROM EntryDoorDaylightOpeningOffsets");
						sqlDaylightOpeningOffsets.AppendWithNoLock(localDataProviderType).AppendLine();
						sqlDaylightOpeningOffsets.AppendLine("WHERE GroupID = @ID");
					}

					// The command is reused, so the first query's parameters are removed before
					// @ID is bound.
					cmd.Parameters.Clear();
					DBFactory.AddParameterInt32(cmd, "@ID", retOffsetGroup.ID);

					// On SqlServerCE each query runs as its own command, and the daylight query
					// runs only when its builder is non-empty.
					if (localDataProviderType != null && localDataProviderType.GetValueOrDefault() == DataProviderType.SqlServerCE)
					{
						cmd.CommandText = sqlOffsets.ToString();
						using (IDataReader reader = cmd.ExecuteReader())
						{
							EntryDoorSlabGlassOffsetsRead(reader, retOffsetGroup);
						}

						if (sqlDaylightOpeningOffsets.Length > 0)
						{
							cmd.CommandText = sqlDaylightOpeningOffsets.ToString();
							using (IDataReader reader = cmd.ExecuteReader())
							{
								EntryDoorDaylightOpeningOffsetsRead(reader, retOffsetGroup);
							}
						}
					}
					else
					{
						// Other providers run both statements as one batch and read the result
						// sets in order. Below EightySix the second part is empty, and the schema
						// check keeps NextResult from being used for it.
						cmd.CommandText = string.Join(";\n", sqlOffsets.ToString(), sqlDaylightOpeningOffsets.ToString());
						using (IDataReader reader = cmd.ExecuteReader())
						{
							EntryDoorSlabGlassOffsetsRead(reader, retOffsetGroup);
							if (schemaVersion >= DBSchemaVersions.EightySix && reader.NextResult())
							{
								EntryDoorDaylightOpeningOffsetsRead(reader, retOffsetGroup);
							}
						}
					}
					#endregion
				}
			}

			return retOffsetGroup;
		}

		/// <summary>
		/// Rows arrive sorted by Order, so Offsets follows step order. A null CenterOffsetX becomes
		/// false, and a stored integer becomes true when it is non-zero. A null OffsetX becomes 0.
		/// OffsetY has no DBNull fallback.
		/// </summary>
		private static void EntryDoorSlabGlassOffsetsRead(IDataReader reader, EntryDoorSlabGlassOffsetGroup offsetGroup)
		{
			while (reader.Read())
			{
				offsetGroup.Offsets.Add(new EntryDoorSlabGlassOffset(offsetGroup.ID, Convert.ToInt32(reader["Order"]),
					reader["CenterOffsetX"] != DBNull.Value ? Convert.ToBoolean(Convert.ToInt32(reader["CenterOffsetX"])) : false,
					(reader["OffsetX"] != DBNull.Value ? Convert.ToSingle(reader["OffsetX"]) : 0),
					Convert.ToSingle(reader["OffsetY"])));
			}
		}

		/// <summary>
		/// OffsetType is stored as an integer and cast straight to DaylightOpeningOffsetType. None
		/// of these columns has a DBNull fallback.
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
		#endregion

		#region Entry Door Template Questions
		/// <summary>
		/// Returns null for a null unit or a schema below ThirtyNine. Otherwise it returns the
		/// unit's questions in FilterOrder order and drops assignment ids that the unit does not
		/// contain.
		/// </summary>
		internal static List<Question> GetWindowEntryDoorQuestions(OnDemandConnection connection, DataProviderType? localDataProviderType, DBSchemaVersions schemaVersion, AWindow unit, FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings cacheSettings)
		{
			if (unit == null || schemaVersion < DBSchemaVersions.ThirtyNine)
			{
				return null;
			}
			else
			{
				return GetEntryDoorQuestionAssignments(connection, localDataProviderType, schemaVersion, unit.EntryDoorGroupID, cache, cacheSettings)
					.Select(q => unit.QuestionGroups.FindQuestion(q.Id))
					.Where(q => q != null).ToList();
			}
		}

		/// <summary>
		/// Same mapping as above, but only for assignments whose Category equals level, wrapped in
		/// a QuestionList.
		/// </summary>
		internal static QuestionList GetEntryDoorQuestions(OnDemandConnection connection, DataProviderType? localDataProviderType, DBSchemaVersions schemaVersion, AWindow unit, EntryDoorQuestionCategories level, FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings cacheSettings)
		{
			if (schemaVersion < DBSchemaVersions.ThirtyNine)
			{
				return null;
			}

			if (unit == null) return null;

			return new QuestionList(GetEntryDoorQuestionAssignments(connection, localDataProviderType, schemaVersion, unit.EntryDoorGroupID, cache, cacheSettings)
				.Where(q => q.Category == level)
				.Select(q => unit.QuestionGroups.FindQuestion(q.Id))
				.Where(q => q != null).ToList());
		}

		/// <summary>
		/// Takes the first assignment flagged as main glass, in FilterOrder order. It returns null
		/// when there is no such assignment or when the unit has no question with that id.
		/// </summary>
		internal static Question GetEntryDoorMainGlassQuestion(OnDemandConnection connection, DataProviderType? localDataProviderType, DBSchemaVersions schemaVersion, AWindow unit, FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings cacheSettings)
		{
			if (schemaVersion < DBSchemaVersions.ThirtyNine)
			{
				return null;
			}

			if (unit == null) return null;

			var question = GetEntryDoorQuestionAssignments(connection, localDataProviderType, schemaVersion, unit.EntryDoorGroupID, cache, cacheSettings)
				.Where(q => q.MainGlass).FirstOrDefault();
			if (question == null)
			{
				return null;
			}

			return unit.QuestionGroups.FindQuestion(question.Id);
		}

		/// <summary>
		/// Pairs each assignment with the unit's matching question and skips assignments whose
		/// question the unit lacks.
		/// </summary>
		internal static Dictionary<EntryDoorQuestion, Question> GetEntryDoorQuestions(OnDemandConnection connection, DataProviderType? localDataProviderType, DBSchemaVersions schemaVersion, AWindow unit, FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings cacheSettings)
		{
			if (schemaVersion < DBSchemaVersions.ThirtyNine)
			{
				return null;
			}

			if (unit == null) return null;
			
			var result = new Dictionary<EntryDoorQuestion, Question>();
			foreach (EntryDoorQuestion q in GetEntryDoorQuestionAssignments(connection, localDataProviderType, schemaVersion, unit.EntryDoorGroupID, cache, cacheSettings))
			{
				var question = unit.QuestionGroups.FindQuestion(q.Id);
				if (question != null)
				{
					result.Add(q, question);
				}
			}

			return result;
		}
		#endregion

		#region Entry Door Template Assignments
		/// <summary>
		/// The cache key is the method name and groupId joined by KeySeparator. Schema version and
		/// provider type are not part of the key, so entries are shared across them for the same
		/// group.
		/// </summary>
		internal static List<EntryDoorQuestion> GetEntryDoorQuestionAssignments(OnDemandConnection connection, DataProviderType? localDataProviderType, DBSchemaVersions schemaVersion, int groupId, FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings cacheSettings)
		{
			return RunCachedLookup<List<EntryDoorQuestion>>(cache, cacheSettings, DataAccessCacheTimeToLiveSettings.CacheTypes.EntryDoorTemplate,
				string.Join(KeySeparator, "GetEntryDoorQuestionAssignments", groupId), () =>
				{
					return GetEntryDoorQuestionAssignments(connection, localDataProviderType, schemaVersion, groupId);
				});
		}

		private static List<EntryDoorQuestion> GetEntryDoorQuestionAssignments(OnDemandConnection connection, DataProviderType? localDataProviderType, DBSchemaVersions schemaVersion, int groupId)
		{
			List<EntryDoorQuestion> retAssignments = new List<EntryDoorQuestion>();

			using (IDbCommand cmd = connection.Connection.CreateCommand())
			{
				StringBuilder sqlStatement = new StringBuilder();
				sqlStatement.Append("SELECT QuestionID, Category, IsMainGlassQuestion FROM EntryDoorQuestionAssignment");
				sqlStatement.AppendWithNoLock(localDataProviderType).AppendLine();
				// Before Sixty_Seven there is no WHERE clause, so every assignment row is returned
				// whatever groupId is.
				if (schemaVersion >= DBSchemaVersions.Sixty_Seven)
				{
					//older schemas don't filter by this
					sqlStatement.AppendLine("WHERE GroupID = @GroupID");
				}
				sqlStatement.AppendLine("ORDER BY FilterOrder");
				cmd.CommandText = sqlStatement.ToString();

				if (schemaVersion >= DBSchemaVersions.Sixty_Seven)
				{
					//older schemas don't filter by this
					DBFactory.AddParameterInt32(cmd, "@GroupID", groupId);
				}

				using (IDataReader reader = cmd.ExecuteReader())
				{
					while (reader.Read())
					{
						// The GUID column is read through DBFactory with the provider type, and
						// Category is stored as an integer enum value.
						retAssignments.Add(new EntryDoorQuestion(
							DBFactory.GetGUID(localDataProviderType, reader["QuestionID"]),
							(EntryDoorQuestionCategories)Convert.ToInt32(reader["Category"]),
							Convert.ToBoolean(reader["IsMainGlassQuestion"]))
						);
					}
				}
			}
			return retAssignments;
		}
		#endregion

		#region Entry Door Group Size Type
		/// <summary>
		/// Cached under the same EntryDoorTemplate cache type as the question assignments, keyed by
		/// method name and groupId.
		/// </summary>
		internal static EntryDoorGroupSizeType GetEntryDoorGroupSizeType(OnDemandConnection connection, DataProviderType? localDataProviderType, DBSchemaVersions schemaVersion, int groupId, FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings cacheSettings)
		{
			return RunCachedLookup<EntryDoorGroupSizeType>(cache, cacheSettings, DataAccessCacheTimeToLiveSettings.CacheTypes.EntryDoorTemplate,
				string.Join(KeySeparator, "GetEntryDoorGroupSizeType", groupId), () =>
				{
					return GetEntryDoorGroupSizeType(connection, localDataProviderType, schemaVersion, groupId);
				});
		}

		private static EntryDoorGroupSizeType GetEntryDoorGroupSizeType(OnDemandConnection connection, DataProviderType? localDataProviderType, DBSchemaVersions schemaVersion, int groupId)
		{
			// CallSize is the fallback in every case where no size type can be read: an old
			// schema, group 0, no row, a DBNull value, or an id that TryGetFromId does not
			// recognise.
			if (schemaVersion < DBSchemaVersions.OneOhSix)
			{
				return EntryDoorGroupSizeType.CallSize;
			}

			if (groupId == 0)
			{
				return EntryDoorGroupSizeType.CallSize;
			}

			using (IDbCommand cmd = connection.Connection.CreateCommand())
			{
				var sql = new StringBuilder("SELECT SizeType FROM EntryDoorGroupDefinitions");
				sql.AppendWithNoLock(localDataProviderType).AppendLine();
				sql.AppendLine("WHERE ID = @GroupID");

				cmd.CommandText = sql.ToString();
				DBFactory.AddParameterInt32(cmd, "@GroupID", groupId);

				// ExecuteScalar gives the first column of the first row, or null when the query
				// returns no row.
				object ret = cmd.ExecuteScalar();
				if (ret == null || ret == DBNull.Value)
				{
					return EntryDoorGroupSizeType.CallSize;
				}
				else
				{
					return AEnumeration.TryGetFromId<EntryDoorGroupSizeType>(Convert.ToInt32(ret)) ?? EntryDoorGroupSizeType.CallSize;
				}
			}
		}
		#endregion

		/// <summary>Used to match the structure of the DataAccess.WindowSetSeries data</summary>
		private class WindowSetSeries
		{
			public int SeriesID { get; set; }
			public int WindowSetID { get; set; }
		}

		/// <summary>Used to ensure uniqueness in the Linq query</summary>
		private class WindowSetSeriesComparer : IEqualityComparer<WindowSetSeries>
		{
			/// <summary>
			/// Equality uses SeriesID alone and ignores WindowSetID, so deduplication keeps one
			/// entry per series.
			/// </summary>
			public bool Equals(WindowSetSeries x, WindowSetSeries y)
			{
				return x.SeriesID.Equals(y.SeriesID);
			}

			/// <summary>
			/// The hash uses SeriesID alone, which keeps it consistent with Equals.
			/// </summary>
			public int GetHashCode(WindowSetSeries obj)
			{
				return obj.SeriesID.GetHashCode();
			}
		}

		/// <summary>
		/// Pairs a NormalTreeNode with its parent id, kept beside the node rather than on it.
		/// </summary>
		private class TreeNodeWithParent
		{
			/// <summary>
			/// Only the node's ID is set here. Its other members keep their defaults from the
			/// NormalTreeNode constructor.
			/// </summary>
			public TreeNodeWithParent(int ID, int ParentID)
			{
				this.TreeNode = new NormalTreeNode();
				this.TreeNode.ID = ID;
				this.ParentID = ParentID;
			}

			public NormalTreeNode TreeNode { get; set; }
			public int ParentID { get; set; }
		}
	}
}
#endregion
