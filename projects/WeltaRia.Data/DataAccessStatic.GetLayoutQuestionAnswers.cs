using TormeVex;
using TormeVex.ConfiguratorAndEditor;
using TormeVex.Preferences;
using TormeVex.Quotation;
using WeltaRia;
using WeltaRia.Data.Format;
using WeltaRia.Data.Format._3046;
using WeltaRia.Data.Format._3046.DataTransferObject;
using WeltaRia.Utilities;

using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Security.Cryptography;
using System.Text;
using System.Xml;

namespace WeltaRia.Data
{
	internal partial class DataAccessStatic
	{
		#region IMPLEMENTATION: Window and Window Group Helpers

		/// <summary>
		/// Loads the answers for the window questions from the data store.
		/// </summary>
		/// <param name="window">Window to load.</param>
		/// <param name="Connection">the connection to use to load the answers</param>
		/// <param name="SchemaVersion">the version of the database to use for loading the answers</param>
		/// <param name="EnableTranslator">If True, text is translated.</param>
		/// <param name="Translator">If EnableTranslator is true, this is the language translation provider to use.  Specify Translator.DefaultTranslator (by declaration) to use the default Translator object.</param>
		private static void LoadWindowQuestionAnswers(AWindow window, IDbConnection Connection, DBSchemaVersions SchemaVersion, bool EnableTranslator, Translator Translator, bool RemoteMode)
		{
			// Pre-v2 schemas select A.* and read each column by name. From v2 on, columns are read
			// by position through the counter i, so the SELECT list below must stay in exactly the
			// order the loop reads it.
			bool v2 = (SchemaVersion >= DBSchemaVersions._2);

			// load answers
			string strCmdText = "SELECT ";

			if (v2)
			{
				strCmdText += "A.AnswerID,A.Visible,A.DisplayName,A.StringValue,A.FloatValue,A.AnswerOrder,A.BackendName,A.HelpImage,A.HelpDescription,A.CustomReportValue";
				if (SchemaVersion >= DBSchemaVersions._48)
				{
					//Info Links are supported starting with DB version 48
					strCmdText += ",A.InfoLinkURL,A.InfoLinkIconURL,A.InfoLinkToolTipMessage";
				}
			}
			else strCmdText += "A.*";
			// These columns come after the answer columns and the optional info-link columns, and
			// the hover text column comes last. The v2 loop reads LeadTime, QuestionID and GroupID
			// before the hover text, so moving any of these breaks every later ordinal.
			strCmdText += ", WQTA.leadtime, Q.QuestionID, Q.GroupID ";
			if (HasAnswerHoverText(SchemaVersion)) strCmdText += ", AHD.Text";

			StringBuilder sbCmdText = new StringBuilder();
			sbCmdText.AppendLine(strCmdText);
			sbCmdText.AppendLine("FROM ( ");
			sbCmdText.AppendLine("    ( ");
			// NOLOCK is added only in remote mode, so remote reads take no shared locks. Local
			// reads use the provider's default locking.
			string strNolock = RemoteMode ? "WITH (NOLOCK) " : string.Empty;

			sbCmdText.AppendLine("        Answers AS A " + strNolock);
			sbCmdText.AppendLine("        INNER JOIN WindowQuestionsToAnswers AS WQTA " + strNolock + "ON A.AnswerID = WQTA.AnswerID ");
			sbCmdText.AppendLine("        ) INNER JOIN Questions AS q " + strNolock + "ON Q.QuestionID = WQTA.QuestionID ");
			sbCmdText.AppendLine("    ) ");
			if (HasAnswerHoverText(SchemaVersion)) sbCmdText.AppendLine("LEFT OUTER JOIN AnswersHoverData AHD  " + strNolock + "ON A.AnswerID = AHD.AnswerID ");
			sbCmdText.AppendLine("WHERE WQTA.WindowID = @WindowID ");
            // Sorting by group and then question lets the loop keep the current group and question
            // and look them up only when an ID changes. Within a question, answers arrive in
            // AnswerOrder, which is the order they are added.
            sbCmdText.AppendLine("ORDER BY Q.GroupID, Q.QuestionID, A.AnswerOrder ");

			using (IDbCommand Command = Connection.CreateCommand())
			{
				Command.CommandText = sbCmdText.ToString();
				Command.CommandType = CommandType.Text;
				IDbDataParameter dbPar;
				dbPar = Command.CreateParameter();
				dbPar.ParameterName = "@WindowID";
				dbPar.DbType = DbType.Int32;
				dbPar.Value = window.WID;
				Command.Parameters.Add(dbPar);

                // We get the groups and questions for each answer; this saves us a lot of searching because we know which questions to
                // add the answers to, we don't have to find them.
                QuestionGroup group = null;
				Question question = null;
                DetachedAnswerList detachedAnswers = new DetachedAnswerList();
                using (IDataReader r = Command.ExecuteReader())
				{
					while (r.Read())
					{
						// Ordinal counter for v2 rows. Each conditional read advances it, so a
						// read that is skipped or added shifts every column after it.
						int i = 0;
						Answer answer = new Answer();
                        answer.ID = new Guid((v2 ? r[i++] : r["AnswerID"]).ToString());
                        bool visible = Convert.ToBoolean(Convert.ToInt32(v2 ? r[i++] : r["Visible"]));
                        answer.Visible = visible;
                        answer.DefaultVisible = visible;
                        string displayName = (v2 ? r[i++] : r["DisplayName"]).ToString();
						answer.DisplayName = Translate(displayName, TranslationTables.Answers, answer.ID.ToString(), "DisplayName", EnableTranslator, Translator);
						object value = v2 ? r[i++] : r["StringValue"];
                        // A NULL StringValue stays null through Translate, and the answer then
                        // keeps its default StringValue.
                        string strValue = value != DBNull.Value ? value.ToString() : null;
                        strValue = Translate(strValue, TranslationTables.Answers, answer.ID.ToString(), "StringValue", EnableTranslator, Translator);
                        if (strValue != null) answer.StringValue = strValue;
                        value = v2 ? r[i++] : r["FloatValue"];
						if (value != DBNull.Value) answer.FloatValue = (float)Convert.ToDouble(value);
						answer.Order = Convert.ToInt32(v2 ? r[i++] : r["AnswerOrder"]);

						// If BackendName is NULL, the untranslated display name is used, never the
						// translated one.
						value = v2 ? r[i++] : r["BackendName"];
						if (value != DBNull.Value) answer.BackendName = (string)value;
						else answer.BackendName = displayName;

						value = v2 ? r[i++] : r["HelpImage"];
						if (value != DBNull.Value) answer.HelpImage = ((string)value).Trim();
						value = v2 ? r[i++] : r["HelpDescription"];
						if (value != DBNull.Value) answer.HelpDescription = Translate(value.ToString(), TranslationTables.Answers, answer.ID.ToString(), "HelpDescription", EnableTranslator, Translator).Trim();
						// Pre-v2 sources may lack CustomReportValue. Looking it up by name throws
						// in that case, and the value is left unset.
						if (v2)
						{
							value = r[i++];
							if (value != DBNull.Value) answer.CustomReportValue = (string)value;
						}
						else
						{
							//QPF2CSV no longer has the CustomReportValue field, but QPCFG does
							//so we need to protect against it
							try
							{
								value = r["CustomReportValue"];
								if (value != DBNull.Value) answer.CustomReportValue = (string)value;
							}
							catch { }
						}
						// Version 48 is above version 2, so these reads are always ordinal and
						// follow the three info-link columns added to the SELECT.
						if (SchemaVersion >= DBSchemaVersions._48)
						{
							//Info Links are supported starting with DB version 48
							value = r[i++];
							if (value != DBNull.Value) answer.InfoLinkURL = Translate(value.ToString(), TranslationTables.Answers, answer.ID.ToString(), "InfoLinkURL", EnableTranslator, Translator);
							value = r[i++];
							if (value != DBNull.Value) answer.InfoLinkIconURL = Translate(value.ToString(), TranslationTables.Answers, answer.ID.ToString(), "InfoLinkIconURL", EnableTranslator, Translator);
							value = r[i++];
							if (value != DBNull.Value) answer.InfoLinkToolTipMessage = Translate(value.ToString(), TranslationTables.Answers, answer.ID.ToString(), "InfoLinkToolTipMessage", EnableTranslator, Translator);
						}
						answer.LeadTime = Convert.ToInt32(v2 ? r[i++] : r["LeadTime"]);
						Guid questionID = new Guid((v2 ? r[i++] : r["QuestionID"]).ToString());
						Guid groupID = new Guid((v2 ? r[i++] : r["GroupID"]).ToString());
						// When the group changes, the cached question is cleared so that a
						// question with the same ID in the previous group is never reused.
						if (group == null || group.ID != groupID)
						{
							group = window.QuestionGroups[groupID];
							question = null;
						}
						// If the window has no such group, question stays null and the answer
						// becomes detached below.
						if (group != null) if (question == null || question.QuestionID != questionID) question = group.Questions[questionID];
						// Hover text is read after QuestionID and GroupID because its column is
						// the last one selected.
						if (HasAnswerHoverText(SchemaVersion))
						{
							value = v2 ? r[i++] : r["Text"];
							if (value != DBNull.Value) answer.HoverText = Translate(value.ToString(), TranslationTables.AnswerHoverTexts, answer.ID.ToString(), "Text", EnableTranslator, Translator);
						}

						// Answers whose group or question is not on the window are kept as
						// detached answers with both IDs, not dropped.
						if (question == null)
						{
							detachedAnswers.Add(new DetachedAnswer(answer, questionID, groupID));
						}
						else
						{
							question.Answers.Add(answer);
							// HasHelp is only ever switched on here, so one answer with help marks
							// the whole question.
							question.HasHelp = question.HasHelp || answer.HasHelp;
						}
					}
				}
                // since we can load attributes that are now deleted (IDs left as orphans) we keep just the external answers
                if (detachedAnswers.Count > 0) window.DetachedAnswers = detachedAnswers;
            }

		}

        /// <summary>
        /// Layout answers are read by column name, so the order of the SELECT list does not matter
        /// here. Info links need schema 66, and hover text needs HasAnswerHoverText.
        /// </summary>
        private static AnswerList GetLayoutQuestionAnswers(int WSID, Question Question, IDbConnection Connection, bool IsRemote, DataProviderType? LocalDataProviderType, bool EnableTranslator, Translator Translator, DBSchemaVersions SchemaVersion)
        {
            AnswerList list = new AnswerList();
            StringBuilder sbCmdText = new StringBuilder();
            string strNolock = IsRemote ? "WITH (NOLOCK) " : string.Empty;

            sbCmdText.AppendLine("SELECT LayoutAnswers.AnswerID,LayoutAnswers.Visible,LayoutAnswers.DisplayName,LayoutAnswers.StringValue,LayoutAnswers.FloatValue,LayoutAnswers.BackendName,LayoutAnswers.HelpImage,LayoutAnswers.HelpDescription,LayoutAnswers.answerorder ");
			if (SchemaVersion >= DBSchemaVersions._66)
			{
				sbCmdText.AppendLine(AddInfoLinksSelect("LayoutAnswers"));
			}
			if (HasAnswerHoverText(SchemaVersion))
            {
                sbCmdText.AppendLine(" ,LAHD.Text ");
            }
            sbCmdText.AppendLine(" FROM (LayoutQuestionsToAnswers " + strNolock);
            sbCmdText.AppendLine(" INNER JOIN LayoutAnswers " + strNolock + "ON LayoutQuestionsToAnswers.AnswerID = LayoutAnswers.AnswerID)");
            if (HasAnswerHoverText(SchemaVersion))
            {
                sbCmdText.AppendLine(" LEFT OUTER JOIN LayoutAnswersHoverData LAHD " + strNolock + " ON LayoutAnswers.AnswerID = LAHD.AnswerID ");
            }
            sbCmdText.AppendLine(" WHERE (LayoutQuestionsToAnswers.WindowSetID = @WSID AND LayoutQuestionsToAnswers.QuestionID = @QuestionID) ");
			sbCmdText.AppendLine(" ORDER BY LayoutAnswers.answerorder"); // -2804 - Order answers by canonical order.  160163 - Order was already directly linked with BackendName, and 12526 - Screw order is controlled by this canonical sort.
            using (IDbCommand Command = Connection.CreateCommand())
            {
                Command.CommandType = CommandType.Text;
                Command.CommandText = sbCmdText.ToString();
                IDbDataParameter dbPar;
                dbPar = Command.CreateParameter();
                dbPar.DbType = DbType.Int32;
                dbPar.ParameterName = "@WSID";
                dbPar.Value = WSID;
                Command.Parameters.Add(dbPar);
                dbPar = Command.CreateParameter();
                dbPar.ParameterName = "@QuestionID";
                // A Guid parameter is used when no provider is given or the provider is SQL
                // Server. Otherwise the ID goes as text: Guid.ToString() gives the 36-character
                // hyphenated form, sent in a fixed-length parameter of size 38.
                if (!LocalDataProviderType.HasValue || LocalDataProviderType.Value == DataProviderType.SqlServer)
                {
                    dbPar.DbType = DbType.Guid;
                    dbPar.Value = Question.QuestionID;
                }
                else
                {
                    dbPar.DbType = DbType.StringFixedLength;
                    dbPar.Size = 38;
                    dbPar.Value = Question.QuestionID.ToString();
                }
                Command.Parameters.Add(dbPar);

                using (IDataReader r = Command.ExecuteReader())
                {
                    while (r.Read())
                    {
                        Answer answer = new Answer();
                        answer.ID = new Guid(r["AnswerID"].ToString());
                        string displayName = r["DisplayName"].ToString();
                        answer.DisplayName = Translate(displayName, TranslationTables.LayoutAnswers, answer.ID.ToString(), "DisplayName", EnableTranslator, Translator);
                        // A NULL AnswerOrder leaves the answer's default order.
                        if (r["AnswerOrder"] != DBNull.Value) answer.Order = Convert.ToInt32(r["AnswerOrder"]);
                        if (r["HelpImage"] != DBNull.Value)
                        {
                            answer.HelpImage = ((string)r["HelpImage"]).Trim();
                            // Only a non-empty image marks the question as having help. A help
                            // description alone does not set it here.
                            if (!string.IsNullOrEmpty(answer.HelpImage)) Question.HasHelp = true;
                        }
                        if (r["HelpDescription"] != DBNull.Value) answer.HelpDescription = Translate(r["HelpDescription"].ToString(), TranslationTables.LayoutAnswers, answer.ID.ToString(), "HelpDescription", EnableTranslator, Translator).Trim();
                        object value = r["BackendName"];
                        answer.BackendName = value != DBNull.Value ? value.ToString() : displayName;
                        if (r["FloatValue"] != DBNull.Value) answer.FloatValue = (float)Convert.ToDouble(r["FloatValue"]);
						if (SchemaVersion >= DBSchemaVersions._66)
						{
							AddInfoLinks("LayoutAnswers", answer, r, TranslationTables.LayoutAnswers, answer.ID.ToString(), 
								EnableTranslator, Translator);
						}
						// A NULL StringValue stays null through Translate, so the answer keeps its
						// default.
						string strStringValue = r["StringValue"] != DBNull.Value ? r["StringValue"].ToString() : null;
                        strStringValue = Translate(strStringValue, TranslationTables.LayoutAnswers, answer.ID.ToString(), "StringValue", EnableTranslator, Translator);
                        if (strStringValue != null) answer.StringValue = strStringValue;
                        bool visible = Convert.ToBoolean(Convert.ToInt32(r["Visible"]));
                        answer.Visible = visible;
                        answer.DefaultVisible = visible;
                        if (HasAnswerHoverText(SchemaVersion) && r["Text"] != DBNull.Value) answer.HoverText = Translate(r["Text"].ToString(), TranslationTables.LayoutAnswerHoverTexts, answer.ID.ToString(), "Text", EnableTranslator, Translator);
                        list.Add(answer);
                    }
                }
            }
            return list;
        }

		//we need a method to get hidden node info in tree call level.
		private static void GetHiddenTreeInformation(
			string securityXML,
			out TreeTagList hiddenNodes,
			out HashSet<int> hiddenTreeIDs,
			out HashSet<string> hiddenTreeNames)
		{
			// All three outputs are always assigned, and they stay empty when the XML is null or
			// empty.
			hiddenNodes = new TreeTagList();
			hiddenTreeIDs = new HashSet<int>();
			// Hidden tree names compare without regard to case or culture.
			hiddenTreeNames = new HashSet<string>(StringComparer.InvariantCultureIgnoreCase);

			if (string.IsNullOrEmpty(securityXML))
				return; // securityXml empty, nothing to do...

			//we need to read the xml that have the hidden nodex configabilities
			XmlDocument xmlDoc = new XmlDocument();
			xmlDoc.LoadXml(securityXML);

			// Expected shape: root, then Configurators, then configurator nodes, then Tree and
			// TreeID. A missing Configurators node leaves everything empty.
			XmlNode configrators = xmlDoc.DocumentElement.SelectSingleNode("Configurators");
			if (configrators != null)//walk to each configuratorData note which has tree info
			{
				foreach (XmlNode configNode in configrators.ChildNodes)
				{
					// Only the first attribute of each configurator node is compared. Only
					// "ParadigmPlus" configurators contribute hidden nodes.
					if (DataAccessStatic.GetAttrValue(configNode, 0) == "ParadigmPlus")
					{
						XmlNode tree = configNode.SelectSingleNode("Tree");
						if (tree != null) //found the tree node which contains hidden tree information
						{
							XmlNode tempNode = null;
							foreach (XmlNode childNode in tree.ChildNodes)
							{
								// If several TreeTags children exist, only the last one is kept.
								if (childNode.Name == "TreeTags")
								{
									tempNode = childNode;//remember tag node
								}
								else
								{
									// Every Tree child other than TreeTags adds the value of its
									// first attribute as a hidden tree name.
									hiddenTreeNames.Add(GetAttrValue(childNode, 0));//all other are treeName nodes
								}
							}

							if (tempNode != null)//walk all the treeTags its child will be tagName nodes
							{
								foreach (XmlNode treeTag in tempNode.ChildNodes)
								{
									// Get properties for tree tags
									TreeTag thisTreeTag = new TreeTag();

									// Each tag node needs both Name and Value children.
									// SelectSingleNode returns null for a missing one.
									thisTreeTag.Name = treeTag.SelectSingleNode("Name").InnerText;
									thisTreeTag.Value = treeTag.SelectSingleNode("Value").InnerText;

									hiddenNodes.Add(thisTreeTag);
								}
							}
						}

						// TreeID children give hidden numeric tree IDs. Values that do not parse
						// as int are skipped.
						tree = configNode.SelectSingleNode("TreeID");
						if (tree != null)
						{
							foreach (XmlNode node in tree.ChildNodes)
							{
								try
								{
									if (int.TryParse(DataAccessStatic.GetAttrValue(node, 0), out int id))
									{
										hiddenTreeIDs.Add(id);
									}
								}
								catch
								{
								}
							}
						}
					}
				}
			}
		}

		//to deide if this node is hidden or not
		private static bool HideThisTagNode(TreeTagList alHiddenTags, string treeTag)
		{
			// True when any tag in the serialized treeTag equals any hidden tag on both Name and
			// Value, compared case-sensitively. An empty hidden list always gives false.
			bool match = false;
			TreeTagList loader = new TreeTagList();
			loader.LoadSerialization(treeTag);
			foreach (TreeTag ht in alHiddenTags)
			{
				foreach (TreeTag tt in loader)
				{
					if (tt.Name == ht.Name && tt.Value == ht.Value)
					{
						match = true;
						break;
					}
				}
				if (match)
					break;
			}
			return match;
		}

		// for aNetTree hide, expand, collapse nodes speed up
		private static string GetAttrValue(XmlNode node, int Count)
		{
			// Count is the index of the attribute to read. Nodes without an attribute collection,
			// such as text nodes, yield an empty string.
			XmlNamedNodeMap Atts = node.Attributes;
			if (Atts != null)
			{
				return Atts.Item(Count).Value;
			}
			else
				return "";
		}


		// recursive method to sort each child level for each node
		// aNetTree's restriction: A node's children cannot have sibling at Tree level,
		// this method will expect TreeNode is a child node, not Tree itself.
		private static void SortTreeChildren( NormalTreeNode TreeNode, TreeNodeComparer TreeNodeComparer )
		{
			// A null Children list ends the recursion. Each level is sorted before its children
			// are sorted, depth first.
			if( TreeNode.Children != null )
			{
				TreeNode.Children.Sort(TreeNodeComparer);
				foreach( NormalTreeNode o in TreeNode.Children )
					SortTreeChildren( o, TreeNodeComparer );
			}
		}

		private static void RemoveTreeNodeAndChildren( NormalTreeNode TreeNode, Dictionary<int, DataAccessStatic.TreeNodeWithParent> AllTreeNodes )
		{
			// The node is removed by ID before its subtree. Removing an ID that is not present is
			// a no-op for Dictionary.
			AllTreeNodes.Remove(TreeNode.ID);

			if( TreeNode.Children != null )
			{
				foreach( NormalTreeNode o in TreeNode.Children )
					RemoveTreeNodeAndChildren( o, AllTreeNodes );
			}
		}


        /// <summary>
        /// Sets preferred answers on all questions that have them for the window/window set or group
        /// </summary>
        /// <param name="preferences">The preferences to use</param>
        /// <param name="windowOrWindowGroup">This should only be a window or a window group.  Passing in anything else will result in nothing happening.  This is an object type so it can be called recursively</param>
        internal static void ApplyWindowAndGrillePreference(clsPreferencesList preferences, object windowOrWindowGroup, ref int WindowPrefsUsed, ref int GrillePrefsUsed, ManufacturerMeasurementTypes UserType, int GrilleQuestionGroupOrder, bool IsRemote, bool setPreferenceForStacking)
        {
            // SET up a WindowGroup check so this only gets applied to entire units.
            if (windowOrWindowGroup is AWindow)
            {
                // Only AWindow and AWindowGroup are dispatched. Any other object, including null,
                // does nothing.
                ApplyWindowAndGrillePreference(preferences, windowOrWindowGroup as AWindow, ref WindowPrefsUsed, ref GrillePrefsUsed, UserType, GrilleQuestionGroupOrder, IsRemote, setPreferenceForStacking);
            }
            else if (windowOrWindowGroup is AWindowGroup)
            {
                ApplyWindowAndGrillePreference(preferences, windowOrWindowGroup as AWindowGroup, ref WindowPrefsUsed, ref GrillePrefsUsed, UserType, GrilleQuestionGroupOrder, IsRemote, setPreferenceForStacking);
            }
        }
        /// <summary>
        /// Sets preferred answers on all questions that have them for the window/window set or group
        /// </summary>
        /// <param name="preferences">The preferences to use</param>
        /// <param name="windowGroup">The group to have preferences applied to</param>
        internal static void ApplyWindowAndGrillePreference(clsPreferencesList preferences, AWindowGroup windowGroup, ref int WindowPrefsUsed, ref int GrillePrefsUsed, ManufacturerMeasurementTypes UserType, int GrilleQuestionGroupOrder, bool IsRemote, bool setPreferenceForStacking)
        {
            // These should not have the Dimsheet dimensions overridden so the group dimensions should not be applied to the dimsheets
            clsPreferencesList dimensionPreferences = preferences.GetByHeaderName("WindowSet Dimension");

            // Group dimensions match preferences by trimmed, upper-cased display name, and only
            // visible dimensions take part.
            if (dimensionPreferences != null)
            {
                foreach (Dimension questionDim in windowGroup.Dimensions)
                {
                    foreach (clsPreferences dimPreference in dimensionPreferences)
                    {
                        if (questionDim.Visible == true && questionDim.DisplayName.Trim().ToUpper() == dimPreference.Name.Trim().ToUpper())
                        {
                            // -1323 Only save manual entries or catalog refs
                            // These are changes made by the configurator at the beginning of configuration 
                            // Always used to save now (QD::SetGhostWindowDimSheetValues() has been removed)
                            questionDim.PreferredAnswer = dimPreference.AnswerName;
                            questionDim.PreferredAnswerValue = dimPreference.AnswerValue;

                            Answer preferredAnswer;
                            string preferredStringAnswer;
                            float preferredNumericAnswer;

                            // The preferred value is stored first. The change is tracked only if
                            // it resolves to an answer.
                            if (questionDim.GetPreferredAnswer(out preferredAnswer, out preferredStringAnswer, out preferredNumericAnswer) == true)
                            {
                                switch (questionDim.QuestionType)
                                {
                                    // Manual and CatalogRef dimensions take the numeric value,
                                    // while select types take the Answer object. Other types get
                                    // neither a change nor a count.
                                    case QuestionTypes.Manual:
                                    case QuestionTypes.CatalogRef:
                                        windowGroup.TrackDimensionChange(questionDim, preferredNumericAnswer, AnsweredBy.OptionsPreference);
                                        ++WindowPrefsUsed;
                                        break;
                                    case QuestionTypes.TechSelect:
                                    case QuestionTypes.UserSelect:
                                        windowGroup.TrackDimensionChange(questionDim, preferredAnswer, AnsweredBy.OptionsPreference);
                                        ++WindowPrefsUsed;
                                        break;
                                }
                                // AnsweredBy is set whenever the preferred answer resolves, even
                                // for a type not handled in the switch.
                                questionDim.AnsweredBy = AnsweredBy.OptionsPreference;
                            }
                        }
                    }
                }
            }

            // Window preferences
            foreach (AWindowset windowSet in windowGroup.WindowSets)
            {
                // -2261 Apply Window Dimension preferences for current WindowGroup
                if (dimensionPreferences != null)
                {
                    // Each window set's dimensions are matched against the same "WindowSet
                    // Dimension" preferences as the group's.
                    foreach (Dimension questionDim in windowSet.Dimensions)
                    {
                        foreach (clsPreferences dimPreference in dimensionPreferences)
                        {
                            if (questionDim.Visible == true && questionDim.DisplayName.Trim().ToUpper() == dimPreference.Name.Trim().ToUpper())
                            {
                                // -1323 Only save manual entries or catalog refs
                                // These are changes made by the configurator at the beginning of configuration 
                                // Always used to save now (QD::SetGhostWindowDimSheetValues() has been removed)
                                questionDim.PreferredAnswer = dimPreference.AnswerName;
                                questionDim.PreferredAnswerValue = dimPreference.AnswerValue;

                                Answer preferredAnswer;
                                string preferredStringAnswer;
                                float preferredNumericAnswer;

                                if (questionDim.GetPreferredAnswer(out preferredAnswer, out preferredStringAnswer, out preferredNumericAnswer) == true)
                                {
                                    switch (questionDim.QuestionType)
                                    {
                                        case QuestionTypes.Manual:
                                        case QuestionTypes.CatalogRef:
                                            windowSet.TrackDimensionChange(questionDim, preferredNumericAnswer, AnsweredBy.OptionsPreference);
                                            ++WindowPrefsUsed;
                                            break;
                                        case QuestionTypes.TechSelect:
                                        case QuestionTypes.UserSelect:
                                            windowSet.TrackDimensionChange(questionDim, preferredAnswer, AnsweredBy.OptionsPreference);
                                            ++WindowPrefsUsed;
                                            break;
                                    }
                                    questionDim.AnsweredBy = AnsweredBy.OptionsPreference;
                                }
                            }
                        }
                    }
                }

                // Applies preferences to window
                foreach (AWindow window in windowSet.Windows)
                {
                    // DrawMe runs before the window's preferences are applied.
                    window.DrawMe();
                    ApplyWindowAndGrillePreference(preferences, window, ref WindowPrefsUsed, ref GrillePrefsUsed, UserType, GrilleQuestionGroupOrder, IsRemote, setPreferenceForStacking);
                }
            }
        }

        /// <summary>
        /// Sets preferred answers on all questions that have them for the window/window set or group
        /// </summary>
        /// <param name="preferences">The preferences to use</param>
        /// <param name="oWindow">The window to have preferences applied to</param>
        internal static void ApplyWindowAndGrillePreference(clsPreferencesList preferences, AWindow oWindow, ref int WindowPrefsUsed, ref int GrillePrefsUsed, ManufacturerMeasurementTypes UserType, int GrilleQuestionGroupOrder, bool IsRemote, bool setPreferenceForStacking)
        {
            // OK, group order are normally 0 based - except in some legacy situations - but when we apply grille preferences, there's no question
            // group 0.
            if (GrilleQuestionGroupOrder == 0)
            {
                // With order 0 the bound becomes int.MaxValue. The first pass then covers every
                // group, and the second pass, which runs between MaxValue and MaxValue, covers
                // none.
                GrilleQuestionGroupOrder = int.MaxValue;
            }
            // Apply to user customizations first - reusing the "grille wrapper" value that will pass this as DISTINCT from the
            // default ending value used for the "default" grille preference.
            ApplyPreferencesHelper(preferences, oWindow, ref WindowPrefsUsed, int.MinValue, /*Greater than*/ GrilleQuestionGroupOrder, setPreferenceForStacking);

            // Apply to grille
            ApplyGrillePreferences(preferences, oWindow, ref GrillePrefsUsed, IsRemote, UserType);

            // Apply to "default" custom question groups with question order >= the grille.
            ApplyPreferencesHelper(preferences, oWindow, ref WindowPrefsUsed, GrilleQuestionGroupOrder, /*Less than*/ int.MaxValue, setPreferenceForStacking);
        }

        /// <summary>
        /// Applies preferences to all questions between the specified `guarded` by below/above integer values.
        /// </summary>
        /// <param name="iGreaterThanValue">Exclusive lower-bound.</param>
        /// <param name="iLessThanValue">Exclusive upper-bound.</param>
        private static void ApplyPreferencesHelper(clsPreferencesList preferences, AWindow window, ref int WindowPrefsUsed, int iGreaterThanValue, int iLessThanValue, bool setPreferenceForStacking)
        {
            // An empty list with stacking enabled falls back to the quote's configurator
            // preferences. A null list stays null, and nothing is applied at this level.
            if (preferences != null && preferences.Count == 0)
            {
                // When completing an order layout the stacking window will not have preferences (since it has not been drawn)
                // In that case we want to use the preferences from the gasket so that all questions appear to be unchanged
                if (setPreferenceForStacking && window.ParentWindowset != null && window.ParentWindowset.ParentWindowGroup != null)
                {
                    clsQuotation quote = window.ParentWindowset.ParentWindowGroup.Quote;
                    if (quote != null)
                    {
                        preferences = quote.ConfiguratorPreferences;
                    }
                }
            }


            // A parent window set is required because preference groups are matched against its
            // GroupName.
            if (preferences != null && preferences.Count > 0 && window.ParentWindowset != null)
            {
                // we are only concerned with window set preferences here so I will loop through all question groups of a window
                foreach (QuestionGroup group in window.QuestionGroups)
                {
                    // Per 14.68, runtime operations needest actual groupOrder values for its calculations.
                    if (group.GroupOrder > iGreaterThanValue && group.GroupOrder < iLessThanValue)
                    {
                        // Groups are filtered by the bounds. Each question then takes the first
                        // preference whose group name and trimmed, upper-cased display name match.
                        foreach (Question question in group.Questions)
                        {
                            // 160253 - We break out completely once the group name and question name match.
                            // does not iterate the preferences if the grps don't match (no need to).
                            // Remember quotation is really usefull when we are making multiple changes
                            foreach (clsPreferences onePreference in preferences)
                            {
                                // now match an exact group name to the window set name and the questions answer name
                                if (onePreference.GroupNameMatches(window.ParentWindowset.GroupName) && question.DisplayName.Trim().ToUpper() == onePreference.Name.Trim().ToUpper())
                                {
                                    // If matches we have to call functions in order to get the correct type of question to put the answer into
                                    question.PreferredAnswer = onePreference.AnswerName;
                                    question.PreferredAnswerValue = onePreference.AnswerValue;

                                    Answer preferredAnswer;
                                    string preferredStringAnswer;
                                    float preferredNumericAnswer;

                                    // As with dimensions, AnsweredBy is set whenever the answer
                                    // resolves. CatalogRef questions take the string value here,
                                    // unlike CatalogRef dimensions, which take the number.
                                    if (question.GetPreferredAnswer(out preferredAnswer, out preferredStringAnswer, out preferredNumericAnswer) == true)
                                    {
                                        switch (question.QuestionType)
                                        {
                                            case QuestionTypes.Manual:
                                                window.TrackQuestionChange(question, preferredNumericAnswer, AnsweredBy.OptionsPreference);
                                                ++WindowPrefsUsed;
                                                break;
                                            case QuestionTypes.CatalogRef:
                                                window.TrackQuestionChange(question, preferredStringAnswer, AnsweredBy.OptionsPreference);
                                                ++WindowPrefsUsed;
                                                break;
                                            case QuestionTypes.TechSelect:
                                            case QuestionTypes.UserSelect:
                                                window.TrackQuestionChange(question, preferredAnswer, AnsweredBy.OptionsPreference);
                                                ++WindowPrefsUsed;
                                                break;
                                        }

                                        question.AnsweredBy = AnsweredBy.OptionsPreference;
                                    }
                                    // Only the first matching preference applies to a question,
                                    // and later matches are ignored.
                                    break;  // the matching preference has been handled
                                }
                            }
                        }
                    }
                        
                }
            }
            // SubUnits may have its own Question Groups - e.g. Aluminum 3666 has Relief in Storm and a Door in a Window.
            foreach (AWindow subunit in window.SubUnits)
            {
                // Sub-units are always visited, with the same bounds and with the preferences
                // possibly replaced above, even when the parent has no parent window set.
                ApplyPreferencesHelper(preferences, subunit, ref WindowPrefsUsed, iGreaterThanValue, iLessThanValue, setPreferenceForStacking);
            }
        }
        #endregion
    }
}
