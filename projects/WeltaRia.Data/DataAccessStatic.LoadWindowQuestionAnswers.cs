/*
 * Builds and runs the queries that load a window's answers and a layout question's answers, either
 * attaching each answer to its question or keeping it as a detached answer. It also reads a user's
 * security XML into hidden tree tags, tree IDs and tree names, and has recursive helpers to sort
 * tree children and to remove nodes from a lookup. The preference methods push configurator
 * preferences down the chain window group, window set, window and sub unit, counting each answer
 * applied. For a window, question groups are split around the grille question group order so that
 * grille preferences are applied between two passes.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;
using System.Drawing;
using System.Linq;
using System.Security.Policy;
using System.Text;
using System.Xml;
using TormeVex;
using TormeVex.ConfiguratorAndEditor;
using TormeVex.Preferences;
using TormeVex.Quotation;
using WeltaRia.Data;

namespace WeltaRia.Data
{
  internal partial class DataAccessStatic
  {

    #region LoadWindow queries

    /// <summary>
    /// Loads a Window's question answers from the database and appends them to the window
    /// </summary>
    /// <param name="window">The Window to load answers into</param>
    /// <param name="Connection">The database connection</param>
    /// <param name="SchemaVersion">The schema version of the database</param>
    /// <param name="EnableTranslator">Determines if the Translator should be used to translate UI values.  False bypasses this step</param>
    /// <param name="Translator">Used to translate UI values</param>
    /// <param name="RemoteMode">Whether the data access connection is remote or not</param>
    private static void LoadWindowQuestionAnswers(AWindow window, IDbConnection Connection, DBSchemaVersions SchemaVersion, bool EnableTranslator, Translator Translator, bool RemoteMode)
    {
      // Column position of the next value to read for v020+ rows; reset to zero at the start of
      // every row.
      int index;
      string sql = "SELECT ";
      // From v020 an explicit column list is selected and read by position; older schemas select
      // A.* and read each value by column name, since their column set is not fixed.
      bool isAtLeastv020Schema = SchemaVersion >= DBSchemaVersions.v020;
      if (isAtLeastv020Schema)
      {
        // The reads below consume these columns in this exact order with r.GetValue(index++), so
        // adding or moving a column here shifts every later position. The full order is these ten,
        // then the three info link columns, then leadtime, QuestionID, GroupID and, last, hover
        // text.
        sql += "A.AnswerID,A.Visible,A.DisplayName,A.StringValue,A.FloatValue,A.AnswerOrder,A.BackendName,A.HelpImage,A.HelpDescription,A.CustomReportValue";
        if (SchemaVersion >= DBSchemaVersions.v042)
        {
          // Read at the v042 block further down, right after CustomReportValue and before
          // leadtime.
          sql += ",A.InfoLinkURL,A.InfoLinkIconURL,A.InfoLinkToolTipMessage";
        }
      }
      else
      {
        sql += "A.*";
      }
      // These come after the answer columns in both schema branches; in the old branch they are
      // read by name.
      sql += ", WQTA.leadtime, Q.QuestionID, Q.GroupID ";
      // Hover text is the last selected column, so it is read after GroupID.
      if (HasAnswerHoverText(SchemaVersion))
      {
        sql += ", AHD.Text";
      }

      StringBuilder sqlBuilder = new StringBuilder();
      // The NOLOCK table hint is added only in remote mode; locally every join gets an empty
      // string here.
      String sNoLockRemote = RemoteMode ? "WITH (NOLOCK) " : string.Empty;

      sqlBuilder.AppendLine(sql);
      sqlBuilder.AppendLine("FROM ( ");
      sqlBuilder.AppendLine("    ( ");
      // Each join is wrapped in parentheses, the nested form that MS Access (Jet) requires for
      // more than one join in a FROM clause.
      sqlBuilder.AppendLine("        Answers AS A " + sNoLockRemote);
      sqlBuilder.AppendLine("        INNER JOIN WindowQuestionsToAnswers AS WQTA " + sNoLockRemote + "ON A.AnswerID = WQTA.AnswerID ");
      sqlBuilder.AppendLine("        ) INNER JOIN Questions AS q " + sNoLockRemote + "ON Q.QuestionID = WQTA.QuestionID ");
      sqlBuilder.AppendLine("    ) ");
      if (HasAnswerHoverText(SchemaVersion))
      {
        // A LEFT OUTER join keeps answers that have no hover row; for them Text comes back as
        // DBNull.
        sqlBuilder.AppendLine("LEFT OUTER JOIN AnswersHoverData AHD  " + sNoLockRemote + "ON A.AnswerID = AHD.AnswerID ");
      }
      sqlBuilder.AppendLine("WHERE WQTA.WindowID = @WindowID ");
      // Rows come grouped by group and then question, which lets the loop cache the current group
      // and question and look them up again only when the IDs change.
      sqlBuilder.AppendLine("ORDER BY Q.GroupID, Q.QuestionID, A.AnswerOrder ");

      using (IDbCommand cmd = Connection.CreateCommand())
      {
        cmd.CommandText = sqlBuilder.ToString();
        cmd.CommandType = CommandType.Text;
        IDbDataParameter pWindowID = cmd.CreateParameter();
        pWindowID.ParameterName = "@WindowID";
        pWindowID.DbType = DbType.Int32;
        pWindowID.Value = window.WID;
        cmd.Parameters.Add(pWindowID);
        // qGroup and question carry over between rows as a cache of the last lookup.
        QuestionGroup qGroup = null;
        Question question = null;
        // Holds answers whose question could not be found on the window; assigned to the window
        // only if it ends up non-empty.
        DetachedAnswerList DetachedAnswers = new DetachedAnswerList();

        using (IDataReader r = cmd.ExecuteReader())
        {
          while (r.Read())
          {
            index = 0;
            Answer answer = new Answer();
            // Building the Guid from ToString() works whether the provider returns a Guid or a
            // string.
            answer.ID = new Guid((isAtLeastv020Schema ? r.GetValue(index++) :
                r["AnswerID"]).ToString());
            // Going through Int32 accepts bit, boolean or numeric columns: 0 gives false and any
            // other number gives true.
            Boolean visible = Convert.ToBoolean(Convert.ToInt32(isAtLeastv020Schema ?
                r.GetValue(index++) : r["Visible"]));
            answer.Visible = visible;
            // DefaultVisible keeps the visibility as loaded, separate from Visible, which can
            // change later.
            answer.DefaultVisible = visible;
            // The untranslated name is kept so it can be the BackendName fallback below.
            String untranslatedDisplayName = (isAtLeastv020Schema ? r.GetValue(index++) : r["DisplayName"]).ToString();
            answer.DisplayName = Translate(untranslatedDisplayName, TranslationTables.Answers, answer.ID.ToString(), "DisplayName", EnableTranslator, Translator);
            Object o1 = isAtLeastv020Schema ? r.GetValue(index++) : r["StringValue"];
            // DBNull becomes null, and StringValue is assigned only when the translated result is
            // not null, so otherwise the Answer keeps its own default.
            String stringValue = o1 != System.DBNull.Value ? o1.ToString() : null;
            stringValue = Translate(stringValue, TranslationTables.Answers, answer.ID.ToString(), "StringValue", EnableTranslator, Translator);
            if (stringValue != null)
              answer.StringValue = stringValue;
            o1 = isAtLeastv020Schema ? r.GetValue(index++) : r["FloatValue"];
            // A null FloatValue leaves the answer's default value in place.
            if (o1 != System.DBNull.Value)
              answer.FloatValue = (float)Convert.ToDouble(o1);
            answer.Order = Convert.ToInt32(isAtLeastv020Schema ? r.GetValue(index++) :
                r["AnswerOrder"]);
            o1 = isAtLeastv020Schema ? r.GetValue(index++) : r["BackendName"];
            if (o1 != System.DBNull.Value)
            {
              // A direct cast, so the column must hold a string.
              answer.BackendName = (string)o1;
            }
            else
            {
              // With no BackendName, the untranslated display name is used, so the backend name
              // never depends on the translation language.
              answer.BackendName = untranslatedDisplayName;
            }
            o1 = isAtLeastv020Schema ? r.GetValue(index++) : r["HelpImage"];
            // Help image names are trimmed of surrounding whitespace.
            if (o1 != System.DBNull.Value)
              answer.HelpImage = ((String)o1).Trim();
            o1 = isAtLeastv020Schema ? r.GetValue(index++) : r["HelpDescription"];
            if (o1 != System.DBNull.Value)
              answer.HelpDescription = Translate(o1.ToString(), TranslationTables.Answers,
                  answer.ID.ToString(), "HelpDescription", EnableTranslator, Translator).Trim();
            // From v020 this is a plain positional read. In the old branch the bare catch swallows
            // any failure, including a missing column or a non-string value, and leaves
            // CustomReportValue unset.
            if (isAtLeastv020Schema)
            {
              o1 = r.GetValue(index++);
              if (o1 != System.DBNull.Value)
                answer.CustomReportValue = (string)o1;
            }
            else
            {
              try
              {
                o1 = r["CustomReportValue"];
                if (o1 != System.DBNull.Value)
                  answer.CustomReportValue = (string)o1;
              }
              catch
              {
                // In old version of the db, CustomReportValue may not exist
              }
            }
            // Matches the v042 columns added to the select; each of the three values is translated
            // only when it is not null.
            if (SchemaVersion >= DBSchemaVersions.v042)
            {
              o1 = r.GetValue(index++);
              if (o1 != System.DBNull.Value)
                answer.InfoLinkURL = Translate(o1.ToString(), TranslationTables.Answers, answer.ID.ToString(), "InfoLinkURL", EnableTranslator, Translator);
              o1 = r.GetValue(index++);
              if (o1 != System.DBNull.Value)
                answer.InfoLinkIconURL = Translate(o1.ToString(), TranslationTables.Answers, answer.ID.ToString(), "InfoLinkIconURL", EnableTranslator, Translator);
              o1 = r.GetValue(index++);
              if (o1 != System.DBNull.Value)
                answer.InfoLinkToolTipMessage = Translate(o1.ToString(), TranslationTables.Answers, answer.ID.ToString(), "InfoLinkToolTipMessage", EnableTranslator, Translator);
            }
            // Lead time comes from the window-question-answer link row, not from the answer
            // itself.
            answer.LeadTime = Convert.ToInt32(isAtLeastv020Schema ? r.GetValue(index++) :
                r["LeadTime"]);
            Guid questionID = new Guid((isAtLeastv020Schema ? r.GetValue(index++) :
                r["QuestionID"]).ToString());
            Guid groupID = new Guid((isAtLeastv020Schema ? r.GetValue(index++) :
                r["GroupID"]).ToString());
            // The group is looked up again only when the group ID changes, and the cached question
            // is cleared because question lookups go through the group.
            if (qGroup == null || qGroup.ID != groupID)
            {
              qGroup = window.QuestionGroups[groupID];
              question = null;
            }
            // When no group was found, question stays null and the answer becomes detached.
            if (qGroup != null)
              if (question == null || question.QuestionID != questionID)
                question = qGroup.Questions[questionID];
            if (HasAnswerHoverText(SchemaVersion))
            {
              o1 = isAtLeastv020Schema ? r.GetValue(index++) : r["Text"];
              if (o1 != System.DBNull.Value)
                answer.HoverText = Translate(o1.ToString(), TranslationTables.AnswersHoverData, answer.ID.ToString(), "Text", EnableTranslator, Translator);
            }
            // HasHelp is ORed, so a question with help stays flagged once any of its answers has
            // help.
            if (question != null)
            {
              question.Answers.Add(answer);
              question.HasHelp = question.HasHelp || answer.HasHelp;
            }
            else
            {
              // Keeps the question and group IDs with the answer so they can be matched later.
              DetachedAnswers.Add(new DetachedAnswer(answer, questionID, groupID));
            }
          }
        }
        // When every answer found its question, window.DetachedAnswers is left untouched.
        if (DetachedAnswers.Count != 0)
          window.DetachedAnswers = DetachedAnswers;
      }
    }

    #endregion


    private static AnswerList GetLayoutQuestionAnswers(int WSID, Question Question, IDbConnection Connection, bool IsRemote, DataProviderType ? LocalDataProviderType, bool EnableTranslator, Translator Translator, DBSchemaVersions SchemaVersion)
    {
      // An empty list is returned when no rows match.
      AnswerList answers = new AnswerList();
      StringBuilder sql = new StringBuilder();
      String sNoLockRemote = IsRemote ? "WITH (NOLOCK) " : string.Empty;
      // Every value in this method is read by column name, so the column order here does not
      // matter to the reader loop.
      sql.AppendLine("SELECT LayoutAnswers.AnswerID,LayoutAnswers.Visible,LayoutAnswers.DisplayName,LayoutAnswers.StringValue,LayoutAnswers.FloatValue,LayoutAnswers.BackendName,LayoutAnswers.HelpImage,LayoutAnswers.HelpDescription,LayoutAnswers.answerorder ");
      if (SchemaVersion >= DBSchemaVersions.v066)
      {
        // The info link columns are added only from v066, the same check that guards AddInfoLinks
        // in the reader loop.
        sql.AppendLine(AddInfoLinksSelect("LayoutAnswers"));
      }
      if (HasAnswerHoverText(SchemaVersion))
      {
        sql.AppendLine(" ,LAHD.Text ");
      }
      // The join is again parenthesized in the Jet-compatible form.
      sql.AppendLine(" FROM (LayoutQuestionsToAnswers " + sNoLockRemote);
      sql.AppendLine(" INNER JOIN LayoutAnswers " + sNoLockRemote + "ON LayoutQuestionsToAnswers.AnswerID = LayoutAnswers.AnswerID)");
      if (HasAnswerHoverText(SchemaVersion))
      {
        sql.AppendLine(" LEFT OUTER JOIN LayoutAnswersHoverData LAHD " + sNoLockRemote + " ON LayoutAnswers.AnswerID = LAHD.AnswerID ");
      }
      // Filters on both window set and question, so one query runs for each question that is
      // loaded.
      sql.AppendLine(" WHERE (LayoutQuestionsToAnswers.WindowSetID = @WSID AND LayoutQuestionsToAnswers.QuestionID = @QuestionID) ");
      sql.AppendLine(" ORDER BY LayoutAnswers.answerorder");
      using (IDbCommand cmd = Connection.CreateCommand())
      {
        cmd.CommandType = CommandType.Text;
        cmd.CommandText = sql.ToString();
        IDbDataParameter paramWSID = cmd.CreateParameter();
        paramWSID.DbType = DbType.Int32;
        paramWSID.ParameterName = "@WSID";
        paramWSID.Value = WSID;
        cmd.Parameters.Add(paramWSID);
        IDbDataParameter paramQuestionID = cmd.CreateParameter();
        paramQuestionID.ParameterName = "@QuestionID";
        // A missing provider type is treated as MS Access, and the Guid is bound directly.
        // Otherwise the ID is bound as fixed-length text; size 38 covers the 36-character string
        // that Guid.ToString() produces.
        if (!LocalDataProviderType.HasValue || LocalDataProviderType.Value == DataProviderType.MSAccess)
        {      // override for Jet
          paramQuestionID.DbType = DbType.Guid;
          paramQuestionID.Value = Question.QuestionID;
        }
        else
        { // for SqlServer, pass as a string
          paramQuestionID.DbType = DbType.StringFixedLength;
          paramQuestionID.Size = 38;
          paramQuestionID.Value = Question.QuestionID.ToString();
        }
        cmd.Parameters.Add(paramQuestionID);
        using (IDataReader r = cmd.ExecuteReader())
        {
          while (r.Read())
          {
            Answer a = new Answer();
            a.ID = new Guid(r["AnswerID"].ToString());
            String untranslatedDisplayName = r["DisplayName"].ToString();
            a.DisplayName = Translate(untranslatedDisplayName, TranslationTables.LayoutAnswers, a.ID.ToString(), "DisplayName", EnableTranslator, Translator);
            // Unlike the window answer query, a null AnswerOrder is allowed here and leaves the
            // default order.
            if (r["AnswerOrder"] != System.DBNull.Value)
              a.Order = Convert.ToInt32(r["AnswerOrder"]);
            if (r["HelpImage"] != System.DBNull.Value)
            {
              a.HelpImage = ((String)r["HelpImage"]).Trim();
              // Only a non-empty trimmed help image marks the question as having help here; a help
              // description alone does not set HasHelp.
              if (String.IsNullOrEmpty(a.HelpImage) == false)
              {
                Question.HasHelp = true;
              }
            }
            if (r["HelpDescription"] != System.DBNull.Value)
              a.HelpDescription = Translate(r["HelpDescription"].ToString(), TranslationTables.LayoutAnswers,
                a.ID.ToString(), "HelpDescription", EnableTranslator, Translator).Trim();
            Object backendName = r["BackendName"];
            // The same untranslated display name fallback as for window answers.
            a.BackendName = backendName != System.DBNull.Value ? backendName.ToString() : untranslatedDisplayName;
            if (r["FloatValue"] != System.DBNull.Value)
              a.FloatValue = (float)Convert.ToDouble(r["FloatValue"]);
            if (SchemaVersion >= DBSchemaVersions.v066)
            {
              AddInfoLinks("LayoutAnswers", a, r, TranslationTables.LayoutAnswers, a.ID.ToString(), EnableTranslator, Translator);
            }
            String stringValue = r["StringValue"] != System.DBNull.Value ? r["StringValue"].ToString() : null;
            stringValue = Translate(stringValue, TranslationTables.LayoutAnswers, a.ID.ToString(), "StringValue", EnableTranslator, Translator);
            if (stringValue != null)
              a.StringValue = stringValue;
            // Visible is not checked for DBNull before conversion.
            Boolean visible = Convert.ToBoolean(Convert.ToInt32(r["Visible"]));
            a.Visible = visible;
            a.DefaultVisible = visible;
            if (HasAnswerHoverText(SchemaVersion))
            {
              if (r["Text"] != System.DBNull.Value)
                a.HoverText = Translate(r["Text"].ToString(), TranslationTables.LayoutAnswersHoverData,
                  a.ID.ToString(), "Text", EnableTranslator, Translator);
            }
            // Answers are added in the answerorder sequence that the SQL returns.
            answers.Add(a);
          }
        }
      }
      return answers;
    }

    #region SelectTreeNodes

    // This method takes in the xml for a user's security settings to look for any hidden Tree Nodes
    // The method returns the hidden nodes/tags, tree IDs and tree names through its out parameters
    private static void GetHiddenTreeInformation(string securityXML, out TreeTagList hiddenNodes, out HashSet<int> hiddenTreeIDs, out HashSet<string> hiddenTreeNames)
    {
      // All three outputs are always assigned, so a null or empty XML string yields empty
      // collections.
      hiddenNodes = new TreeTagList();
      hiddenTreeIDs = new HashSet<int>();
      // Hidden tree names match in any letter case; tree IDs and tags do not use this comparer.
      hiddenTreeNames = new HashSet<string>(StringComparer.InvariantCultureIgnoreCase);
      if (!string.IsNullOrEmpty(securityXML))
      {
        XmlDocument doc = new XmlDocument();
        // LoadXml throws on malformed XML, and nothing here catches it.
        doc.LoadXml(securityXML);
        // Only a Configurators element directly under the root is searched.
        XmlNode xOverridesNode = doc.DocumentElement.SelectSingleNode("Configurators");
        if (xOverridesNode != null)
        {
          foreach (XmlNode configurator in xOverridesNode.ChildNodes)
          {
            // Only a configurator whose first attribute exactly equals this literal is read; all
            // others are ignored.
            if (DataAccessStatic.GetAttrValue(configurator, 0) == "ParadigmPlus")
            {
              XmlNode xTreeNode = configurator.SelectSingleNode("Tree");
              if (xTreeNode != null)
              {
                XmlNode xTreeTagNode = null;
                // The TreeTags child holds tag pairs, and every other child adds its first
                // attribute as a hidden tree name. If there are several TreeTags children, only
                // the last one is used.
                foreach (XmlNode xChildNode in xTreeNode.ChildNodes)
                {
                  if (xChildNode.Name == "TreeTags")
                  {
                    xTreeTagNode = xChildNode;
                  }
                  else
                  {
                    hiddenTreeNames.Add(GetAttrValue(xChildNode, 0));
                  }

                }
                if (xTreeTagNode != null && xTreeTagNode.ChildNodes != null)
                {
                  foreach (XmlNode xTreeTagValueNode in xTreeTagNode.ChildNodes)
                  {
                    TreeTag tag = new TreeTag();
                    // Each tag node needs Name and Value children. If one is missing,
                    // SelectSingleNode returns null and reading InnerText throws.
                    tag.Name = xTreeTagValueNode.SelectSingleNode("Name").InnerText;
                    tag.Value = xTreeTagValueNode.SelectSingleNode("Value").InnerText;
                    hiddenNodes.Add(tag);
                  }
                }
              }

              // The same variable is reused for the TreeID section, which is read even when there
              // is no Tree element.
              xTreeNode = configurator.SelectSingleNode("TreeID");
              if (xTreeNode != null)
              {
                foreach (XmlNode xIDNode in xTreeNode.ChildNodes)
                {
                  try
                  {
                    int id;
                    // Non-numeric IDs are skipped. The catch also absorbs a node with no attribute
                    // at position 0, whose missing attribute makes GetAttrValue throw; the HashSet
                    // drops duplicate IDs.
                    if (int.TryParse(GetAttrValue(xIDNode, 0), out id))
                    {
                      hiddenTreeIDs.Add(id);
                    }
                  }
                  catch
                  { }
                }
              }
            }
          }
        }
      }
    }

    // This method returns true if treeTag has one or more name/value tags that match a "hidden" tag
    private static bool HideThisTagNode(TreeTagList alHiddenTags, string treeTag)
    {
      // Names and values must both match exactly, including case. For example, with hidden tag
      // Color=Red, a node whose tags deserialize to Size=Large and Color=Red returns true; an
      // empty hidden list always gives false.
      bool bHideNode = false;
      TreeTagList newTagList = new TreeTagList();
      newTagList.LoadSerialization(treeTag);
      foreach (TreeTag hiddenTag in alHiddenTags)
      {
        foreach (TreeTag tagNode in newTagList)
        {
          if (tagNode.Name == hiddenTag.Name && tagNode.Value == hiddenTag.Value)
          {
            bHideNode = true;
            // Stops at the first match; the outer break below then ends the outer loop as well.
            break;
          }
        }
        if (bHideNode)
        {
          break;
        }
      }
      return bHideNode;
    }

    /// <summary>
    /// Returns the value of the given node in the XmlNode as a string.  This method is used to work
    /// around the problems that XSD.exe has with serializing 'default' values on XML documents serialized
    /// in a previous version.
    /// </summary>
    /// <param name="node">XmlNode representing the node to get the attribute on</param>
    /// <param name="Count">The Attribute Count that should be returned</param>
    /// <returns></returns>
    private static string GetAttrValue(XmlNode node, int Count)
    {
      // Non-element nodes such as text nodes have null Attributes and yield an empty string. A
      // Count past the last attribute makes Item return null, and reading Value then throws.
      XmlNamedNodeMap nodeAttributes = node.Attributes;
      if (nodeAttributes != null)
        return nodeAttributes.Item(Count).Value;
      else
        return "";
    }

    /// <summary>
    /// Sorts each level with the comparer, then recurses depth first into every child; a node with
    /// null Children ends that branch.
    /// </summary>
    private static void SortTreeChildren(NormalTreeNode TreeNode, TreeNodeComparer TreeNodeComparer)
    {
      if (TreeNode.Children != null)
      {
        TreeNode.Children.Sort(TreeNodeComparer);
        foreach (NormalTreeNode thisNode in TreeNode.Children)
        {
          SortTreeChildren(thisNode, TreeNodeComparer);
        }
      }
    }

    // This method removes a node and it's children from AllTreeNodes dictionary
    private static void RemoveTreeNodeAndChildren(NormalTreeNode TreeNode, Dictionary<int, TreeNodeWithParent> AllTreeNodes)
    {
      // Dictionary.Remove ignores IDs that are not present. The walk follows the node's own
      // Children, not the dictionary, so descendants are removed even if the parent's ID was
      // already gone.
      AllTreeNodes.Remove(TreeNode.ID);
      if (TreeNode.Children != null)
      {
        foreach (NormalTreeNode thisNode in TreeNode.Children)
        {
          RemoveTreeNodeAndChildren(thisNode, AllTreeNodes);
        }
      }
    }
    #endregion // SelectTreeNodes //

    #region Validation methods

    /// <summary>
    /// Dispatches to the typed overload; any other object type is silently ignored.
    /// </summary>
    internal static void ApplyWindowAndGrillePreference(clsPreferencesList preferences, object windowOrWindowGroup, ref int WindowPrefsUsed, ref int GrillePrefsUsed, ManufacturerMeasurementTypes UserType, int GrilleQuestionGroupOrder, bool IsRemote, bool setPreferenceForStacking)
    {
      if (windowOrWindowGroup is AWindow)
      {
        DataAccessStatic.ApplyWindowAndGrillePreference(preferences, (AWindow)windowOrWindowGroup, ref WindowPrefsUsed, ref GrillePrefsUsed, UserType, GrilleQuestionGroupOrder, IsRemote, setPreferenceForStacking);
      }
      else if (windowOrWindowGroup is AWindowGroup)
      {
        DataAccessStatic.ApplyWindowAndGrillePreference(preferences, (AWindowGroup)windowOrWindowGroup, ref WindowPrefsUsed, ref GrillePrefsUsed, UserType, GrilleQuestionGroupOrder, IsRemote, setPreferenceForStacking);
      }
    }

    internal static void ApplyWindowAndGrillePreference(clsPreferencesList preferences, AWindowGroup windowGroup, ref int WindowPrefsUsed, ref int GrillePrefsUsed, ManufacturerMeasurementTypes UserType, int GrilleQuestionGroupOrder, bool IsRemote, bool setPreferenceForStacking)
    {
      // Window group and window set dimensions take preferences only from this header.
      clsPreferencesList dimPrefList = preferences.GetByHeaderName("WindowSet Dimension");
      if (dimPrefList != null)
      {
        foreach (Dimension d in windowGroup.Dimensions)
        {
          foreach (clsPreferences p in dimPrefList)
          {
            // Only visible dimensions match, on trimmed, upper-cased names. There is no break
            // after a match, so if several preferences share a name, each is applied in turn and
            // counted.
            if (d.Visible && d.DisplayName.Trim().ToUpper() == p.Name.Trim().ToUpper())
            {
              // the routines below mirror the routines in aWindow TrackQuestionChange and DoChangeQuestion
              // without the cost of having to do that stuff for *every* window added.
              d.PreferredAnswer = p.AnswerName;
              d.PreferredAnswerValue = p.AnswerValue;
              Answer prefAnswer;
              String sValue;
              float fValue;
              if (d.GetPreferredAnswer(out prefAnswer, out sValue, out fValue))
              {
                switch (d.QuestionType)
                {
                  case QuestionTypes.PickList:
                    windowGroup.TrackDimensionChange(d, prefAnswer, AnsweredBy.ConfigPreferences);
                    // The counter rises only for the three handled question types, but AnsweredBy
                    // is set below whatever the type.
                    WindowPrefsUsed++;
                    break;
                  case QuestionTypes.Numeric:
                    windowGroup.TrackDimensionChange(d, fValue, AnsweredBy.ConfigPreferences);
                    WindowPrefsUsed++;
                    break;
                  case QuestionTypes.Alphanumeric:
                    windowGroup.TrackDimensionChange(d, sValue, AnsweredBy.ConfigPreferences);
                    WindowPrefsUsed++;
                    break;
                }
                d.AnsweredBy = AnsweredBy.ConfigPreferences;
              }
            }
          }
        }
      }
      // Each window set gets the same dimension matching, after which each of its windows is drawn
      // and then given its own window and grille preferences.
      foreach (AWindowset wst in windowGroup.WindowSets)
      {
        if (dimPrefList != null)
        {
          foreach (Dimension d in wst.Dimensions)
          {
            foreach (clsPreferences p in dimPrefList)
            {
              if (d.Visible && d.DisplayName.Trim().ToUpper() == p.Name.Trim().ToUpper())
              {
                // the routines below mirror the routines in aWindow TrackQuestionChange and DoChangeQuestion
                // without the cost of having to do that stuff for *every* window added.
                d.PreferredAnswer = p.AnswerName;
                d.PreferredAnswerValue = p.AnswerValue;
                Answer prefAnswer;
                String sValue;
                float fValue;
                if (d.GetPreferredAnswer(out prefAnswer, out sValue, out fValue))
                {
                  switch (d.QuestionType)
                  {
                    case QuestionTypes.PickList:
                      wst.TrackDimensionChange(d, prefAnswer, AnsweredBy.ConfigPreferences);
                      WindowPrefsUsed++;
                      break;
                    case QuestionTypes.Numeric:
                      wst.TrackDimensionChange(d, fValue, AnsweredBy.ConfigPreferences);
                      WindowPrefsUsed++;
                      break;
                    case QuestionTypes.Alphanumeric:
                      wst.TrackDimensionChange(d, sValue, AnsweredBy.ConfigPreferences);
                      WindowPrefsUsed++;
                      break;
                  }
                  d.AnsweredBy = AnsweredBy.ConfigPreferences;
                }
              }
            }
          }
        }
        foreach (AWindow w in wst.Windows)
        {
          w.DrawMe();
          ApplyWindowAndGrillePreference(preferences, w, ref WindowPrefsUsed, ref GrillePrefsUsed, UserType, GrilleQuestionGroupOrder, IsRemote, setPreferenceForStacking);
        }
      }
    }

    internal static void ApplyWindowAndGrillePreference(clsPreferencesList preferences, AWindow oWindow, ref int WindowPrefsUsed, ref int GrillePrefsUsed, ManufacturerMeasurementTypes UserType, int GrilleQuestionGroupOrder, bool IsRemote, bool setPreferenceForStacking)
    {
      // Zero means no grille split. Example: with order 5, the first pass covers groups 1 to 4
      // (strictly between Int32.MinValue and 5), grille preferences follow, and the second pass
      // covers groups above 5. The group ordered exactly 5 is left to the grille step. With 0
      // turned into Int32.MaxValue, the first pass covers every group and the second range is
      // empty.
      if (GrilleQuestionGroupOrder == 0)
        GrilleQuestionGroupOrder = Int32.MaxValue;
      // first block of window preferences
      ApplyPreferencesHelper(preferences, oWindow, ref WindowPrefsUsed, Int32.MinValue, GrilleQuestionGroupOrder, setPreferenceForStacking);
      ApplyGrillePreferences(preferences, oWindow, ref GrillePrefsUsed, IsRemote, UserType);
      // second block of window preferences
      ApplyPreferencesHelper(preferences, oWindow, ref WindowPrefsUsed, GrilleQuestionGroupOrder, Int32.MaxValue, setPreferenceForStacking);
    }

    private static void ApplyPreferencesHelper(clsPreferencesList preferences, AWindow window, ref int WindowPrefsUsed, int iGreaterThanValue, int iLessThanValue, bool setPreferenceForStacking)
    {
      // Only an empty, non-null list falls back to the quote's configurator preferences, and only
      // when stacking is requested and the window has a parent group; a null list gets no
      // fallback.
      if (preferences != null && preferences.Count == 0)
        if (setPreferenceForStacking)
        {
          if (window.ParentWindowset != null && window.ParentWindowset.ParentWindowGroup != null)
          {
            clsQuotation quotation = window.ParentWindowset.ParentWindowGroup.Quote;
            if (quotation != null)
            {
              preferences = quotation.ConfiguratorPreferences;
            }
          }
        }
      // A parent window set is required because group name matching uses its GroupName.
      if (preferences != null && preferences.Count > 0 && window.ParentWindowset != null)
      {
        Answer prefAnswer;
        String sValue;
        float fValue;
        foreach (QuestionGroup g in window.QuestionGroups)
        {
          // Both bounds are exclusive, which is why the group at the grille order is skipped by
          // both passes.
          if (g.GroupOrder > iGreaterThanValue && g.GroupOrder < iLessThanValue)
          {
            foreach (Question q in g.Questions)
            {
              foreach (clsPreferences p in preferences)
              {
                // Preferences are tried in list order. The first one whose preferred answer
                // resolves is applied and the break at the end moves on to the next question; one
                // that fails to resolve does not stop the search.
                if (p.GroupNameMatches(window.ParentWindowset.GroupName) && q.DisplayName.Trim().ToUpper() == p.Name.Trim().ToUpper())
                {
                  // the routines below mirror the routines in aWindow TrackQuestionChange and DoChangeQuestion
                  // without the cost of having to do that stuff for *every* window added.
                  q.PreferredAnswer = p.AnswerName;
                  q.PreferredAnswerValue = p.AnswerValue;
                  if (q.GetPreferredAnswer(out prefAnswer, out sValue, out fValue))
                  {
                    switch (q.QuestionType)
                    {
                      case QuestionTypes.Numeric:
                        window.TrackQuestionChange(q, fValue, AnsweredBy.ConfigPreferences);
                        WindowPrefsUsed++; break;
                      case QuestionTypes.Alphanumeric:
                        window.TrackQuestionChange(q, sValue, AnsweredBy.ConfigPreferences);
                        WindowPrefsUsed++; break;
                      case QuestionTypes.PickList:
                        window.TrackQuestionChange(q, prefAnswer, AnsweredBy.ConfigPreferences);
                        WindowPrefsUsed++; break;
                    }
                    // AnsweredBy is set even for a question type outside the three cases, without
                    // adding to the count.
                    q.AnsweredBy = AnsweredBy.ConfigPreferences;
                    break;
                  }
                }
              }
            }
          }
        }
      }
      // Sub units go through the same pass with the same group range and the same preference list,
      // including the quote fallback list, even when no preferences applied to the window itself.
      foreach (ASubUnit subUnit in window.SubUnits)
      {
        ApplyPreferencesHelper(preferences, subUnit, ref WindowPrefsUsed, iGreaterThanValue,
          iLessThanValue, setPreferenceForStacking);
      }
    }

    #endregion


  }
}
