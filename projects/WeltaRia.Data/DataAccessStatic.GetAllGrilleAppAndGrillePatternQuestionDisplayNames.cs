/*
 * Loads a grille app's questions and answers from the database into a QuestionList, and gives each
 * question and answer a product-group filter type. It also collects translated display names for
 * all grille-app and grille-pattern questions, and copies shared context from a data-access object
 * onto several kinds of business objects. Question loading runs up to three queries in order: the
 * questions, the questions that define standard moves for a window, and then the answers. Each
 * answer is attached to an already-loaded question by its ID. One ProductGroupKey is rewritten
 * through SetData before each filter lookup. The Fill methods copy references from the data access
 * and from the library object it returns.
 */
using System;
using System.Data;
using System.Text;
using ZALDETIA.LocalDataAccess;
using TormeVex;
using WeltaRia;
using TormeVex.ProductGroups;

namespace WeltaRia.Data
{
	internal class DataAccessStatic
	{
		#region GrilleApps

		/// <summary>
		/// Builds the list in questionorder order and attaches answers only to questions already in
		/// it. When no question rows come back, it returns the empty list and runs neither
		/// follow-up query. The WID argument is used only when it is greater than -1.
		/// </summary>
		internal static QuestionList GetGrilleAppQuestions(int GAI,
			int WID,
			int WSID,
			bool bUseProductGroups,
			ProductGroupKey	oProductGroupKey,
			IDbConnection Connection,
			IInternalDataAccess DataAccess,
			FilteringTypes GrilleFilterType)
		{
			String TempSQL;
			// Each grille-object or question filter flag is on only when product groups are
			// requested and the matching flag appears in the used filter types.
			bool bFilterGrilleObjects = bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.GrilleConditionsOverride, DataAccess.UsedProductGroupObjectFilterTypes);
			bool bFilterQuestions = bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.Question, DataAccess.UsedProductGroupObjectFilterTypes);
			// Product filter rules need a non-null, non-empty rule collection whose own used
			// filter types include the question flag.
			bool bUseProductFilterRules = DataAccess.CPFRs != null
										&& DataAccess.CPFRs.Count > 0
										&& LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.Question, DataAccess.CPFRs.UsedFilterTypes);

			if (bUseProductFilterRules)
			{
				// The key is passed by ref, so every later SetData in this method works on
				// whatever key this call leaves in it.
				BuildProductFilterRulesHash(DataAccess.CPFRs, ref oProductGroupKey);
			}

			TempSQL = "SELECT GrilleAppQuestion.*";

			TempSQL += " FROM ";
			// Both branches join the same three tables on the same conditions. The other branch
			// nests the joins and adds NOLOCK hints only in remote mode, on GrilleApp and on
			// GrilleAppToQuestion.
			if (DataAccess.LocalDataProviderType != null && DataAccess.LocalDataProviderType == DataProviderType.SqlCe)
			{
				//SQL CE can't do a nolock, it will throw an error
				TempSQL += "GrilleApp INNER JOIN GrilleAppToQuestion ON GrilleApp.GAI = GrilleAppToQuestion.GAI INNER JOIN GrilleAppQuestion ON GrilleAppQuestion.QuestionID = GrilleAppToQuestion.QuestionID";
			}
			else
			{
				TempSQL += "GrilleApp ";
				if (DataAccess.RemoteMode)
				{
					TempSQL += "WITH (NOLOCK) ";
				}
				TempSQL += "INNER JOIN (GrilleAppQuestion INNER JOIN GrilleAppToQuestion ";
				if (DataAccess.RemoteMode)
				{
					TempSQL += "WITH (NOLOCK) ";
				}

				TempSQL += "ON GrilleAppQuestion.QuestionID = GrilleAppToQuestion.QuestionID) ON GrilleApp.GAI = GrilleAppToQuestion.GAI ";
			}

			// The grille app ID goes in as a parameter. The ORDER BY fixes the order in which
			// questions are added to the list.
			TempSQL += " WHERE GrilleAppToQuestion.GAI = @GAI ORDER BY questionorder";

			QuestionList oQuestions = new QuestionList();
			// Reused for every question and, later, for every answer. It is reset to None before
			// each object's lookups.
			FilteringTypes iQuestionFilterType;

			using (IDbCommand command = Connection.CreateCommand())
			{
				command.CommandType = CommandType.Text;
				command.CommandText = TempSQL;
				DBFactory.AddParameterInt32(command, "@GAI", GAI);

				using (IDataReader reader = command.ExecuteReader())
				{
					while (reader.Read())
					{
						Question qqQuestion = new Question();

						// The GUID is parsed from the column's string form. The answer query uses
						// DBFactory.GetGUID for its IDs instead.
						qqQuestion.QuestionID = new Guid(reader["QuestionID"].ToString());
						qqQuestion.QuestionType = (QuestionTypes) Convert.ToInt32(reader["QuestionType"]);
						// The flag is stored as an integer and any non-zero value becomes true;
						// for example, 1 gives true and 0 gives false.
						qqQuestion.UOMConversion = Convert.ToBoolean(Convert.ToInt32(reader["uomConversion"]));
						qqQuestion.DisplayName = Translate(reader["DisplayName"].ToString(),
							TranslationTables.GrilleAppQuestion,
							qqQuestion.QuestionID.ToString(),
							"DisplayName",
							DataAccess.EnableTranslator,
							DataAccess.Translator);

						iQuestionFilterType = FilteringTypes.None;
						// Cleared before the lookups, so a group found for an earlier question
						// cannot carry over.
						qqQuestion.ActiveProductGroup = null;

						// The grille-conditions override lookup runs first and uses the full
						// window-set, window, grille app and question key. If it yields Manual,
						// for example, the plain question lookup below is skipped.
						if (bFilterGrilleObjects)
						{
							oProductGroupKey.SetData(LinkedObjectsForProductGroups.GrilleConditionsOverrideQuestion,
													WSID,
													WID,
													GAI,
													qqQuestion.QuestionID);
							iQuestionFilterType = GetObjectFilterType(DataAccess, oProductGroupKey, qqQuestion);
						}

						// The plain question-level lookup is a fallback that runs only when the
						// override lookup found nothing or did not run.
						if (bFilterQuestions && (iQuestionFilterType == FilteringTypes.None))
						{
							oProductGroupKey.SetData(LinkedObjectsForProductGroups.Question, qqQuestion.QuestionID);
							iQuestionFilterType = GetObjectFilterType(DataAccess, oProductGroupKey, qqQuestion);
						}

						//Rule filter type will override the linked object filter type if the linked object filter type
						//is 'None' or 'Manual'
						if ((GrilleFilterType == FilteringTypes.None || GrilleFilterType == FilteringTypes.Manual)
								&& bUseProductFilterRules)
						{
							// The rule lookup keys on the question ID alone. The condition tests
							// the GrilleFilterType argument rather than this question's result,
							// and when it holds, the rule result replaces any earlier result.
							oProductGroupKey.SetData(LinkedObjectsForProductGroups.Question,
													qqQuestion.QuestionID,
													null,
													null,
													null);

							iQuestionFilterType = DataAccess.CPFRs.DetermineObjectRuleFilterType(oProductGroupKey);
						}

						qqQuestion.FilterType = iQuestionFilterType;

						// Visible and DefaultVisible start out with the same stored value.
						bool questionVisible = Convert.ToBoolean(Convert.ToInt32(reader["Visible"]));
						qqQuestion.Visible = questionVisible;
						qqQuestion.DefaultVisible = questionVisible;

						qqQuestion.BackendName = (string)reader["BackendName"];

						// When QuestionOrder is null, the property keeps its default.
						if (reader["QuestionOrder"] != DBNull.Value)
							qqQuestion.QuestionOrder = Convert.ToInt32(reader["QuestionOrder"]);

						if ((int)DataAccess.CurrentSchemaVersion >= 3) //IncludeInAttributeDisplay added in version 3
						{
							if (reader["IncludeInAttributeDisplay"] != DBNull.Value)
							{
								qqQuestion.IncludeInAttributeDisplay = Convert.ToBoolean(Convert.ToInt32(reader["IncludeInAttributeDisplay"]));
							}
						}

						if ((int)DataAccess.CurrentSchemaVersion >= 33)//ConsistencyCheck and ConsistencyCheckLockedForExternal added in version 33
						{
							if (reader["ConsistencyCheck"] != (System.DBNull.Value))
							{
								qqQuestion.CheckConsistency = Convert.ToBoolean(Convert.ToInt32(reader["ConsistencyCheck"]));
							}

							if (reader["ConsistencyCheckLockedForExternal"] != (System.DBNull.Value))
							{
								qqQuestion.InconsistencyCheckLocked = Convert.ToBoolean(Convert.ToInt32(reader["ConsistencyCheckLockedForExternal"]));
							}
						}

                        // ExcludeFromHash is read without a schema-version check. If reading or
                        // converting the column throws, the property keeps its default and the row
                        // is still loaded.
                        try
						{
							if (reader["ExcludeFromHash"] != (System.DBNull.Value))
							{
								qqQuestion.ExcludeFromHash = Convert.ToBoolean(Convert.ToInt32(reader["ExcludeFromHash"]));
							}
						}
						catch
						{
						}

						// The stored integer is cast straight to StopTypeEnum. Any failure while
						// reading it is ignored, just as for ExcludeFromHash.
						try
						{
							if (reader["UnansweredStopType"] != (System.DBNull.Value))
							{
								qqQuestion.UnansweredStopType = (StopTypeEnum)Convert.ToInt32(reader["UnansweredStopType"]);
							}
						}
						catch
						{
						}


                        if ((int)DataAccess.CurrentSchemaVersion >= 66)//AllowDrawingPreview added in version 66
                        {
                            if (reader["AllowDrawingPreview"] != (System.DBNull.Value))
                            {
                                // Converted directly, without the Int32 step that the other flags
                                // use. Convert.ToBoolean accepts both boolean and numeric column
                                // values.
                                qqQuestion.AllowDrawingPreview = Convert.ToBoolean(reader["AllowDrawingPreview"]);
                            }
                        }

						if ((int)DataAccess.CurrentSchemaVersion >= 94)//InfolinkToolTipMessage added in version 94
						{
							object oVal = reader["InfoLinkToolTipMessage"];
							string sVal = String.Empty;
							// A null column is replaced by String.Empty before translation, so
							// MarketingText is always assigned once the schema has this column.
							if (oVal != DBNull.Value)
							{
								sVal = oVal.ToString();
							}

							qqQuestion.MarketingText = Translate(
								sVal,
								TranslationTables.GrilleAppQuestion,
								qqQuestion.QuestionID.ToString(),
								   "InfoLinkToolTipMessage",
								   DataAccess.EnableTranslator,
								   DataAccess.Translator
							);
						}

						// Later lookups use the question list's indexer with a question ID and
						// treat a null result as a question that is not in the list.
						oQuestions.Add(qqQuestion);
					}
				}
			}

			// The standard-move query and the answer query both run only when at least one
			// question was loaded.
			if (oQuestions.Count != 0)
			{
				if (WID > -1)
				{
					//If the window is given, we can see what the standard moves would be, and which question they correspond to
					try
					{
						TempSQL = "SELECT QuestionID FROM GrilleAppToQuestionWindow ";
						if (DataAccess.RemoteMode)
						{
							TempSQL += "WITH (NOLOCK) ";
						}
						// Only rows with DefinesStandard = 1 for this window and grille app are
						// returned. IDs that match no loaded question are ignored.
						TempSQL += "where WindowID = @WindowID and GAI = @GAI and DefinesStandard = 1";

						using (IDbCommand command = Connection.CreateCommand())
						{
							command.CommandText = TempSQL;
							command.CommandType = CommandType.Text;
							DBFactory.AddParameterInt32(command, "@WindowID", WID);
							DBFactory.AddParameterInt32(command, "@GAI", GAI);

							using (IDataReader reader = command.ExecuteReader())
							{
								while (reader.Read())
								{
									Guid qGuid = DBFactory.GetGUID(DataAccess.LocalDataProviderType, reader[0]);
									Question question = oQuestions[qGuid];
									if (question != null)
									{
										question.DefinesStandard = true;
									}
								}
							}
						}
					}
					catch
					{
					}
				}


				StringBuilder oSQL = new StringBuilder();
				// The hint text is appended after each table name, so it is empty outside remote
				// mode.
				string hasWithNoLock = DataAccess.RemoteMode ? "WITH (NOLOCK) " : string.Empty;

				// The Text column and the hover-data join below are gated by the same
				// HasAnswerHoverText check, so Text is selected only when the join is present.
				oSQL.AppendLine("SELECT GrilleAppQuestionToAnswer.QuestionID, GrilleAppAnswer.* " + (HasAnswerHoverText(DataAccess.CurrentSchemaVersion) ? ", GAAHD.Text " : ""));
				oSQL.AppendLine("FROM (( ");
				oSQL.AppendLine("    ( ");
				oSQL.AppendLine("        GrilleAppQuestion " + hasWithNoLock);
				oSQL.AppendLine("        INNER JOIN GrilleAppQuestionToAnswer " + hasWithNoLock + "ON GrilleAppQuestion.QuestionID = GrilleAppQuestionToAnswer.QuestionID ");
				oSQL.AppendLine("        ) INNER JOIN GrilleApp " + hasWithNoLock + "ON GrilleAppQuestionToAnswer.GAI = GrilleApp.GAI ");
				oSQL.AppendLine("    ) ");
				oSQL.AppendLine("INNER JOIN GrilleAppAnswer " + hasWithNoLock + "ON GrilleAppQuestionToAnswer.AnswerID = GrilleAppAnswer.AnswerID) ");

				if (HasAnswerHoverText(DataAccess.CurrentSchemaVersion))
				{
					// A left outer join keeps answers that have no hover row; for those, Text
					// comes back as DBNull.
					oSQL.AppendLine("LEFT OUTER JOIN GrilleAppAnswerHoverData GAAHD " + hasWithNoLock + "ON GrilleAppAnswer.AnswerID = GAAHD.AnswerID ");
				}

				oSQL.AppendLine("WHERE GrilleAppQuestionToAnswer.GAI = @GrilleAppID ");
				// Sorting by question and then by AnswerOrder means each question's answers are
				// added in AnswerOrder order.
				oSQL.AppendLine("ORDER BY GrilleAppQuestionToAnswer.QuestionID, GrilleAppAnswer.AnswerOrder ");

				using (IDbCommand command = Connection.CreateCommand())
				{
					command.CommandText = oSQL.ToString();
					command.CommandType = CommandType.Text;
					DBFactory.AddParameterInt32(command, "@GrilleAppID", GAI);

					// These flags use the answer-level filter types. Answer rules need the
					// GrilleConditionsOverrideAnswerRule flag in the rule collection's used types.
					bool bFilterGrilleAnswers = bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.GrilleConditionsOverrideAnswer, DataAccess.UsedProductGroupObjectFilterTypes);
					bool bFilterAnswers = bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.Answer, DataAccess.UsedProductGroupObjectFilterTypes);
					bool bUseAnswerProductFilterRules = DataAccess.CPFRs != null
										&& DataAccess.CPFRs.Count > 0
										&& LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.GrilleConditionsOverrideAnswerRule, DataAccess.CPFRs.UsedFilterTypes);

					if (bUseAnswerProductFilterRules)
					{
						// Rebuilds the rule hash into the shared key again before any answer
						// lookups run.
						BuildProductFilterRulesHash(DataAccess.CPFRs, ref oProductGroupKey);
					}

					using (IDataReader reader = command.ExecuteReader())
					{
						while (reader.Read())
						{
							Guid QuestionGUID = DBFactory.GetGUID(DataAccess.LocalDataProviderType, reader["QuestionID"]);

							Question qqQuestion = oQuestions[QuestionGUID];

							// Answers linked to this grille app whose question is not in the list
							// are skipped.
							if (qqQuestion != null)
							{
								Answer aaAnswer = new Answer();

								aaAnswer.ID				= new Guid(reader["AnswerID"].ToString());

								aaAnswer.DisplayName = Translate(reader["DisplayName"].ToString(), 
									TranslationTables.GrilleAppAnswer, aaAnswer.ID.ToString(),
									"DisplayName",
									DataAccess.EnableTranslator,
									DataAccess.Translator);

								if (reader["HelpImage"] != DBNull.Value)
								{
									// The image name is trimmed before the emptiness test, so a
									// value made only of spaces does not set HasHelp.
									aaAnswer.HelpImage = ((string) reader["HelpImage"]).Trim();
									// HasHelp is set once any answer has a non-empty HelpImage,
									// and later answers do not clear it.
									if (!string.IsNullOrEmpty(aaAnswer.HelpImage))
									{
										qqQuestion.HasHelp = true;
									}
								}
								
								if (reader["HelpDescription"] != DBNull.Value)
								{
									// The help description is translated first, and the translated
									// result is trimmed.
									aaAnswer.HelpDescription = Translate(reader["HelpDescription"].ToString(), TranslationTables.GrilleAppAnswer, aaAnswer.ID.ToString(),
										"HelpDescription",
										DataAccess.EnableTranslator,
										DataAccess.Translator).Trim();
								}

								if (reader["BackendName"] != DBNull.Value)
								{
									aaAnswer.BackendName = (string) reader["BackendName"];
								}
								else
								{
									// The fallback uses the raw, untranslated DisplayName column,
									// not the translated aaAnswer.DisplayName.
									aaAnswer.BackendName = (string) reader["DisplayName"];
								}

								// Any failure while reading CustomReportValue is ignored, so the
								// property keeps its default.
								try
								{
									if (reader["CustomReportValue"] != (System.DBNull.Value))
									{
										aaAnswer.CustomReportValue = (string)reader["CustomReportValue"];
									}
								}
								catch 
								{
								}

								aaAnswer.Order		= Convert.ToInt32(reader["AnswerOrder"]);

								//The other values could be set to null
								if (reader["FloatValue"] != DBNull.Value)
									aaAnswer.FloatValue = (float) Convert.ToDouble(reader["FloatValue"]);

								// Null is passed to Translate as null. The property is assigned
								// only when Translate returns a non-null value, so otherwise it
								// keeps its default.
								string stringValueToTranslate = reader["StringValue"] != DBNull.Value ? reader["StringValue"].ToString() : null;
								stringValueToTranslate = Translate(stringValueToTranslate, TranslationTables.GrilleAppAnswer, aaAnswer.ID.ToString(),
									"StringValue",
									DataAccess.EnableTranslator,
									DataAccess.Translator);

								if (stringValueToTranslate != null)
								{
									aaAnswer.StringValue = stringValueToTranslate;
								}

								// The question-level variable is reused for the answer's result
								// and reset here, so the question's value is not inherited.
								iQuestionFilterType = FilteringTypes.None;
								aaAnswer.ActiveProductGroup = null;

								if (bFilterGrilleAnswers)
								{
									// The override lookup keys on window set, window, grille app,
									// question and answer. The plain answer lookup below runs only
									// if this one yields None.
									oProductGroupKey.SetData(LinkedObjectsForProductGroups.GrilleConditionsOverrideAnswer,
															WSID,
															WID,
															GAI,
															qqQuestion.QuestionID,
															aaAnswer.ID);
															
									iQuestionFilterType = GetObjectFilterType(DataAccess, oProductGroupKey, aaAnswer);
								}

								if (bFilterAnswers && (iQuestionFilterType == FilteringTypes.None))
								{
									oProductGroupKey.SetData(LinkedObjectsForProductGroups.Answer, aaAnswer.ID);
									iQuestionFilterType = GetObjectFilterType(DataAccess, oProductGroupKey, aaAnswer);
								}

								//Rule filter type will override the linked object filter type if the linked object filter type
								//is 'None' or 'Manual'
								if ((qqQuestion.FilterType == FilteringTypes.None || qqQuestion.FilterType == FilteringTypes.Manual)
										&& bUseAnswerProductFilterRules)
								{
									// The rule condition tests the parent question's FilterType,
									// not the answer's own lookup. When it holds, the rule result
									// for this question-and-answer pair replaces the linked-object
									// result.
									oProductGroupKey.SetData(	LinkedObjectsForProductGroups.GrilleConditionsOverrideAnswerRule,
																qqQuestion.QuestionID,
																aaAnswer.ID,
																null,
																null);

									iQuestionFilterType = DataAccess.CPFRs.DetermineObjectRuleFilterType(oProductGroupKey);
								}

								aaAnswer.FilterType = iQuestionFilterType;

								bool answerVisible = Convert.ToBoolean(Convert.ToInt32(reader["Visible"]));
								aaAnswer.Visible			= answerVisible;
								aaAnswer.DefaultVisible = answerVisible;

								//AnswerHoverText
								if ((HasAnswerHoverText(DataAccess.CurrentSchemaVersion)) && (reader["Text"] != DBNull.Value))
								{
									aaAnswer.HoverText = Translate(reader["Text"].ToString(), TranslationTables.GrilleAppAnswer, aaAnswer.ID.ToString(),
										"Text",
										DataAccess.EnableTranslator,
										DataAccess.Translator);
								}

								qqQuestion.Answers.Add(aaAnswer);
							}
						}
					}
				}

			}
			return oQuestions;
		}

		#endregion

		#region GrillePatterns
		/// <summary>
		/// Does nothing unless PKDataMethod is ExecuteSql. A null list skips its query. Names are
		/// added in the order the database returns them, because neither query has an ORDER BY.
		/// </summary>
		internal static void GetAllGrilleAppAndGrillePatternQuestionDisplayNames(System.Collections.Generic.List<string> AllGrilleAppQuestions,
			System.Collections.Generic.List<string> AllGrillePatternQuestions,
			IDbConnection Connection,
			bool EnableTranslator,
			Translator Translator,
			bool RemoteMode,
			PKDataMethods PKDataMethod)
		{
			if (PKDataMethod == PKDataMethods.ExecuteSql)
			{

				// One command serves both queries, and only CommandText changes between them.
				using (IDbCommand command = Connection.CreateCommand())
				{
					command.CommandType = CommandType.Text;
					string sql;
					if (AllGrilleAppQuestions != null)
					{		
						sql = "SELECT QuestionID,DisplayName FROM GrilleAppQuestion";
						if (RemoteMode)
						{
							sql += " WITH (NOLOCK)";
						}
						command.CommandText = sql;
						IDataReader reader;
						// If the grille-app query throws, the method returns at once, so the
						// grille-pattern list is not filled either.
						try
						{
							reader = command.ExecuteReader();
						}
						catch
						{
							return;
						}
						// The first reader is disposed before the command gets new text and runs
						// again on the same connection.
						using (reader)
						{
							while (reader.Read())
							{
								// Each name is translated under its own question ID in the
								// grille-app question table.
								AllGrilleAppQuestions.Add(Translate(reader["DisplayName"].ToString(),
									TranslationTables.GrilleAppQuestion,
									reader["QuestionID"].ToString(),
									"DisplayName",
									EnableTranslator,
									Translator));
							}
						}
					}
					if (AllGrillePatternQuestions != null)
					{
						sql = "SELECT QuestionID,DisplayName FROM GrillePatternQuestion";
						if (RemoteMode)
						{
							sql += " WITH (NOLOCK)";
						}
						command.CommandText = sql;
                        IDataReader reader;
                        try
                        {
                            // A failure here returns after the grille-app list has already been
                            // filled.
                            reader = command.ExecuteReader();
                        }
                        catch
                        {
                            return;
                        }
						using (reader)
						{
							while (reader.Read())
							{
								AllGrillePatternQuestions.Add(Translate(reader["DisplayName"].ToString(),
									TranslationTables.GrillePatternQuestion,
									reader["QuestionID"].ToString(),
									"DisplayName",
									EnableTranslator,
									Translator));
							}
						}
					}
				}
			}
		}

		#endregion

		#region Initialization Functions for BO's


		/// <summary>
		/// Sets LibraryObject before the lines that read clientInfo, paradigmPerformanceList,
		/// PropertyBag, DebugMode and RemoteMode from it. Then it passes the same data access to
		/// every grille app and grille pattern in the collections and to the single current ones.
		/// An object that is in a collection and is also the current one just gets the same values
		/// assigned again. The window itself receives no ParadigmPlusAppConfig.
		/// </summary>
		internal static void FillWindowProperties(AWindow window, IAppDataAccess dataAccess)
		{
			window.DataAccess				= (IDataAccess)dataAccess;
			window.LibraryObject			= (AVSALibrary)dataAccess.GetLibrary();

			window.ConfigNameValues			= dataAccess.ConfigNameValues;
			window.UserSecurityXML			= dataAccess.UserSecurityXML;
			window.UserObject				= dataAccess.UserObject;

			window.clientInfo				= window.LibraryObject.clientInfo;
			window.paradigmPerformanceList	= window.LibraryObject.paradigmPerformanceList;
			window.PropertyBag				= window.LibraryObject.PropertyBag;

			window.DebugMode				= window.LibraryObject.DebugMode;
			window.RemoteMode				= window.LibraryObject.RemoteMode;

			if (window.AllGrilleApps != null)
			{
				foreach (AGrilleApp gApp in window.AllGrilleApps)
				{
					DataAccessStatic.FillGrilleAppProperties(gApp, dataAccess);
				}
			}
			if (window.Grilleapp != null)
			{
				DataAccessStatic.FillGrilleAppProperties(window.Grilleapp, dataAccess);
			}
			if (window.AllGrillePatterns != null)
			{
				foreach (AGrillePattern gPattern in window.AllGrillePatterns)
				{
					DataAccessStatic.FillGrillePatternProperties(gPattern, dataAccess);
				}
			}
			if (window.Grillepattern != null)
			{
				DataAccessStatic.FillGrillePatternProperties(window.Grillepattern, dataAccess);
			}
		}

		/// <summary>
		/// LibraryObject must be assigned first because every later library-derived line reads it.
		/// This copies the untyped ParadigmPlusAppConfig.
		/// </summary>
		internal static void FillGrilleAppProperties(AGrilleApp grilleapp, IAppDataAccess dataAccess)
		{
			grilleapp.DataAccess			= (IDataAccess)dataAccess;
			grilleapp.LibraryObject			= (AVSALibrary)dataAccess.GetLibrary();
			grilleapp.DebugMode				= grilleapp.LibraryObject.DebugMode;
			grilleapp.RemoteMode			= grilleapp.LibraryObject.RemoteMode;
			grilleapp.ConfigNameValues		= dataAccess.ConfigNameValues;
			grilleapp.UserSecurityXML		= dataAccess.UserSecurityXML;
			grilleapp.UserObject			= dataAccess.UserObject;

			grilleapp.clientInfo			= grilleapp.LibraryObject.clientInfo;
			grilleapp.paradigmPerformanceList= grilleapp.LibraryObject.paradigmPerformanceList;
			grilleapp.PropertyBag			= grilleapp.LibraryObject.PropertyBag;
			grilleapp.ParadigmPlusAppConfig = grilleapp.LibraryObject.ParadigmPlusAppConfig;
		}

		/// <summary>
		/// Copies the same set of values as FillGrilleAppProperties, in the same order, including
		/// the untyped ParadigmPlusAppConfig.
		/// </summary>
		internal static void FillGrillePatternProperties(AGrillePattern grillepattern, IAppDataAccess dataAccess)
		{
			grillepattern.DataAccess			= (IDataAccess)dataAccess;
			grillepattern.LibraryObject			= (AVSALibrary)dataAccess.GetLibrary();
			grillepattern.DebugMode				= grillepattern.LibraryObject.DebugMode;
			grillepattern.RemoteMode			= grillepattern.LibraryObject.RemoteMode;
			grillepattern.ConfigNameValues		= dataAccess.ConfigNameValues;
			grillepattern.UserSecurityXML		= dataAccess.UserSecurityXML;
			grillepattern.UserObject			= dataAccess.UserObject;

			grillepattern.clientInfo			= grillepattern.LibraryObject.clientInfo;
			grillepattern.paradigmPerformanceList= grillepattern.LibraryObject.paradigmPerformanceList;
			grillepattern.PropertyBag			= grillepattern.LibraryObject.PropertyBag;
			grillepattern.ParadigmPlusAppConfig = grillepattern.LibraryObject.ParadigmPlusAppConfig;
		}

		/// <summary>
		/// Sets no DataAccess, UserSecurityXML or PropertyBag on the parametric object. It copies
		/// only the untyped ParadigmPlusAppConfig.
		/// </summary>
		internal static void FillParametricProperties(AParametric parametric, IAppDataAccess dataAccess)
		{
			parametric.LibraryObject = (AVSALibrary)dataAccess.GetLibrary(); 
			parametric.RemoteMode = parametric.LibraryObject.RemoteMode;
			parametric.DebugMode = parametric.LibraryObject.DebugMode;

			parametric.ConfigNameValues = dataAccess.ConfigNameValues;

			parametric.UserObject = dataAccess.UserObject;

			parametric.clientInfo = parametric.LibraryObject.clientInfo;

			parametric.ParadigmPlusAppConfig = parametric.LibraryObject.ParadigmPlusAppConfig;
			parametric.paradigmPerformanceList = parametric.LibraryObject.paradigmPerformanceList;
		}

		/// <summary>
		/// Unlike grille apps and patterns, the window set receives ParadigmPlusAppConfigTyped.
		/// </summary>
		internal static void FillWindowSetProperties(AWindowset windowset, IAppDataAccess dataAccess)
		{
			windowset.DataAccess			= (IDataAccess)dataAccess;
			windowset.LibraryObject			= (AVSALibrary)dataAccess.GetLibrary(); 
			windowset.RemoteMode			= windowset.LibraryObject.RemoteMode;
			windowset.DebugMode				= windowset.LibraryObject.DebugMode;

			windowset.ConfigNameValues		= dataAccess.ConfigNameValues;
			windowset.UserSecurityXML		= dataAccess.UserSecurityXML;
			windowset.UserObject			= dataAccess.UserObject;

			windowset.clientInfo			= windowset.LibraryObject.clientInfo;

			windowset.paradigmPerformanceList = windowset.LibraryObject.paradigmPerformanceList;
			windowset.PropertyBag			= windowset.LibraryObject.PropertyBag;
			windowset.ParadigmPlusAppConfig = windowset.LibraryObject.ParadigmPlusAppConfigTyped;
		}

		/// <summary>
		/// The grille engine gets no DataAccess reference here. It receives the typed config, like
		/// the window set.
		/// </summary>
		internal static void FillGrilleEngineProperties(AGrilleEngine grilleEngine, IAppDataAccess dataAccess)
		{
			grilleEngine.LibraryObject				= (AVSALibrary)dataAccess.GetLibrary();

			grilleEngine.RemoteMode					= grilleEngine.LibraryObject.RemoteMode;
			grilleEngine.DebugMode					= grilleEngine.LibraryObject.DebugMode;

			grilleEngine.ConfigNameValues			= dataAccess.ConfigNameValues;
			grilleEngine.UserSecurityXML			= dataAccess.UserSecurityXML;
			grilleEngine.UserObject					= dataAccess.UserObject;

			grilleEngine.clientInfo					= grilleEngine.LibraryObject.clientInfo;

			grilleEngine.paradigmPerformanceList	= grilleEngine.LibraryObject.paradigmPerformanceList;
			grilleEngine.PropertyBag				= grilleEngine.LibraryObject.PropertyBag;

			grilleEngine.ParadigmPlusAppConfig		= grilleEngine.LibraryObject.ParadigmPlusAppConfigTyped;
		}

		/// <summary>
		/// Besides the shared context, copies MarkupDate. When a typed config exists, it resets the
		/// comment field to that config's default and clears the edited flag. When the typed config
		/// is null, both comment fields keep their current values.
		/// </summary>
		internal static void FillCommonProperties(AVSACommon common, IAppDataAccess dataAccess)
		{
			common.DataAccess = (IDataAccess)dataAccess;
			common.LibraryObject = (AVSALibrary)dataAccess.GetLibrary();

			common.RemoteMode = common.LibraryObject.RemoteMode;
			common.DebugMode = common.LibraryObject.DebugMode;

			common.ConfigNameValues = dataAccess.ConfigNameValues;
			common.UserSecurityXML = dataAccess.UserSecurityXML;
			common.UserObject = dataAccess.UserObject;

			common.clientInfo = common.LibraryObject.clientInfo;

			common.paradigmPerformanceList = common.LibraryObject.paradigmPerformanceList;
			common.PropertyBag = common.LibraryObject.PropertyBag;
			common.ParadigmPlusAppConfig = common.LibraryObject.ParadigmPlusAppConfig;

			common.MarkupDate = dataAccess.MarkupDate;
			if (common.LibraryObject.ParadigmPlusAppConfigTyped != null)
			{
				common.CommentRoomField = common.LibraryObject.ParadigmPlusAppConfigTyped.CommentDefaultValue;
				common.CommentRoomFieldEdited = false;
			}

		}


		/// <summary>
		/// Each call assigns a fresh GUID, so filling the same group twice changes its ID.
		/// LibraryObject comes from the common object's LibraryObject rather than from GetLibrary,
		/// so it is whatever that object holds at the time.
		/// </summary>
		internal static void FillMullWindowGroupProperties(
			AMullWindowGroup m,
			Int32 wrapID,
			IInternalDataAccess dataAccess)
		{
			m.ID = System.Guid.NewGuid();
			m.WrapID = wrapID;
			m.DataAccess = (IDataAccess)dataAccess;
			m.CommonDLL = (AVSACommon)dataAccess.GetCommonObject();
			m.ConfigNameValues = dataAccess.ConfigNameValues;
			m.UserObject = dataAccess.UserObject;
			// The direct cast throws if UserSecurityXML holds a non-string value, unlike the
			// as-cast in FillWrappingProperties.
			m.UserSecurityXML = (string)dataAccess.UserSecurityXML;

			m.LibraryObject = m.CommonDLL.LibraryObject;

		}

		/// <summary>
		/// Everything except LibraryObject comes straight from the data access rather than from the
		/// library object. The as-cast turns a non-string UserSecurityXML into null.
		/// </summary>
		internal static void FillWrappingProperties(
			AVSAWrapping w,
			Int32 wrapID,
			IInternalDataAccess dataAccess)
		{
			w.ParadigmPlusAppConfig = dataAccess.ParadigmPlusAppConfig;
			w.RemoteMode = dataAccess.RemoteMode;
			w.DebugMode = dataAccess.DebugMode;

			w.DataAccess = (IDataAccess)dataAccess;

			w.ConfigNameValues = dataAccess.ConfigNameValues;
			w.UserSecurityXML = dataAccess.UserSecurityXML as string;
			w.UserObject = dataAccess.UserObject;

			w.clientInfo = dataAccess.SourceClient;
			w.paradigmPerformanceList = dataAccess.ParadigmPerformanceList;
			w.PropertyBag = dataAccess.PropertyBag;

			w.WrapID = wrapID;
			w.LibraryObject = (AVSALibrary)dataAccess.GetLibrary();
		}


		#endregion
	}
}
