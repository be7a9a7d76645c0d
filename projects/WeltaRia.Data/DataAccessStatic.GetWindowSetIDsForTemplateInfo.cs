/*
 * Builds SQL text at run time and maps the returned rows into window-set IDs, question groups,
 * questions, info links and system settings. Two methods collect window-set IDs: one ANDs together
 * IN lists built from filter lists, and the other ORs together one bracketed group per attribute
 * record. LoadWindowQuestions and GetWindowSetLayoutQuestions read question rows, then load each
 * question's answers and finally apply default answers. The info-link helpers build SELECT
 * fragments and read the matching aliased columns back by prefix and suffix. In the built queries,
 * remote mode adds NOLOCK hints, and the schema version decides which columns are selected and
 * read, so each SELECT and its reader checks must change together.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Data;

using TormeVex;
using ZALDETIA.LocalDataAccess;
using ParadigmPlus = WeltaRia;

namespace WeltaRia.Data
{
	// ReSharper disable InconsistentNaming
	internal static partial class DataAccessStatic
	{
		/// <summary>
		/// Returns the IDs of window sets that match every non-empty filter. Each list that is
		/// neither null nor empty becomes an IN clause, and the clauses are joined by AND; null or
		/// empty lists are skipped. If every list is skipped, no WHERE is added and every window
		/// set is returned. For example, ProductTypes {1,2} and Series {5} give "SELECT WindowSetID
		/// FROM Windowsets WHERE ProductTypeID IN (1,2) AND SeriesID IN (5) ".
		/// </summary>
		internal static List<int> GetWindowSetIDsForTemplateInfo(IDbConnection Connection, bool RemoteMode,
		                                                                DBSchemaVersions SchemaVersion,
		                                                                List<ProductTypes> ProductTypes,
		                                                                List<WindowTypes> Shapes,
		                                                                List<ProductConfigurations> ProductConfigurations,
		                                                                List<ProductTypes> BaseProductTypes, List<int> Series)
		{
			List<int> retVal = new List<int>();
			// Older schemas get an empty list, and no query is run.
			if (SchemaVersion >= DBSchemaVersions.Version6_08)
			{
				string sql = "SELECT WindowSetID FROM Windowsets ";
				if (RemoteMode)
				{
					// The hint goes only into remote-mode queries. Its trailing space keeps it
					// apart from the WHERE that may follow.
					sql += "WITH (NOLOCK) ";
				}

				// This one flag, shared by all five filter blocks, makes the first clause that is
				// added start with WHERE and each later clause start with AND. Each block must
				// test it and set it.
				bool firstWhereAdded = false;
				if (ProductTypes != null && ProductTypes.Count > 0)
				{
					if (firstWhereAdded)
					{
						sql += "AND ";
					}
					else
					{
						sql += "WHERE ";
						firstWhereAdded = true;
					}
					// Puts a comma before every value except the first, so the list has no leading
					// or trailing comma.
					bool firstAdded = false;
					sql += "ProductTypeID IN (";
					foreach (ProductTypes productType in ProductTypes)
					{
						if (firstAdded)
						{
							sql += ",";
						}
						else
						{
							firstAdded = true;
						}
						// The enum is written as its integer value, so the SQL compares numbers,
						// not names.
						sql += Convert.ToInt32(productType).ToString();
					}
					sql += ") ";
				}
				if (Shapes != null && Shapes.Count > 0)
				{
					if (firstWhereAdded)
					{
						sql += "AND ";
					}
					else
					{
						sql += "WHERE ";
						firstWhereAdded = true;
					}
					bool firstAdded = false;
					sql += "ShapeID IN (";
					foreach (WindowTypes shape in Shapes)
					{
						if (firstAdded)
						{
							sql += ",";
						}
						else
						{
							firstAdded = true;
						}
						sql += Convert.ToInt32(shape).ToString();
					}
					sql += ") ";
				}
				if (ProductConfigurations != null && ProductConfigurations.Count > 0)
				{
					if (firstWhereAdded)
					{
						sql += "AND ";
					}
					else
					{
						sql += "WHERE ";
						firstWhereAdded = true;
					}
					// The outer parenthesis keeps the optional IS NULL branch inside this one AND
					// term. For {None, 3} the output is "(ProductConfigurationID IS NULL OR
					// ProductConfigurationID IN (n,3)) ", where n is None's integer.
					sql += "(";
					// Choosing None also matches rows whose configuration column is null. None
					// still stays in the IN list as well.
					if (ProductConfigurations.Contains(ParadigmPlus.ProductConfigurations.None))
					{
						sql += "ProductConfigurationID IS NULL OR ";
					}
					bool firstAdded = false;
					sql += "ProductConfigurationID IN (";
					foreach (ProductConfigurations config in ProductConfigurations)
					{
						if (firstAdded)
						{
							sql += ",";
						}
						else
						{
							firstAdded = true;
						}
						sql += Convert.ToInt32(config).ToString();
					}
					sql += ")) ";
				}
				if (BaseProductTypes != null && BaseProductTypes.Count > 0)
				{
					if (firstWhereAdded)
					{
						sql += "AND ";
					}
					else
					{
						sql += "WHERE ";
						firstWhereAdded = true;
					}
					bool firstAdded = false;
					sql += "BaseProductTypeID IN (";
					foreach (ProductTypes baseProductType in BaseProductTypes)
					{
						if (firstAdded)
						{
							sql += ",";
						}
						else
						{
							firstAdded = true;
						}
						sql += Convert.ToInt32(baseProductType).ToString();
					}
					sql += ") ";
				}
				if (Series != null && Series.Count > 0)
				{
					if (firstWhereAdded)
					{
						sql += "AND ";
					}
					else
					{
						sql += "WHERE ";
						firstWhereAdded = true;
					}
					bool firstAdded = false;
					sql += "SeriesID IN (";
					foreach (int series in Series)
					{
						if (firstAdded)
						{
							sql += ",";
						}
						else
						{
							firstAdded = true;
						}
						sql += series.ToString();
					}
					sql += ") ";
				}

				// The finished text is run as is. Rows come back in database order, because no
				// ORDER BY is added.
				using (IDbCommand seriesCmd = Connection.CreateCommand())
				{
					seriesCmd.CommandText = sql;

					using (IDataReader seriesReader = seriesCmd.ExecuteReader())
					{
						while (seriesReader.Read())
						{
							// Only the first column is read, and it is converted to int.
							retVal.Add(Convert.ToInt32(seriesReader[0]));
						}
					}
				}
			}
			return retVal;
		}


		/// <summary>
		/// Returns the IDs of window sets that match any of the records. Each record adds an " OR
		/// (...)" group that ANDs an equality test for each of its non-null fields. Seeding the
		/// WHERE with "1=0" lets every group start with OR the same way. With no usable records the
		/// query matches nothing, and below Version6_08 nothing is queried. pkAttributes must not
		/// be null, because foreach on null throws.
		/// </summary>
		internal static List<int> GetWindowSetIDsForPKAttributeRecords(IDbConnection pplusConnection, bool remoteMode, DBSchemaVersions schemaVersion,
																		HashSet<ZALRINEXProductTypeToPKAttributeRecord> pkAttributes)
		{
			List<int> retVal = new List<int>();
			if (schemaVersion >= DBSchemaVersions.Version6_08)
			{
				StringBuilder sql = new StringBuilder();
				sql.Append("SELECT WindowSetID FROM Windowsets ");
				if (remoteMode)
				{
					sql.Append("WITH (NOLOCK) ");
				}
				sql.AppendLine("WHERE 1=0 ");
				foreach (ZALRINEXProductTypeToPKAttributeRecord rec in pkAttributes)
				{
					// Each record builds its own clause. The clause is kept only if at least one
					// field was written, because an empty " OR ()" would be invalid SQL.
					StringBuilder storageFlagClause = new StringBuilder();
					bool firstAdded = false;
					storageFlagClause.Append(" OR (");
					if (rec.BasePKProductTypeID != null)
					{
						// Concatenating the nullable value writes its number; the null case is
						// already excluded by the check above.
						storageFlagClause.Append("BaseProductTypeID = " + rec.BasePKProductTypeID);
						firstAdded = true;
					}
					if (rec.PKProductTypeID != null)
					{
						if (firstAdded)
						{
							storageFlagClause.Append(" AND ");
						}
						storageFlagClause.Append("ProductTypeID = " + rec.PKProductTypeID);
						firstAdded = true;
					}
					if (rec.ProductConfigurationID != null)
					{
						if (firstAdded)
						{
							storageFlagClause.Append(" AND ");
						}
						storageFlagClause.Append("(");
						// Example: a configuration equal to None with ShapeID 4 marked as an
						// exclusion yields " OR ((ProductConfigurationID IS NULL OR
						// ProductConfigurationID = n) AND ShapeID <>4)".
						if (rec.ProductConfigurationID == (int)ProductConfigurations.None)
						{
							storageFlagClause.Append("ProductConfigurationID IS NULL OR ");
						}
						storageFlagClause.Append("ProductConfigurationID = " + rec.ProductConfigurationID + ")");
						firstAdded = true;
					}
					if (rec.ShapeID != null)
					{
						if (firstAdded)
						{
							storageFlagClause.Append(" AND ");
						}
						storageFlagClause.Append("ShapeID ");
						// An exclusion turns the test into not-equal, so the record matches every
						// shape except the given one.
						if (rec.ShapeIsExclusion)
						{
							storageFlagClause.Append("<>");
						}
						else
						{
							storageFlagClause.Append("=");
						}
						storageFlagClause.Append(rec.ShapeID.Value);
						firstAdded = true;
					}
					storageFlagClause.Append(")");
					if (firstAdded)
					{
						// AppendLine puts each group on its own line. SQL treats the newline as
						// whitespace.
						sql.AppendLine(storageFlagClause.ToString());
					}
				}



				using (IDbCommand seriesCmd = pplusConnection.CreateCommand())
				{
					seriesCmd.CommandText = sql.ToString();

					using (IDataReader seriesReader = seriesCmd.ExecuteReader())
					{
						while (seriesReader.Read())
						{
							retVal.Add(Convert.ToInt32(seriesReader[0]));
						}
					}
				}
			}
			return retVal;
		}


		/// <summary>
		/// Reads every question linked to window.WID and appends it to window.QuestionGroups,
		/// grouping the questions into QuestionGroup objects. A new group starts whenever GroupID
		/// differs from the previous row's. This depends on the ORDER BY keeping each group's rows
		/// next to each other. Existing groups are not cleared. Answers are loaded and defaults
		/// applied after the reader has finished.
		/// </summary>
		internal static void LoadWindowQuestions(AWindow window,
		                                          IDbConnection Connection, DBSchemaVersions SchemaVersion, bool EnableTranslator,
		                                          Translator Translator, bool RemoteMode,
		                                          ParadigmPlusAppConfig AppConfig)
		{
			// questions.* supplies the Questions columns that are read later under version checks,
			// such as InfoLinkURL, ConsistencyCheck and PreserveOnTransform. Only the join-table
			// and group columns are listed by name.
			string sql = @"SELECT questions.*, questiongroups.groupname, QuestionGroups.backendname as groupbackendname, WindowsToQuestions.DefinesStandard, QuestionGroups.GroupOrder, DefaultAnswer";
			if (SchemaVersion >= DBSchemaVersions.Version6_31)
			{
				sql += ", QuestionGroups.DefaultExpandedState";
			}

			// MatchingLevel is selected under the same condition that adds the BML join below. The
			// two must stay paired, or the alias BML is undefined.
			if (RemoteMode && SchemaVersion >= DBSchemaVersions.Version6_28)
			{
				sql += ", BML.MatchingLevel ";
			}
			if (SchemaVersion >= DBSchemaVersions.Version6_45)
			{
				// The group's info-link columns are aliased so they do not clash with the
				// question's own InfoLink columns that come through questions.*.
				sql += ", QuestionGroups.InfoLinkURL as QuestionGroupInfoLinkURL, QuestionGroups.InfoLinkIconURL as QuestionGroupInfoLinkIconURL, QuestionGroups.InfoLinkToolTipMessage as QuestionGroupInfoLinkToolTipMessage";
			}

			sql += " FROM (QuestionGroups";
			if (RemoteMode)
			{
				sql += " WITH (NOLOCK)";
			}
			sql += " INNER JOIN Questions";
			if (RemoteMode)
			{
				sql += " WITH (NOLOCK)";
			}
			sql += " ON QuestionGroups.GroupID = Questions.GroupID) INNER JOIN WindowsToQuestions";
			if (RemoteMode)
			{
				sql += " WITH (NOLOCK)";
			}
			sql += " ON Questions.QuestionID = WindowsToQuestions.QuestionID";
			if (RemoteMode && SchemaVersion >= DBSchemaVersions.Version6_28)
			{
				sql +=
					" LEFT OUTER JOIN dbo.BoneyardMatchingLevels BML WITH (NOLOCK) ON BML.BoneyardMatchingLevelID = Questions.BoneyardMatchingLevelID ";
			}
			// The window ID is bound as a parameter, not written into the SQL text.
			sql += " WHERE windowstoquestions.WindowID = @WindowID";
			// Sorting by GroupOrder and then GroupID keeps the rows of each group together even
			// when two groups share a GroupOrder. Without this, one group could be created twice.
			sql += " ORDER BY GroupOrder, Questions.GroupID, QuestionOrder";

			using (IDbCommand cmd = Connection.CreateCommand())
			{
				cmd.CommandText = sql;
				cmd.CommandType = CommandType.Text;

				var parameter = cmd.CreateParameter();
				parameter.ParameterName = "@WindowID";
				parameter.DbType = DbType.Int32;
				parameter.Value = window.WID;
				cmd.Parameters.Add(parameter);

				QuestionGroup curGroup = null;

				using (IDataReader reader = cmd.ExecuteReader())
				{
					while (reader.Read())
					{
						// Parsing through ToString works whether the provider returns a Guid or a
						// string.
						Guid groupID = new Guid(reader["GroupID"].ToString());

						if ((curGroup == null) || (groupID != curGroup.ID))
						{
							curGroup = new QuestionGroup();
							curGroup.ID = groupID;
							curGroup.Name = Translate(reader["GroupName"].ToString(), TranslationTables.QuestionGroups, curGroup.ID.ToString(),
																"GroupName", EnableTranslator, Translator);
							// A direct cast from DBNull throws InvalidCastException, so this
							// column must be non-null.
							curGroup.BackendName = (string)reader["groupbackendname"];
							curGroup.GroupOrder = Convert.ToInt32(reader["GroupOrder"]);

							// DefaultExpandedState is selected only from Version6_31. A null value
							// leaves the group's state at its default.
							if (SchemaVersion >= DBSchemaVersions.Version6_31 && reader["DefaultExpandedState"] != DBNull.Value)
							{
								curGroup.CurrentState = (ExpandedState)Convert.ToInt32(reader["DefaultExpandedState"]);
							}

							if (SchemaVersion >= DBSchemaVersions.Version6_45)
							{
								if (reader["QuestionGroupInfoLinkURL"] != DBNull.Value)
								{
									curGroup.InfoLinkURL = Translate(reader["QuestionGroupInfoLinkURL"].ToString(), TranslationTables.QuestionGroups,
																						groupID.ToString(), "InfoLinkURL", EnableTranslator, Translator);
								}
								if (reader["QuestionGroupInfoLinkIconURL"] != DBNull.Value)
								{
									curGroup.InfoLinkIconURL = Translate(reader["QuestionGroupInfoLinkIconURL"].ToString(), TranslationTables.QuestionGroups,
																						groupID.ToString(), "InfoLinkIconURL", EnableTranslator, Translator);
								}
								if (reader["QuestionGroupInfoLinkToolTipMessage"] != DBNull.Value)
								{
									curGroup.InfoLinkToolTipMessage = Translate(reader["QuestionGroupInfoLinkToolTipMessage"].ToString(), TranslationTables.QuestionGroups,
																						groupID.ToString(), "InfoLinkToolTipMessage", EnableTranslator, Translator);
								}
							}

							window.QuestionGroups.Add(curGroup);
						}

						Question quest = new Question();
						// These integer flag columns become true for any non-zero value.
						quest.CausesRedraw = Convert.ToBoolean(Convert.ToInt32(reader["CausesRedraw"]));
						quest.QuestionID = new Guid(reader["QuestionID"].ToString());
						quest.QuestionType = (QuestionTypes)Convert.ToInt32(reader["QuestionType"]);
						quest.UOMConversion = Convert.ToBoolean(Convert.ToInt32(reader["uomConversion"]));
						bool vis = Convert.ToBoolean(Convert.ToInt32(reader["Visible"]));
						quest.Visible = vis;
						// The database visibility is kept in DefaultVisible as well as in Visible.
						quest.DefaultVisible = vis;
						quest.BackendName = (string)reader["BackendName"];
						quest.CommonLogicValue = (CommonLogicValues)Convert.ToInt32(reader["CommonLogicValue"]);
						quest.DeletesGlass = Convert.ToBoolean(Convert.ToInt32(reader["DeleteGlass"]));
						quest.QuestionOrder = Convert.ToInt32(reader["QuestionOrder"]);
					    // Only exactly 1 counts as true here, unlike the non-zero tests on the
					    // other flags.
					    quest.DefinesStandard = Convert.ToInt32(reader["DefinesStandard"]) == 1;
						quest.DisplayName = Translate(reader["DisplayName"].ToString(),
						                               TranslationTables.Questions, quest.QuestionID.ToString(), "DisplayName",
						                               EnableTranslator, Translator);
						var x = reader["DefaultAnswer"];
						if (x != DBNull.Value)
						{
							quest.DefaultAnswer = Convert.ToString(x);
						}
						if (SchemaVersion >= DBSchemaVersions.Version6_45)
						{
							x = reader["InfoLinkURL"];
							if (x != DBNull.Value)
							{
								quest.InfoLinkURL = Translate(x.ToString(), TranslationTables.Questions,
																						quest.QuestionID.ToString(), "InfoLinkURL", EnableTranslator, Translator);
							}
							x = reader["InfoLinkIconURL"];
							if (x != DBNull.Value)
							{
								quest.InfoLinkIconURL = Translate(x.ToString(), TranslationTables.Questions,
																						quest.QuestionID.ToString(), "InfoLinkIconURL", EnableTranslator, Translator);
							}
							x = reader["InfoLinkToolTipMessage"];
							if (x != DBNull.Value)
							{
								// The question's tooltip column goes into MarketingText, while for
								// groups the same kind of column goes into InfoLinkToolTipMessage.
								quest.MarketingText = Translate(x.ToString(), TranslationTables.Questions,
																						quest.QuestionID.ToString(), "InfoLinkToolTipMessage", EnableTranslator, Translator);
							}
						}
						// If the column is missing or cannot be converted, the exception is
						// swallowed and ExcludeFromHash keeps its default.
						try
						{
							x = reader["ExcludeFromHash"];
							if (x != DBNull.Value)
							{
								quest.ExcludeFromHash = Convert.ToBoolean(Convert.ToInt32(x));
							}
						}
						catch
						{
						}
						if (SchemaVersion >= DBSchemaVersions.Version6)
						{
							x = reader["IncludeInAttributeDisplay"];
							if (x != DBNull.Value)
							{
								// Converted directly to bool, with no int step, unlike the flags
								// above.
								quest.IncludeInAttributeDisplay = Convert.ToBoolean(x);
							}
						}
						if (SchemaVersion >= DBSchemaVersions.Version6_39)
						{
							x = reader["ConsistencyCheck"];
							if (x != DBNull.Value)
							{
								quest.CheckConsistency = Convert.ToBoolean(x);
							}
							x = reader["ConsistencyCheckLockedForExternal"];
							if (x != DBNull.Value)
							{
								quest.InconsistencyCheckLocked = Convert.ToBoolean(x);
							}
						}
						if (SchemaVersion >= DBSchemaVersions.Version6_08)
						{
							x = reader["PreserveOnTransform"];
							if (x != DBNull.Value)
							{
								// Any positive value means true.
								quest.PreserveOnTransform = (Convert.ToInt32(x) > 0) ? true : false;
							}
						}
						// As with ExcludeFromHash, a missing or unconvertible column leaves
						// UnansweredStopType unchanged.
						try
						{
							if (reader["UnansweredStopType"] != DBNull.Value)
							{
								quest.UnansweredStopType = (StopTypeEnum)Convert.ToInt32(reader["UnansweredStopType"]);
							}
						}
						catch
						{
						}
						if (SchemaVersion >= DBSchemaVersions.Version6_34)
						{
							if (reader["RequireAllUnitsInWindowSetSelected"] != DBNull.Value)
							{
								quest.RequireAllUnitsInWindowSetSelected = (Convert.ToBoolean(reader["RequireAllUnitsInWindowSetSelected"]));
							}
						}
						if (SchemaVersion >= DBSchemaVersions.Version6_43)
						{
							if (reader["AllowDrawingPreview"] != DBNull.Value)
							{
								quest.AllowDrawingPreview = (Convert.ToBoolean(reader["AllowDrawingPreview"]));
							}
						}
						// curGroup is never null here, because the first row always creates a
						// group.
						curGroup.Questions.Add(quest);
					}
				}
			}

			// Answers are loaded only after every group and question exists, and SetDefaultAnswer
			// runs last so it sees those answers.
			LoadWindowQuestionAnswers(window, Connection, SchemaVersion, EnableTranslator, Translator, RemoteMode);
			SetDefaultAnswer(window.QuestionGroups, window.ParadigmPlusAppConfig);
		}

		/// <summary>
		/// These overloads pass an empty prefix and suffix down to the fullest form, where column
		/// names are prefix + base name + suffix.
		/// </summary>
		public static void AddInfoLinks(IInfoLinkEntity item, IDataReader reader,
																		TranslationTables translationTables, string id,
																		bool enableTranslator, Translator translator)
		{
			AddInfoLinks("", item, reader, translationTables, id, enableTranslator, translator);
		}
		public static void AddInfoLinks(string prefix, IInfoLinkEntity item, IDataReader reader,
																		TranslationTables translationTables, string id,
																		bool enableTranslator, Translator translator)
		{
			AddInfoLinks(prefix, item, reader, "", translationTables, id, enableTranslator, translator);
		}
		public static void AddInfoLinks(string prefix, IInfoLinkEntity item, IDataReader reader, string suffix,
																		TranslationTables translationTables, string id,
																		bool enableTranslator, Translator translator)
		{
			// DBNull.ToString() returns an empty string, so a null link column becomes "" rather
			// than leaving the property untouched.
			item.InfoLinkURL = reader[prefix + "InfoLinkURL" + suffix].ToString();
			item.InfoLinkToolTipMessage = reader[prefix + "InfoLinkToolTipMessage" + suffix].ToString();
			item.InfoLinkIconURL = reader[prefix + "InfoLinkIconURL" + suffix].ToString();
			TranslateInfoLinks(item, translationTables, id, enableTranslator, translator);
		}

		/// <summary>
		/// Passes each of the three raw values through Translate, keyed by table, entity id and
		/// field name. It must run after the raw values are assigned.
		/// </summary>
		private static void TranslateInfoLinks(IInfoLinkEntity item, TranslationTables translationTables, string id,
																		bool enableTranslator, Translator translator)
		{
			item.InfoLinkURL = Translate(item.InfoLinkURL, translationTables, id, "InfoLinkURL",
																		enableTranslator, translator);
			item.InfoLinkToolTipMessage = Translate(item.InfoLinkToolTipMessage, translationTables, id, "InfoLinkToolTipMessage",
																		enableTranslator, translator);
			item.InfoLinkIconURL = Translate(item.InfoLinkIconURL, translationTables, id, "InfoLinkIconURL",
																		enableTranslator, translator);
		}

		public static void AddInfoLinks(string tableName, IInfoLinkEntity item, System.Data.DataRow dataRow,
																			TranslationTables translationTables, string id,
																			bool enableTranslator, Translator translator)
		{
			AddInfoLinks(tableName, item, dataRow, "", translationTables, id, enableTranslator, translator);

		}
		/// <summary>
		/// The DataRow form: tableName serves as the column prefix, matching aliases made by
		/// AddInfoLinksSelect with the same prefix.
		/// </summary>
		public static void AddInfoLinks(string tableName, IInfoLinkEntity item, System.Data.DataRow dataRow, string suffix,
															TranslationTables translationTables, string id,
															bool enableTranslator, Translator translator)
		{
			item.InfoLinkURL = dataRow[tableName + "InfoLinkURL" + suffix].ToString();
			item.InfoLinkToolTipMessage = dataRow[tableName + "InfoLinkToolTipMessage" + suffix].ToString();
			item.InfoLinkIconURL = dataRow[tableName + "InfoLinkIconURL" + suffix].ToString();
			TranslateInfoLinks(item, translationTables, id, enableTranslator, translator);
		}

		private static string AddInfoLinksSelect()
		{
			return AddInfoLinksSelect("", "");
		}
		public static string AddInfoLinksSelect(string Prefix)
		{
			return AddInfoLinksSelect(Prefix, "");
		}
		/// <summary>
		/// Returns a fragment that starts with a comma, so it can be appended after an existing
		/// column list. With Prefix "LayoutQuestions" and an empty suffix it gives
		/// ",LayoutQuestions.InfolinkURL as LayoutQuestionsInfolinkURL,..." and so on for the icon
		/// and tooltip columns. With an empty prefix no dot is added, and each alias equals its
		/// column name.
		/// </summary>
		public static string AddInfoLinksSelect(string Prefix, string sSuffix)
		{

			string sql = "";
			sql += "," + Prefix + (!string.IsNullOrEmpty(Prefix) ? "." : "")
				+ "InfolinkURL" + sSuffix + " as " + Prefix + "InfolinkURL" + sSuffix + ","
				+ Prefix + (!string.IsNullOrEmpty(Prefix) ? "." : "")
				+ "InfolinkIconURL" + sSuffix + " as " + Prefix + "InfolinkIconURL" + sSuffix + ","
				+ Prefix + (!string.IsNullOrEmpty(Prefix) ? "." : "")
				+ "InfoLinkToolTipMessage" + sSuffix + " as " + Prefix + "InfoLinkToolTipMessage" + sSuffix + " ";

			return sql;

		}

		/// <summary>
		/// Reads the layout questions of window set WSID in QuestionOrder order. After the reader
		/// closes, it loads each question's answers with one call per question, then applies
		/// default answers to the whole list.
		/// </summary>
		internal static QuestionList GetWindowSetLayoutQuestions(int WSID,
		                                                          DBSchemaVersions SchemaVersion, bool IsRemote,
		                                                          DataProviderType? LocalDataProviderType,
		                                                          bool EnableTranslator,
		                                                          Translator Translator, IDbConnection Connection, ParadigmPlusAppConfig AppConfig)
		{
			QuestionList retVal = new QuestionList();
			string sql = @"SELECT LayoutQuestions.QuestionID,LayoutQuestions.Visible,LayoutQuestions.DisplayName,LayoutQuestions.QuestionType,LayoutQuestions.uomConversion,LayoutQuestions.CallQuestionChangeLogic,LayoutQuestions.QuestionOrder,layoutquestions.layoutquestiontype,LayoutQuestions.backendname,LayOutQuestions.questionorder,WindowSetsToLayoutQuestions.DefaultAnswer";
			if (SchemaVersion >= DBSchemaVersions.Version6)
			{
				sql += ",IncludeInAttributeDisplay";
			}
			if (SchemaVersion >= DBSchemaVersions.Version6_39)
			{
				sql += ",ConsistencyCheck,ConsistencyCheckLockedForExternal";
			}
			// The selected BML column must match the join below, which is added under the same
			// condition.
			if (IsRemote && SchemaVersion >= DBSchemaVersions.Version6_28)
			{
				sql += ",LayoutQuestions.BoneyardMatchingLevelID,BML.MatchingLevel";
			}
			if (SchemaVersion >= DBSchemaVersions.Version6_43)
			{
				// The aliases get the table-name prefix that AddInfoLinks looks for when it reads
				// the row.
				sql += AddInfoLinksSelect("LayoutQuestions");
			}
			sql += " FROM LayoutQuestions ";
			if (IsRemote)
			{
				sql += "WITH (NOLOCK) ";
			}
			sql += "INNER JOIN WindowSetsToLayoutQuestions ";
			if (IsRemote)
			{
				sql += "WITH (NOLOCK) ";
			}
			sql +=
				"ON LayoutQuestions.QuestionID = WindowSetsToLayoutQuestions.QuestionID ";
			if (IsRemote && SchemaVersion >= DBSchemaVersions.Version6_28)
			{
				sql +=
					"LEFT OUTER JOIN BoneyardMatchingLevels BML WITH (NOLOCK) ON BML.BoneyardMatchingLevelID = LayoutQuestions.BoneyardMatchingLevelID ";
			}
			sql += "WHERE WindowSetsToLayoutQuestions.WindowSetID = @WSID order by LayoutQuestions.QuestionOrder";

			using (IDbCommand cmd = Connection.CreateCommand())
			{
				cmd.CommandType = CommandType.Text;
				cmd.CommandText = sql;

				var parameter = cmd.CreateParameter();
				parameter.ParameterName = "@WSID";
				parameter.DbType = DbType.Int32;
				parameter.Value = WSID;
				cmd.Parameters.Add(parameter);

				using (IDataReader reader = cmd.ExecuteReader())
				{
					while (reader.Read())
					{
						Question curQuestion = new Question();
						curQuestion.QuestionID = new Guid(reader["QuestionID"].ToString());
						curQuestion.QuestionType = (QuestionTypes)Convert.ToInt32(reader["QuestionType"]);
						curQuestion.UOMConversion = Convert.ToBoolean(Convert.ToInt32(reader["uomConversion"]));
						curQuestion.DisplayName = Translate(reader["DisplayName"].ToString(),
						                                     TranslationTables.LayoutQuestions, curQuestion.QuestionID.ToString(),
						                                     "DisplayName", EnableTranslator, Translator);
						bool vis = Convert.ToBoolean(Convert.ToInt32(reader["Visible"]));
						curQuestion.Visible = vis;
						curQuestion.DefaultVisible = vis;
						// LayoutQuestionType is stored as an integer and cast to the enum.
						curQuestion.LayoutQuestionType = (LayoutQuestionTypes)Convert.ToInt32(reader["LayoutQuestionType"]);
						curQuestion.BackendName = (string)reader["BackendName"];
						if (SchemaVersion >= DBSchemaVersions.Version6_43)
						{
							DataAccessStatic.AddInfoLinks("LayoutQuestions", curQuestion, reader,
															TranslationTables.LayoutQuestions, curQuestion.QuestionID.ToString(),
															EnableTranslator, Translator);
						}
						if (SchemaVersion >= DBSchemaVersions.Version6 && reader["IncludeInAttributeDisplay"] != DBNull.Value)
						{
							curQuestion.IncludeInAttributeDisplay = Convert.ToBoolean(reader["IncludeInAttributeDisplay"]);
						}

						if (SchemaVersion >= DBSchemaVersions.Version6_39)
						{
							if (reader["ConsistencyCheck"] != DBNull.Value)
							{
								curQuestion.CheckConsistency = Convert.ToBoolean(reader["ConsistencyCheck"]);
							}
							if (reader["ConsistencyCheckLockedForExternal"] != DBNull.Value)
							{
								curQuestion.InconsistencyCheckLocked = Convert.ToBoolean(reader["ConsistencyCheckLockedForExternal"]);
							}
						}
						// A null QuestionOrder leaves the question's default order.
						if (reader["QuestionOrder"] != DBNull.Value)
						{
							curQuestion.QuestionOrder = Convert.ToInt32(reader["QuestionOrder"]);
						}
						if (reader["DefaultAnswer"] != DBNull.Value)
						{
							// The cast requires a string column. Null values are skipped by the
							// check above.
							curQuestion.DefaultAnswer = (string)reader["DefaultAnswer"];
						}
						retVal.Add(curQuestion);
					}
				}

				// Runs after the reader is disposed, so no reader is open on the connection when
				// each answer lookup runs its own command.
				foreach (Question curQuestion in retVal)
				{
					curQuestion.Answers = GetLayoutQuestionAnswers(WSID, curQuestion, Connection, IsRemote, LocalDataProviderType,
																													EnableTranslator, Translator, SchemaVersion);
				}
				SetDefaultAnswer(retVal, AppConfig);
			}
			return retVal;
		}

		internal static SystemSettingList GetWindowSetSystemSettings(int windowSetID,
			DBSchemaVersions schemaVersion, bool remote, IDbConnection connection)
		{
			SystemSettingList retVal = new SystemSettingList();
			using (IDbCommand cmd = connection.CreateCommand())
			{
				DBFactory.AddParameterInt32(cmd, "@WSID", windowSetID);
				if (remote)
				{
					cmd.CommandType = CommandType.StoredProcedure;
					if (schemaVersion >= DBSchemaVersions.Version6_10)
					{
						cmd.CommandText = "GetWindowSetSystemSettings";
					}
					else
					{
						cmd.CommandText = "sp_GetWindowSetSystemSettings";
					}
				}
				else
				{
					cmd.CommandType = CommandType.Text;
					cmd.CommandText = "select ID, Name, SysValue from WindowSetSystemSettings where WindowSetID = @WSID";
				}

				using (IDataReader reader = cmd.ExecuteReader())
				{
					while (reader.Read())
					{
						SystemSetting setting = new SystemSetting();
						// The ID is parsed through ToString, so either a Guid or a string column
						// works.
						setting.ID = new Guid(reader["ID"].ToString());
						setting.Name = (string)reader["Name"];
						// SysValue is read as a double and then narrowed to float, so any
						// precision beyond float is lost.
						setting.Value = (float)Convert.ToDouble(reader["SysValue"]);
						retVal.Add(setting);
					}
				}
			}
			return retVal;
		}
	}

	// ReSharper restore InconsistentNaming
}
