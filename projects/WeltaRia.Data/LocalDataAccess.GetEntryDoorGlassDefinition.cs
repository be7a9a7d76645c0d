/*
 * Resolves entry door glass definitions from the brand database by building SQL text and reading
 * results, with per-instance dictionaries so repeated lookups skip the database. A single-window
 * lookup matches the window's visible main-glass answers against a definition's answer links,
 * while the answer-list lookup runs one batched query and then two batched loaders that fill in
 * question/answer pairs and images. The remaining members pass the connection, provider type,
 * schema version and cache objects to DataAccessStatic for slab definitions, glass offset groups
 * and nomenclature data. The nomenclature members that keep state do so under m_oLocker, holding
 * one version's mapping rules, one nomenclature version ID and lazily built lists.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.SqlServerCe;
using System.Text;
using System.Xml.Serialization;

using TormeVex;
using TormeVex.NameValue;
using ZALDETIA.LocalDataAccess;
using EPPlusSchemaVersionNumber = WeltaRia.DBSchemaVersions;

namespace WeltaRia.Data {
  /// <summary>
  /// DataAccess class for handling local files
  /// </summary>
  public partial class LocalDataAccess : IAppDataAccess {
    /// <summary>
    /// Finds the one glass definition whose answer links match the window's current main-glass
    /// answers exactly, and caches the result, including a null "no match", under a key built from
    /// those answers and the window's entry door group.
    /// </summary>
    public EntryDoorGlassDefinition GetEntryDoorGlassDefinition(object windowObj) {
      if (windowObj == null || (int)m_eCurrentSchemaVersion < 39)
        return null;
      // Any object that is not an AWindow makes this cast throw InvalidCastException.
      AWindow window = (AWindow)windowObj;

      // The set removes duplicate question IDs, so its Count is the number of distinct main-glass
      // questions the window should show.
      HashSet<Guid> questionIDs = new HashSet<Guid>();
      foreach (Question question in GetEntryDoorQuestions(windowObj, EntryDoorQuestionCategories.MainGlass))
        questionIDs.Add(question.QuestionID);

      // Questions are collected in the window's own group order, and only visible ones count, so
      // this order also sets the cache key and the join order below.
      List<Question> mainGlassQuestions = new List<Question>(questionIDs.Count);
      foreach (QuestionGroup group in window.QuestionGroups)
        foreach (Question question in group.Questions)
          if (questionIDs.Contains(question.QuestionID) && question.Visible)
            mainGlassQuestions.Add(question);

      // If any main-glass question is hidden or absent from the window, the counts differ and null
      // is returned without caching. Example: 3 IDs with one hidden gives 2 ≠ 3, so null.
      if (questionIDs.Count != mainGlassQuestions.Count)
        return null;

      // The key joins each answer's ID, or the typed string value when there is no answer, then
      // the group ID. Example: answers A and B in group 5 give "A" + "B" + "5" in guid text form.
      string sKey = string.Empty;
      foreach (Question question in mainGlassQuestions)
        sKey += ((question.CurrentAnswer != null) ? question.CurrentAnswer.ID.ToString() : question.CurrentStringValue);
      sKey += window.EntryDoorGroupID.ToString();

      EntryDoorGlassDefinition definition = null;
      // Only a cache miss queries the database; a cached null is returned as is.
      if (!m_dicEntryDoorGlassDefinitions.TryGetValue(sKey, out definition)) {

        // SQL Server style syntax takes TOP 1 after SELECT, while MySQL takes LIMIT 1 at the end
        // of the statement.
        bool isMySQL = (m_ProviderType == DataProviderType.MySQL);
        StringBuilder sbCommand = new StringBuilder();

        sbCommand.Append("SELECT ");
        if (!isMySQL)
          sbCommand.Append("TOP 1 ");
        sbCommand.Append("D.ID, D.Name");
        // The GlassObject column is read only from schema v2_17_4 on, and the reader below uses
        // the same check.
        if (m_eCurrentSchemaVersion >= EPPlusSchemaVersionNumber.v2_17_4)
          sbCommand.Append(",D.GlassObject");
        sbCommand.AppendLine();
        sbCommand.Append("FROM ");

        // Opens Count - 1 brackets so the joins nest. With 3 questions: "((D JOIN DTA0) JOIN DTA1)
        // JOIN DTA2", where every join but the last closes one bracket.
        for (int i = 0; i < (mainGlassQuestions.Count - 1); i++)
          sbCommand.Append("(");
        sbCommand.Append("EntryDoorGlassDefinitions D ");

        if (mainGlassQuestions.Count > 0) {
          int index = 0;
          foreach (Question question in mainGlassQuestions) {
            // Each question gets its own alias of the link table (DTA0, DTA1, ...), so each join
            // requires a separate matching link row.
            string table = "DTA" + index.ToString();
            string sQuestionID = DBFactory.GetGuidSyntax(m_ProviderType, question.QuestionID);
            // A question with no chosen answer is matched against Guid.Empty as its answer ID.
            string sAnswerID = DBFactory.GetGuidSyntax(m_ProviderType, (question.CurrentAnswer != null) ? question.CurrentAnswer.ID : Guid.Empty);
            sbCommand.Append(string.Format("INNER JOIN EntryDoorGlassDefinitionToAnswer {0} ON (D.ID = {0}.GlassDefinitionID ", table));
            sbCommand.Append(string.Format("AND {0}.QuestionID = {1} AND {0}.AnswerID = {2})", table, sQuestionID, sAnswerID));
            if (index < (mainGlassQuestions.Count - 1))
              sbCommand.Append(')');
            sbCommand.AppendLine();
            index++;
          }
        }

        sbCommand.Append("WHERE ");
        // The group filter applies only from schema v2_8 on. On older schemas WHERE is followed
        // directly by the count test.
        if (m_eCurrentSchemaVersion >= EPPlusSchemaVersionNumber.v2_8)
          sbCommand.AppendLine("D.GroupID = " + window.EntryDoorGroupID.ToString() + " AND ");

        // The joins prove the definition has every required question/answer link, and this count
        // rules out extra links, so the link set must equal the window's set. Example: 2 questions
        // and a definition with 3 links is rejected. With 0 questions, only definitions with no
        // links match.
        sbCommand.AppendLine("(SELECT COUNT(*) FROM EntryDoorGlassDefinitionToAnswer WHERE GlassDefinitionID = D.ID) = " + mainGlassQuestions.Count.ToString());
        if (isMySQL) 
          sbCommand.Append("LIMIT 1 ");

        using (IDbCommand oCommand = pplusConn.CreateCommand()) {
          oCommand.CommandText = sbCommand.ToString();
          using (IDataReader oReader = oCommand.ExecuteReader()) {
            if (oReader.Read()) {
              definition = new EntryDoorGlassDefinition();
              // The ID and Name values are read through their string forms; a non-numeric ID would
              // make int.Parse throw.
              definition.ID = int.Parse(oReader["ID"].ToString());
              definition.Name = oReader["Name"].ToString();
              // From v2_17_4 on, a database NULL in GlassObject becomes false, and any other value
              // must parse as a boolean.
              if (m_eCurrentSchemaVersion >= EPPlusSchemaVersionNumber.v2_17_4)
                if (oReader["GlassObject"] != System.DBNull.Value)
                  definition.GlassObject = bool.Parse(oReader["GlassObject"].ToString());
                else
                  definition.GlassObject = false;
            }
          }
        }
        // Question/answer pairs and images are loaded only for a found definition, each with its
        // own query.
        if (definition != null) {
          LoadEntryDoorGlassDefinitionQuestionsAnswers(definition);
          LoadEntryDoorGlassDefinitionImages(definition);
        }
        // A null result is stored too, so a window with no matching definition does not re-run the
        // query for the same key.
        m_dicEntryDoorGlassDefinitions.Add(sKey, definition);
      }
      return definition;
    }

    /// <summary>
    /// Forwards with group ID 0.
    /// </summary>
    [ObsoleteAttribute("This function does not support entry door groups. Switch to using the GetEntryDoorGlassDefinitions overload that takes in the unit's entry door group ID value.", false)]
    public EntryDoorGlassDefinitionList GetEntryDoorGlassDefinitions(Guid QuestionID, List<Guid> AnswerIDs) {
      return GetEntryDoorGlassDefinitions(QuestionID, AnswerIDs, 0);
    }

    /// <summary>
    /// Returns every definition linked to any of the given answers of one question within a group.
    /// The cache has two levels: question plus group, then answer ID to its list. Returns null for
    /// an empty question ID, a null list, or a schema older than v2_4.
    /// </summary>
    public EntryDoorGlassDefinitionList GetEntryDoorGlassDefinitions(Guid QuestionID, List<Guid> AnswerIDs, int GroupID) {
      if (Guid.Empty.Equals(QuestionID) || AnswerIDs == null || m_eCurrentSchemaVersion < EPPlusSchemaVersionNumber.v2_4)
        return null;

      // Example: question Q and group 3 give key "Q-guid-text" + "3".
      string sCacheKey = QuestionID.ToString() + GroupID.ToString();
      if (!m_dicMainGlassAnswersToEntryDoorGlassDefinitions.ContainsKey(sCacheKey))
        m_dicMainGlassAnswersToEntryDoorGlassDefinitions.Add(sCacheKey, new Dictionary<Guid, List<EntryDoorGlassDefinition>>());

      HashSet<Guid> toLoad = new HashSet<Guid>();
      Dictionary<Guid, List<EntryDoorGlassDefinition>> cache = m_dicMainGlassAnswersToEntryDoorGlassDefinitions[sCacheKey];
      EntryDoorGlassDefinitionList ret = new EntryDoorGlassDefinitionList();
      foreach (Guid answerID in AnswerIDs) {
        // A placeholder list is stored before loading, so a repeated answer ID later in AnswerIDs
        // is not queried twice. That repeat adds the placeholder's current contents, which are
        // still empty, so its definitions appear in the result only once.
        if (!cache.ContainsKey(answerID)) {
          toLoad.Add(answerID);
          cache.Add(answerID, new List<EntryDoorGlassDefinition>());
        }
        else {
          // Cached definition objects are returned as shared instances, not copies.
          foreach (var definition in cache[answerID])
            ret.Add(definition);
        }
      }

      // load remaining
      if (toLoad.Count > 0) {
        Dictionary<Guid, List<EntryDoorGlassDefinition>> uncached;
        try {
          // Every ID in toLoad has a placeholder at this point, which the loop below relies on.
          uncached = GetEntryDoorGlassDefinitionsUncached(QuestionID, toLoad, GroupID);
        }
        catch {
          // The empty placeholders are taken back, so a later call queries these answers again.
          foreach (Guid answerID in toLoad)
            cache.Remove(answerID);
          // A bare throw rethrows the original exception with its stack trace intact.
          throw;
        }
        // Answers with no database rows keep their empty placeholder, so later calls treat them as
        // cached and do not query again.
        foreach (KeyValuePair<Guid, List<EntryDoorGlassDefinition>> keyValue in uncached) {
          foreach (EntryDoorGlassDefinition definition in keyValue.Value) {
            // The query's IN list contains only IDs from toLoad, so every returned key already has
            // a placeholder to add to.
            cache[keyValue.Key].Add(definition);
            ret.Add(definition);
          }
        }
      }
      return ret;
    }

    /// <summary>
    /// Runs one query for one question, a set of answers and a group, and groups the resulting
    /// definitions by answer ID. Callers must pass at least one answer, since an empty set would
    /// produce "IN ()".
    /// </summary>
    private Dictionary<Guid, List<EntryDoorGlassDefinition>> GetEntryDoorGlassDefinitionsUncached(Guid QuestionID, IEnumerable<Guid> AnswerIDs, int GroupID) {
      Dictionary<Guid, List<EntryDoorGlassDefinition>> ret = new Dictionary<Guid, List<EntryDoorGlassDefinition>>();

      StringBuilder sbCommand = new StringBuilder();
      // The query selects all definition columns, but only ID, Name and AnswerID are read below.
      sbCommand.AppendLine("SELECT GDTA.AnswerID, GD.* ");
      sbCommand.AppendLine("FROM   EntryDoorGlassDefinitionToAnswer GDTA ");
      sbCommand.AppendLine("       INNER JOIN EntryDoorGlassDefinitions GD ON GDTA.GlassDefinitionID = GD.ID ");
      sbCommand.Append("WHERE  GDTA.QuestionID = ").AppendLine(DBFactory.GetGuidSyntax(m_ProviderType, QuestionID));
      if (m_eCurrentSchemaVersion >= EPPlusSchemaVersionNumber.v2_8)
        sbCommand.AppendLine("       AND GD.GroupID = " + GroupID.ToString());
      sbCommand.AppendLine("       AND GDTA.AnswerID IN (");

      // Writes a comma before every answer except the first. Example: "a, b, c".
      bool isFirst = true;
      foreach (Guid answerID in AnswerIDs) {
        if (!isFirst)
          sbCommand.Append(", ");
        sbCommand.Append(DBFactory.GetGuidSyntax(m_ProviderType, answerID));
        isFirst = false;
      }

      sbCommand.AppendLine(")");
      using (DbCommand dbCmd = DBFactory.GetCommand(m_ProviderType, sbCommand.ToString(), pplusConn)) {
        using (DbDataReader sqlReader = dbCmd.ExecuteReader()) {
          while (sqlReader.Read()) {
            // Each row builds a new object, so a definition linked to two answers becomes two
            // separate instances. The batched loaders below handle this by grouping work by ID.
            var definition = new EntryDoorGlassDefinition();
            definition.ID = int.Parse(sqlReader["ID"].ToString());
            definition.Name = sqlReader["Name"].ToString();
            // AnswerID is converted through its string form, so it must be guid text the Guid
            // constructor accepts.
            Guid answerID = new Guid(sqlReader["AnswerID"].ToString());
            if (!ret.ContainsKey(answerID)) {
              ret.Add(answerID, new List<EntryDoorGlassDefinition>());
            }
            ret[answerID].Add(definition);
          }
        }
      }

      // Both loaders run after the reader is disposed and use one extra query each for the whole
      // result.
      LoadEntryDoorGlassDefinitionQuestionsAnswers(ret);
      LoadEntryDoorGlassDefinitionImages(ret);

      return ret;
    }

    /// <summary>
    /// Replaces the definition's question/answer list with the link rows stored for its ID. With no
    /// rows, the list is left empty.
    /// </summary>
    private void LoadEntryDoorGlassDefinitionQuestionsAnswers(EntryDoorGlassDefinition Definition) {
      if (Definition == null || m_eCurrentSchemaVersion < EPPlusSchemaVersionNumber.v2_4)
        return;

      StringBuilder sbCommand = new StringBuilder();
      sbCommand.AppendLine("SELECT *");
      sbCommand.AppendLine("FROM EntryDoorGlassDefinitionToAnswer");
      sbCommand.Append("WHERE [GlassDefinitionID] = " + Definition.ID.ToString());

      Definition.QuestionsAnswers = new GenericQuestionToAnswerList();
      using (DbCommand oCommand = DBFactory.GetCommand(m_ProviderType, sbCommand.ToString(), pplusConn)) {
        using (DbDataReader oReader = oCommand.ExecuteReader()) {
          while (oReader.Read()) {
            GenericQuestionToAnswer pair = new GenericQuestionToAnswer();
            pair.QuestionID = new Guid(oReader["QuestionID"].ToString());
            pair.AnswerID = new Guid(oReader["AnswerID"].ToString());
            Definition.QuestionsAnswers.Add(pair);
          }
        }
      }
    }

    /// <summary>
    /// A batched form of the loader above for a dictionary of definition lists. It queries each
    /// distinct ID once, builds one list per ID, and then gives that same list to every instance
    /// sharing the ID.
    /// </summary>
    private void LoadEntryDoorGlassDefinitionQuestionsAnswers(IDictionary<Guid, List<EntryDoorGlassDefinition>> Definition) {
      if (Definition == null || m_eCurrentSchemaVersion < EPPlusSchemaVersionNumber.v2_4)
        return;

      StringBuilder sbCommand = new StringBuilder();
      sbCommand.AppendLine("SELECT GlassDefinitionID, QuestionID, AnswerID");
      sbCommand.AppendLine("FROM EntryDoorGlassDefinitionToAnswer");
      sbCommand.Append("WHERE [GlassDefinitionID] IN (");

      Dictionary<Int32, EntryDoorGlassDefinition> toLoad = new Dictionary<int, EntryDoorGlassDefinition>();
      foreach (var list in Definition.Values) {
        foreach (var definition in list) {
          // Definitions repeated across answers are listed and loaded only once. The first
          // instance seen becomes the representative in toLoad.
          if (toLoad.ContainsKey(definition.ID))
            continue;
          if (toLoad.Count > 0)
            sbCommand.Append(", ");
          sbCommand.Append(definition.ID);
          toLoad.Add(definition.ID, definition);
        }
      }

      // Ordering by definition ID keeps each definition's rows together. Without it, returning to
      // an ID would replace its list and drop the pairs read earlier.
      sbCommand.Append(") ORDER BY GlassDefinitionID");

      // An empty dictionary skips the query, which would otherwise contain "IN ()".
      if (toLoad.Count > 0) {
        using (DbCommand oCommand = DBFactory.GetCommand(m_ProviderType, sbCommand.ToString(), pplusConn)) {
          using (DbDataReader oReader = oCommand.ExecuteReader()) {
            EntryDoorGlassDefinition current = null;
            while (oReader.Read()) {

              Int32 bufferedDefinitionId = Convert.ToInt32(oReader["GlassDefinitionID"]);
              // A new list is started only on the first row for each definition.
              if (current == null || current.ID != bufferedDefinitionId) {
                current = toLoad[bufferedDefinitionId];
                current.QuestionsAnswers = new GenericQuestionToAnswerList();
              }

              current.QuestionsAnswers.Add(new GenericQuestionToAnswer(
                new Guid(oReader["QuestionID"].ToString()),
                new Guid(oReader["AnswerID"].ToString())));
            }
          }
        }
        // Copies the representative's list reference to every instance with that ID, so duplicates
        // share one list. A definition with no rows keeps whatever its representative already
        // held.
        foreach (var list in Definition.Values)
          foreach (var definition in list)
            definition.QuestionsAnswers = toLoad[definition.ID].QuestionsAnswers;
      }
    }

    /// <summary>
    /// Replaces the definition's image list with its image rows, ordered by ImageIndex. Height and
    /// Width are read as doubles and narrowed to float.
    /// </summary>
    private void LoadEntryDoorGlassDefinitionImages(EntryDoorGlassDefinition Definition) {
      if (Definition == null || m_eCurrentSchemaVersion < EPPlusSchemaVersionNumber.v2_4)
        return;

      StringBuilder sbCommand = new StringBuilder();
      sbCommand.AppendLine("SELECT *");
      sbCommand.AppendLine("FROM EntryDoorGlassDefinitionToImage");
      sbCommand.AppendLine("WHERE [GlassDefinitionID] = " + Definition.ID.ToString());
      sbCommand.Append("ORDER BY [ImageIndex]");

      Definition.Images = new EntryDoorGlassDefinitionImageList();
      using (DbCommand oCommand = DBFactory.GetCommand(m_ProviderType, sbCommand.ToString(), pplusConn)) {
        using (DbDataReader oReader = oCommand.ExecuteReader()) {
          while (oReader.Read()) {
            EntryDoorGlassDefinitionImage image = new EntryDoorGlassDefinitionImage();
            image.DefinitionID = Definition.ID;
            image.Height = (float)Convert.ToDouble(oReader["Height"]);
            image.ImageFileName = Convert.ToString(oReader["ImageFileName"]);
            image.Index = Convert.ToInt32(oReader["ImageIndex"]);
            image.Width = (float)Convert.ToDouble(oReader["Width"]);
            Definition.Images.Add(image);
          }
        }
      }
    }

    /// <summary>
    /// A batched image loader with the same grouping, ordering and sharing rules as the batched
    /// question/answer loader above.
    /// </summary>
    private void LoadEntryDoorGlassDefinitionImages(IDictionary<Guid, List<EntryDoorGlassDefinition>> Definition) {
      if (Definition == null || m_eCurrentSchemaVersion < EPPlusSchemaVersionNumber.v2_4)
        return;

      StringBuilder sbCommand = new StringBuilder();
      sbCommand.AppendLine("SELECT GlassDefinitionID, Height, ImageFileName, ImageIndex, Width");
      sbCommand.AppendLine("FROM EntryDoorGlassDefinitionToImage");
      sbCommand.AppendLine("WHERE [GlassDefinitionID] IN ( ");
      Dictionary<Int32, EntryDoorGlassDefinition> toLoad = new Dictionary<int, EntryDoorGlassDefinition>();
      foreach (var list in Definition.Values) {
        foreach (var definition in list) {
          if (toLoad.ContainsKey(definition.ID))
            continue;
          if (toLoad.Count > 0)
            sbCommand.Append(", ");
          sbCommand.Append(definition.ID);
          toLoad.Add(definition.ID, definition);
        }
      }

      sbCommand.Append(") ");
      // ImageIndex is the second sort key, so each definition's images are added in index order.
      sbCommand.Append("ORDER BY GlassDefinitionID, ImageIndex");
      if (toLoad.Count > 0) {
        using (DbCommand oCommand = DBFactory.GetCommand(m_ProviderType, sbCommand.ToString(), pplusConn)) {
          using (DbDataReader oReader = oCommand.ExecuteReader()) {
            EntryDoorGlassDefinition current = null;
            while (oReader.Read()) {
              Int32 bufferGlassDefinitionId = Convert.ToInt32(oReader["GlassDefinitionID"]);
              if (current == null || current.ID != bufferGlassDefinitionId) {
                current = toLoad[bufferGlassDefinitionId];
                current.Images = new EntryDoorGlassDefinitionImageList();
              }
              // The constructor takes definition ID, index, height, width and file name, in that
              // order.
              current.Images.Add(new EntryDoorGlassDefinitionImage(bufferGlassDefinitionId, Convert.ToInt32(oReader["ImageIndex"]),
                Convert.ToSingle(oReader["Height"]), Convert.ToSingle(oReader["Width"]), Convert.ToString(oReader["ImageFileName"])));
            }
          }
        }
        // Duplicate instances receive the representative's image list reference.
        foreach (var list in Definition.Values)
          foreach (var definition in list)
            definition.Images = toLoad[definition.ID].Images;
      }
    }

    /// <summary>
    /// Forwards with null lookup parameters.
    /// </summary>
    public EntryDoorSlabDefinition GetEntryDoorSlabDefinition(object window) {
      return GetEntryDoorSlabDefinition(window, null);
    }

    /// <summary>
    /// Wraps pplusConn in an OnDemandConnection and passes this instance's provider, schema and
    /// cache settings to DataAccessStatic.
    /// </summary>
    public EntryDoorSlabDefinition GetEntryDoorSlabDefinition(object window, EntryDoorSlabDefinitionLookupParameters parameters) {
      return DataAccessStatic.GetEntryDoorSlabDefinition(new OnDemandConnection(pplusConn), this.m_ProviderType, this.m_eCurrentSchemaVersion,
        (AWindow)window, parameters, this.m_oCache, this.m_oCacheSettings);
    }

    [ObsoleteAttribute("This function does not support entry door groups. Switch to using the GetEntryDoorSlabDefinitions(EntryDoorSlabDefinitionLookupParameters) overload.", false)]
    public EntryDoorSlabDefinitionList GetEntryDoorSlabDefinitions(Answer callWidth, Answer callHeight) {
      // Forwards with group ID 0.
      return this.GetEntryDoorSlabDefinitions(callWidth, callHeight, 0);
    }

    [ObsoleteAttribute("This function does not support entry door groups based on nominal slab size, only groups based on the Call Width and Call Height dimensions. Switch to using the GetEntryDoorSlabDefinitions(EntryDoorSlabDefinitionLookupParameters) overload.", false)]
    public EntryDoorSlabDefinitionList GetEntryDoorSlabDefinitions(Answer callWidth, Answer callHeight, int groupID) {
      // Builds the parameter object with CallSize as the group size type, so grouping uses the
      // call width and height.
      return GetEntryDoorSlabDefinitions(new EntryDoorSlabDefinitionLookupParameters() { 
        CallWidth = callWidth, 
        CallHeight = callHeight, 
        GroupId = groupID,
        GroupSizeType = EntryDoorGroupSizeType.CallSize
      });
    }

    public EntryDoorSlabDefinitionList GetEntryDoorSlabDefinitions(EntryDoorSlabDefinitionLookupParameters parameters) {
      return DataAccessStatic.GetEntryDoorSlabDefinitions(new OnDemandConnection(pplusConn), m_ProviderType, m_eCurrentSchemaVersion, parameters, m_oCache, m_oCacheSettings);
    }

    public EntryDoorSlabGlassOffsetGroup GetEntryDoorSlabGlassOffsetGroup(object window) {
      // Resolves the window's slab definition first, which costs one extra lookup before the
      // offset group is found.
      return GetEntryDoorSlabGlassOffsetGroup(window, GetEntryDoorSlabDefinition(window));
    }

    public EntryDoorSlabGlassOffsetGroup GetEntryDoorSlabGlassOffsetGroup(object window, EntryDoorSlabDefinition slabDefinition) {
      return DataAccessStatic.GetEntryDoorSlabGlassOffsetGroup(new OnDemandConnection(pplusConn), m_ProviderType, m_eCurrentSchemaVersion,
        (AWindow)window, slabDefinition, m_oCache, m_oCacheSettings);
    }

    /// <summary>
    /// This overload works from a group ID and a main-glass answer instead of a window object.
    /// </summary>
    public EntryDoorSlabGlassOffsetGroup GetEntryDoorSlabGlassOffsetGroup(Int32 entryDoorGroupId, EntryDoorSlabDefinition slabDefinition, Answer mainGlassAnswer) {
      return DataAccessStatic.GetEntryDoorSlabGlassOffsetGroup(new OnDemandConnection(pplusConn), m_ProviderType, m_eCurrentSchemaVersion,
        entryDoorGroupId, slabDefinition, mainGlassAnswer, m_oCache, m_oCacheSettings);
    }

    public EntryDoorGroupSizeType GetEntryDoorGroupSizeType(Int32 groupId) {
      return DataAccessStatic.GetEntryDoorGroupSizeType(new OnDemandConnection(pplusConn), m_ProviderType, m_eCurrentSchemaVersion, 
        groupId, this.m_oCache, this.m_oCacheSettings);
    }

    /// <summary>
    /// This and the following pass-throughs hand pplusConn over directly, with no
    /// OnDemandConnection wrapper and no lock.
    /// </summary>
    public bool PruneNomenclatureProductSearchTree(TreeNodeList tree, HashSet<int> skipIDs) {
      return DataAccessStatic.PruneNomenclatureProductSearchTree(pplusConn, m_ProviderType, tree, m_eCurrentSchemaVersion, skipIDs);
    }

    public List<AssessmentTQProduct> GetAssessmentNomenclatureProducts() {
      return DataAccessStatic.GetAssessmentNomenclatureProducts(pplusConn, m_eCurrentSchemaVersion);
    }

    public List<AssessmentTQProduct> GetTouchQuoteProducts() {
      return DataAccessStatic.GetTouchQuoteProducts(pplusConn, m_eCurrentSchemaVersion);
    }

    public int? GetTouchQuoteProductIdFromWSID(int wsid) {
      return DataAccessStatic.GetTouchQuoteProductIdFromWSID(pplusConn, wsid, m_eCurrentSchemaVersion);
    }

    public string GetImportMapping() {
      return DataAccessStatic.GetImportMapping(pplusConn, m_eCurrentSchemaVersion);
    }

    public HashSet<int> GetTouchQuoteProductWindowsetFiltering(int productID) {
      return DataAccessStatic.GetTouchQuoteProductWindowsetFiltering(pplusConn, m_eCurrentSchemaVersion, productID);
    }

    public AssessmentTQProduct GetTouchQuoteInfo(int productId) {
      return DataAccessStatic.GetTouchQuoteInfo(pplusConn, productId);
    }

    public AssessmentTQProduct GetAssessmentNomenclatureInfo(int NomenclatureID) {
      return DataAccessStatic.GetAssessmentNomenclatureInfo(NomenclatureID, pplusConn, m_eCurrentSchemaVersion);
    }


    /// <summary>
    /// Keeps the mapping rules for one version ID at a time. Example: calling with 7 and then 7
    /// loads once, while then calling with 8 reloads and drops the per-answer grouping.
    /// </summary>
    public NomenclatureMappingRuleList GetAllNomenclatureMappingRules(Int32 versionID) {
      lock (m_oLocker) {
        if (versionID != m_iCachedMappingRuleVersionID) {
          // clear the cache
          m_oCachedMappingRulesPerAnswer = null;

          m_oCachedMappingRules = DataAccessStatic.GetAllNomenclatureMappingRules(
            pplusConn, false, m_ProviderType, versionID, m_eCurrentSchemaVersion);
          // The version ID is recorded only after the fetch succeeds, so a failed fetch leaves the
          // older version ID in place.
          m_iCachedMappingRuleVersionID = versionID;
        }
        return m_oCachedMappingRules;
      }
    }

    /// <summary>
    /// Groups the current version's rules by nomenclature answer and caches the grouping. It is
    /// rebuilt when the version changes or the grouping was cleared.
    /// </summary>
    public System.Collections.Generic.Dictionary<QAPair, NomenclatureMappingRuleList> GetAllNomenclatureMappingRulesPerNomenclatureAnswer(Int32 versionID) {
      lock (m_oLocker) {
        if ((versionID != m_iCachedMappingRuleVersionID) || (m_oCachedMappingRulesPerAnswer == null)) {
          // This nested lock on m_oLocker comes from the same thread, which C# lock allows. The
          // call may clear m_oCachedMappingRulesPerAnswer, which is set again below.
          NomenclatureMappingRuleList rules = this.GetAllNomenclatureMappingRules(versionID);
          Dictionary<QAPair, NomenclatureMappingRuleList> dic = new Dictionary<QAPair,NomenclatureMappingRuleList>();
          foreach (NomenclatureMappingRule rule in rules) {
            NomenclatureMappingRuleList rulesPerAnswer;
            // Creates each answer's list on its first rule and then appends to it.
            if (!dic.TryGetValue(rule.NomenclatureAnswer, out rulesPerAnswer)) {
              dic.Add(rule.NomenclatureAnswer, rulesPerAnswer = new NomenclatureMappingRuleList());
            }
            rulesPerAnswer.Add(rule);
          }
          m_oCachedMappingRulesPerAnswer = dic;
        }
        return m_oCachedMappingRulesPerAnswer;
      }
    }

    /// <summary>
    /// Runs the search with the count-only argument set to false and stamps the current brand ID on
    /// every result.
    /// </summary>
    public NomenclatureSearchResultList RunNomenclatureSearch(int versionID, QAPairList questionCriteria) {
      lock (m_oLocker) {
        int iCount;
        NomenclatureSearchResultList ret = DataAccessStatic.RunNomenclatureSearch(pplusConn,
          false, m_ProviderType, versionID, questionCriteria, false, out iCount,
          oClientInfo, oUser, m_eWebContext, CurrentSchemaVersion,
          ref m_FilteredWindowSetsCache, CentralizedProductFilterRules,
          m_bEnableTranslator, m_oTranslator, this.m_oCache, this.m_oCacheSettings);
        foreach (NomenclatureSearchResult res in ret) {
          res.BrandID = this.CurrentBrandID;
        }
        return ret;
      }
    }

    public Int32 RunNomenclatureSearchCount(int versionID, QAPairList questionCriteria) {
      lock (m_oLocker) {
        int iCount;
        // Makes the same call with the count-only argument set to true and returns only the out
        // count, discarding the returned list.
        DataAccessStatic.RunNomenclatureSearch(
          pplusConn, false, m_ProviderType, versionID, questionCriteria, true, out iCount,
          oClientInfo, oUser, m_eWebContext, CurrentSchemaVersion,
          ref m_FilteredWindowSetsCache, CentralizedProductFilterRules,
          m_bEnableTranslator, m_oTranslator, this.m_oCache, this.m_oCacheSettings);
        return iCount;
      }
    }

    /// <summary>
    /// Method returns and caches the Nomenclature version ID in this brand
    /// for the "best guess" nomenclature version, based on system date, Received
    /// nomenclature version, and user-configured nomenclature version.
    /// </summary>
    /// <param name="nomenclatureVersion">Nomenclature to use as the best guess of the current nomenclature version</param>
    /// <returns>An ID used to uniquely identify the nomenclature version in this brand's database.</returns>
    public int GetNomenclatureVersionID(NomenclatureVersion nomenclatureVersion) {
      // A null version returns 0 without taking the lock or touching the cache.
      if (nomenclatureVersion == null)
        return 0;

      lock (m_oLocker) {
        // Keeps one backend-name/ID pair. Example: asking for A, A loads once, while A, B, A loads
        // three times.
        if (m_oCachedNomenclatureVersionID == null ||
          m_oCachedNomenclatureVersionID.Name != nomenclatureVersion.NomenclatureBackendName) {
          m_oCachedNomenclatureVersionID = new NameID();
          m_oCachedNomenclatureVersionID.Name = nomenclatureVersion.NomenclatureBackendName;
          m_oCachedNomenclatureVersionID.ID = DataAccessStatic.GetNomenclatureVersionID(pplusConn,
            false, m_eCurrentSchemaVersion, nomenclatureVersion);
        }

        return m_oCachedNomenclatureVersionID.ID;
      }
    }

    public bool DoesNomenclatureVersionsToWindowSetsContainWSID(int versionID, int wsid) {
      lock (m_oLocker) {
        // This check is not cached; the lock only serialises access to the connection.
        return DataAccessStatic.DoesNomenclatureVersionsToWindowSetsContainWSID(pplusConn, false, versionID, wsid);
      }
    }

    public List<String> GetNomenclatureBackendNamesForWindowSet(int wsid) {
      lock (m_oLocker) {
        // Lazily creates a per-window-set cache whose entries are never removed.
        if (m_oWindowSetToNomenclatures == null) {
          m_oWindowSetToNomenclatures = new Dictionary<int, List<string>>();
        }
        List<String> ret;
        if (!m_oWindowSetToNomenclatures.TryGetValue(wsid, out ret)) {
          ret = DataAccessStatic.GetNomenclatureBackendNamesForWindowSet(pplusConn, false, wsid);
          // Whatever the lookup returns for this window set is stored and reused on later calls.
          m_oWindowSetToNomenclatures.Add(wsid, ret);
        }
        return ret;
      }
    }

    public NomenclatureVersionList GetEffectiveNomenclatureVersions() {
      lock (m_oLocker) {
        // Loaded on the first call using EffectiveOrCurrentDate, then reused without being
        // reloaded here.
        if (m_oEffectiveNomenclatureVersions == null) {
          m_oEffectiveNomenclatureVersions = DataAccessStatic.GetEffectiveNomenclatureVersions(
            pplusConn, false, m_eCurrentSchemaVersion, EffectiveOrCurrentDate, false);
        }

        return m_oEffectiveNomenclatureVersions;
      }
    }

    public NomenclatureVersion GetEffectiveNomenclatureVersion(int nomenclatureWSID) {
      lock (m_oLocker) {
        // Finds the first version whose window set ID matches. Taking the lock again inside
        // GetEffectiveNomenclatureVersions is allowed on the same thread.
        return GetEffectiveNomenclatureVersions().Find(oItem => oItem.WindowSetID == nomenclatureWSID);
      }
    }

    public Dictionary<int, NomenclatureTreeNodeAnswerGroups> GetTreeNodesToAnswerIDsForVersion(string backendName) {
      // Passed straight through with no lock and no caching.
      return DataAccessStatic.GetTreeNodesToAnswerIDsForVersion(backendName, pplusConn, m_ProviderType);
    }

    public bool BrandContainsMappingToNomenclatureVersion(NomenclatureVersion nomenclatureVersion) {
      return DataAccessStatic.BrandContainsMappingToNomenclatureVersion(nomenclatureVersion, pplusConn, m_eCurrentSchemaVersion, false);
    }
  }
}
