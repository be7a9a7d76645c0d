/*
 * Describes, for each question level, the database tables, columns and stored procedures the
 * editor uses, along with flags for the optional columns and features that level has. It also
 * builds one shared static instance per level. The static constructor calls every Construct method
 * once, before any static member is first read. Each Construct method fills a new instance through
 * field and property assignments and publishes it in a static field. ConstructWindowQuestion also
 * creates three group-only levels and appends them to WindowQuestions.SubQuestionLevels. Several
 * properties keep an unset marker (null or empty) and return a fixed fallback until assigned, so a
 * level only names what differs.
 */
using System.Data; 
using System.Collections.Generic;

using ZALDETIA.WebServices.Common.Utilities; 

using Strings            = WeltaRiaEditor.PKToolsBusinessLogic.Strings; 

namespace WeltaRiaEditor {
  /// <summary> 
  /// Contains the metabase information for a question level and answer level, i.e. Windows, Wrappings, etc. 
  /// </summary> 
  public class QuestionLevel {
    // Fields 
    public string DisplayName;
    /// <summary>
    /// Plural entity label taken from Strings. The three group-only levels under WindowQuestions
    /// leave it null.
    /// </summary>
    public string EntityNamePlural;
    /// <summary>
    /// Name of the group table. It is null on every level whose HasQuestionGroups is false, either
    /// set explicitly (GrilleApp, GrillePattern, WindowSetLayout, Mull, Room, ProductList) or left
    /// unassigned (the dimension levels).
    /// </summary>
    public string TableGroup;
    /// <summary>
    /// Set to null by the dimension and wrapping group levels, which only manage groups. The
    /// Grilles group level still names GrilleQuestions here, even though its TableAnswer is null.
    /// </summary>
    public string TableQuestion;
    public string TableAnswer;
    /// <summary>
    /// Entity-to-question link table, judged by the values assigned (e.g. WindowsToQuestions).
    /// RoomQuestions and the group-only levels leave it null, so code that reads it must cope with
    /// null.
    /// </summary>
    public string TableE2Q;
    /// <summary>
    /// Question-to-answer link table, e.g. WindowQuestionsToAnswers. RoomQuestions still sets one
    /// even though it has no entity table.
    /// </summary>
    public string TableQ2A;
    /// <summary>
    /// Every level built in this class gives EntityIDColE2Q and EntityIDColQ2A the same column name
    /// (WindowID, WrapID, GAI, MullID and so on), or leaves both null as RoomQuestions and the
    /// group-only levels do.
    /// </summary>
    public string EntityIDColE2Q;
    public string EntityIDColQ2A;
    /// <summary>
    /// True only for the Grilles group level, ExtensibleMullQuestions and RoomQuestions.
    /// IsAnswerIDInt is set true for exactly the same three. Every other level leaves both false.
    /// </summary>
    public bool IsQuestionIDInt;
    public bool IsAnswerIDInt;
    /// <summary>
    /// True for WindowQuestions, WrappingQuestions and the three group-only levels. It stays false
    /// elsewhere, matching a null TableGroup.
    /// </summary>
    public bool HasQuestionGroups;
    public bool HasEntities;
    /// <summary>
    /// The Has* items declared as plain fields start false. The Has* properties further down start
    /// true through their backing fields. A level that never assigns one of these fields, as the
    /// dimension levels and ProductListQuestions mostly do, reads false.
    /// </summary>
    public bool HasPreserveOnTransform;
    public bool HasRequireAllSelected;
    public bool HasCommonLogicValue;
    public bool HasDeleteGlass;
    public bool HasShowInDEC;
    public bool HasCausesRedraw;
    public bool HasCallQuestionChangeLogic;
    public bool HasExcludeFromHash;
    public bool HasUnansweredStopType;
    public bool HasLayoutQuestionType;
    public bool HasDefinesStandard;
    public bool HasDefaultAnswerInE2Q;
    public bool HasDefaultAnswerInQ;
    /// <summary>
    /// Assigned true only by WindowQuestions and WrappingQuestions.
    /// </summary>
    public bool HasLeadTime;
    public bool HasCustomReportValue;
    public bool HasAllowDrawingPreview;
    /// <summary>
    /// Stored procedure names, left null where a level has no such action. Only WindowQuestions and
    /// WrappingQuestions name both group procedures. The three group-only levels name just
    /// SPAddEditGroup and null every delete procedure.
    /// </summary>
    public string SPDeleteGroup;
    public string SPAddEditGroup;
    public string SPDeleteQuestion;
    public string SPAddEditQuestion;
    public string SPDeleteAnswer;
    public string SPAddEditAnswer;
    public string SPDeleteE2Q;
    public string SPAddEditE2Q;
    public string SPDeleteQ2A;
    public string SPAddEditQ2A;
    public string SPEntityParameter;

    // Properties 
    /// <summary> 
    /// Indicates if the level supports Global Changes and Preferences. 
    /// </summary> 
    public bool DoesLevelSupportGlobalChangesAndPreferences {
      // A null backing value means the setter was never called, and that state reads as true.
      // WindowQuestions never assigns it and so reports true. GrillePattern, Room, the three
      // dimension levels and ProductList assign false.
      get { 
        if (bDoesLevelSupportGlobalChangesAndPreferences.HasValue == false) 
          return (true); 
        else 
          return (bDoesLevelSupportGlobalChangesAndPreferences.Value); 
      } 
      set {
        // Once assigned, the value can only be flipped between true and false; no setter call
        // returns it to the unset, read-as-true state.
        bDoesLevelSupportGlobalChangesAndPreferences = value; 
      } 
    }
    /// <summary>
    /// Uses the same null-means-true pattern as the property above. No level built in this class
    /// assigns it, so each of them reports true.
    /// </summary>
    public bool DoesLevelHaveStringValueColumn { 
      get { 
        if (bDoesLevelHaveStringValueColumn.HasValue == false) 
          return (true); 
        return bDoesLevelHaveStringValueColumn.Value; 
      } 
      set { bDoesLevelHaveStringValueColumn = value; } 
    } 
    /// <summary>
    /// Null unless assigned. The three dimension levels assign 2, and every other level leaves it
    /// null.
    /// </summary>
    public int? QuestionTableMeasurementTypeColumnValue { get; set; }
    /// <summary>
    /// The field initializer runs before any object initializer, so a per-level value replaces
    /// "uomConversion". Mull and Room use "ConvertUOM", the three dimension levels use
    /// "UOMConvert", and the rest keep the initial value.
    /// </summary>
    public string UOMConversionCol = "uomConversion"; 
    /// <summary>
    /// Set this to 0 if the questions need to be locked for external. Otherwise leave it to null for UI to create it based on value of the locked checkbox
    /// </summary>
    public int? QuestionTableLockedColumnValue { get; set; }
    /// <summary>
    /// Is Dimension or not
    /// </summary>
    public bool IsDimension { get; set; }
    /// <summary>
    /// QuestionIDColumnName 
    /// </summary> 
    public string QuestionIDColumnName { 
      // Falls back only when the stored value is exactly string.Empty. Assigning null makes the
      // getter return null, not "QuestionID". The dimension levels assign "DimensionID"; every
      // other level reads "QuestionID".
      get { if (m_sQuestionIDColumnName == string.Empty) return Default_QuestionID_ColumnName; else return m_sQuestionIDColumnName; } 
      set { m_sQuestionIDColumnName = value; } 
    } 
    /// <summary> 
    /// QuestionOrderColumnName 
    /// </summary> 
    public string QuestionOrderColumnName { 
      get { 
        // Uses the same exact-empty test as QuestionIDColumnName. ProductListQuestions assigns the
        // fallback constant itself, which reads the same as leaving it unset. The dimension levels
        // use "DimensionOrder".
        if (m_sQuestionOrderColumnName == string.Empty) 
          return Default_QuestionOrder_ColumnName; else 
        return m_sQuestionOrderColumnName; 
      } 
      set { m_sQuestionOrderColumnName = value; } 
    } 
    /// <summary> 
    /// Indicates if the table Answer has column value in string value type 
    /// </summary> 
    public bool DoesTableAnswerHaveStringValueColumn { 
      get { 
        // Null means unset and reads as true. The three dimension levels and ProductListQuestions
        // assign false; all other levels report true.
        if (m_bDoesTableAnswerHaveStringValueColumn.HasValue == false) 
          return (true); 
        else 
          return (m_bDoesTableAnswerHaveStringValueColumn.Value); 
      } 
      set { 
        m_bDoesTableAnswerHaveStringValueColumn = value; 
      } 
    } 
    /// <summary> 
    /// TableQ2AIDColumnName.   
    /// </summary> 
    public string TableQ2AIDColumnName { 
      // Uses string.IsNullOrEmpty, so both null and "" fall back to "QuestionID". This differs
      // from QuestionIDColumnName, where null passes through. The dimension levels assign
      // "DimensionID".
      get { if (string.IsNullOrEmpty(m_sTableQ2AIDColumnsName)) { return Default_TableQ2AIDColumnName; } else return m_sTableQ2AIDColumnsName; } 
      set { m_sTableQ2AIDColumnsName = value; } 
    } 
    /// <summary> 
    /// EntityQuestionIDColE2Q. 
    /// </summary> 
    public string EntityQuestionIDColE2Q { 
      // Null or empty falls back to the QuestionID constant. The three dimension levels assign
      // "DimensionID" to match their question tables.
      get { if (string.IsNullOrEmpty(m_sEntityQuestionIDColE2Q)) { return Default_EntityQuestionIDColE2Q; } else return m_sEntityQuestionIDColE2Q; } 
      set { m_sEntityQuestionIDColE2Q = value; } 
    } 
    /// <summary> 
    /// TableAnswerOrderbyCol 
    /// Defaults to AnswerOrder 
    /// </summary> 
    public string TableAnswerOrderbyCol { 
      // No level built here assigns this, so each reads "AnswerOrder" from the constant.
      get { if (string.IsNullOrEmpty(m_sTableAnswerOrderbyCol)) { return Default_TableAnswerOrderbyCol; } else return m_sTableAnswerOrderbyCol; } 
      set { m_sTableAnswerOrderbyCol = value; } 
    } 
    /// <summary> 
    /// SPAddEditDeleteQuestionParameter. 
    /// </summary> 
    public string SPAddEditDeleteQuestionParameter { 
      // Null or empty falls back to "QuestionID". The three dimension levels override it with
      // "@DimensionID".
      get { if (string.IsNullOrEmpty(m_sSPAddEditDeleteQuestionParameter)) { return Default_SPAddEditDeleteQuestionParameter; } else return m_sSPAddEditDeleteQuestionParameter; } 
      set { m_sSPAddEditDeleteQuestionParameter = value; } 
    } 
    /// <summary> 
    /// ConCheckColumnName 
    /// </summary> 
    public string ConCheckColumnName { 
      // Null or empty falls back to "@ConCheck". The three dimension levels override it with
      // "@ConsistencyCheck", keeping the leading '@' form.
      get { if (string.IsNullOrEmpty(m_sConCheckColumnName)) { return Default_ConCheckColumnName; } else return m_sConCheckColumnName; } 
      set { m_sConCheckColumnName = value; } 
    } 
    /// <summary> 
    /// ConCheckLockedColumnName 
    /// </summary> 
    public string ConCheckLockedColumnName { 
      // Null or empty falls back to the "@ConCheckLocked" constant. The three dimension levels
      // override it with "@ConsistencyCheckLockedForExternal".
      get { if (string.IsNullOrEmpty(m_sConCheckLockedColumnName)) { return Deafult_ConCheckLockedColumnName; } else return m_sConCheckLockedColumnName; } 
      set { m_sConCheckLockedColumnName = value; } 
    } 
    /// <summary> 
    /// HasIncludeInGCPrefs. 
    /// </summary> 
    public bool HasIncludeInGCPrefs { get; set; } 
    /// <summary> 
    /// QuestionAssignmentAllowed. 
    /// </summary> 
    public bool QuestionAssignmentAllowed { get; set; } 
    /// <summary>
    /// SubQuestionLevels.
    /// </summary>
    public List<QuestionLevel> SubQuestionLevels { get; set; }
    /// <summary> 
    /// TableGroupIDEntity 
    /// </summary> 
    public string TableGroupIDEntity { get; set; } 
    /// <summary> 
    /// TableGroupIDEntityType 
    /// </summary> 
    public SqlDbType TableGroupIDEntityType { get; set; } 
    /// <summary> 
    /// TableGroupNameEntity 
    /// </summary> 
    public string TableGroupNameEntity { get; set; } 
    /// <summary> 
    /// TableGroupOrderEntity 
    /// </summary> 
    public string TableGroupOrderEntity { get; set; } 

    /// <summary> 
    /// TableDefaultExpandedStateType 
    /// </summary> 
    public SqlDbType TableDefaultExpandedStateType { get; set; } 

    /// <summary> 
    /// UsesInfoLinks. 
    /// </summary> 
    public bool UsesInfoLinks { get; set; } 
    /// <summary> 
    /// UsesQuestionMarketingText. 
    /// </summary> 
    public bool UsesQuestionMarketingText { get; set; } 
    /// <summary> 
    /// HasQuestionExtraFields. 
    /// </summary> 
    public bool HasQuestionExtraFields { get; set; } 
    /// <summary> 
    /// ExtraFieldType. 
    /// </summary> 
    public QuestionExtraFieldType ExtraFieldType { get; set; } 
    /// <summary> 
    /// HasAnswerValueNumeric. 
    /// </summary> 
    public bool HasAnswerValueNumeric { 
      // The backing field starts true, so every level has this unless it clears it. Only
      // ProductListQuestions sets it false.
      get {
        return _hasAnswerValueNumeric; 
      } 
      set {
        _hasAnswerValueNumeric = value; 
      } 
    } 
    /// <summary> 
    /// AnswerValueNumericIsRequired. 
    /// </summary> 
    public bool AnswerValueNumericIsRequired { get; set; } 

    /// <summary>  
    /// HasVisible. 
    /// </summary> 
    public bool HasVisible {
      // Starts true through its backing field. ProductListQuestions is the only level that sets it
      // false.
      get {
        return _hasVisible; 
      } 
      set { 
        _hasVisible = value; 
      } 
    } 
    /// <summary> 
    /// HasConvertUOMOnDisplay. 
    /// </summary> 
    public bool HasConvertUOMOnDisplay {
      // Starts true. Only ProductListQuestions clears it.
      get { 
        return _hasConvertUOMOnDisplay; 
      } 
      set { 
        _hasConvertUOMOnDisplay = value; 
      } 
    } 
    /// <summary> 
    /// HasImageFile. 
    /// </summary> 
    public bool HasImageFile {
      // Starts true, and no level clears it. ProductListQuestions assigns true explicitly, which
      // gives the same result as leaving it alone.
      get {
        return _hasImageFile; 
      } 
      set {
        _hasImageFile = value; 
      } 
    } 
    /// <summary> 
    /// HasIncludeInAttr. 
    /// </summary> 
    public bool HasIncludeInAttr {
      // Starts true. Only ProductListQuestions sets it false.
      get { 
        return _hasIncludeInAttr; 
      } 
      set { 
        _hasIncludeInAttr = value; 
      } 
    } 
    /// <summary> 
    /// HasHelpDesc. 
    /// </summary> 
    public bool HasHelpDesc {
      // Starts true. Only ProductListQuestions sets it false.
      get { 
        return _hasHelpDesc; 
      } 
      set {
        _hasHelpDesc = value; 
      } 
    } 
    /// <summary> 
    /// HasInfoLinkIconInfo. 
    /// </summary> 
    public bool HasInfoLinkIconInfo {
      // Starts true. Only ProductListQuestions sets it false.
      get { 
        return _hasInfoLinkIconInfo;
      } 
      set { 
        _hasInfoLinkIconInfo = value; 
      } 
    } 
    /// <summary> 
    /// HasConsistencyCheck. 
    /// </summary> 
    public bool HasConsistencyCheck { 
      // Starts true. ProductListQuestions clears it, and WindowGroupDimensions assigns true, which
      // leaves the value it already had.
      get {
        return _hasConsistencyCheck; 
      } 
      set { 
        _hasConsistencyCheck = value; 
      } 
    } 
    /// <summary> 
    /// HasConsistencyCheckLock. 
    /// </summary> 
    public bool HasConsistencyCheckLock {
      // Follows the same rule as HasConsistencyCheck: true unless assigned, with
      // ProductListQuestions clearing it and WindowGroupDimensions assigning true.
      get {
        return _hasConsistencyCheckLock; 
      } 
      set { 
        _hasConsistencyCheckLock = value; 
      } 
    } 
    /// <summary> 
    /// HasQuestionType. 
    /// </summary> 
    public bool HasQuestionType {
      // Starts true. Only ProductListQuestions sets it false.
      get {
        return _hasQuestionType; 
      } 
      set {
        _hasQuestionType = value; 
      } 
    } 
    public bool HasNewQuestionButton {
      // Starts true. Only ProductListQuestions sets it false.
      get {
        return _hasNewQuestionButton; 
      }
      set {
        _hasNewQuestionButton = value; 
      } 
    }
    /// <summary> 
    /// LockType 
    /// </summary> 
    public LockTypes LockType {
      // The backing field has no initializer, so it holds the default value of LockTypes on any
      // level that never assigns it. The three group-only levels under WindowQuestions are such
      // levels.
      get {
        return _lockType; 
      } 
      set {
        _lockType = value; 
      } 
    } 
    /// <summary>
    /// ChangeControlObjectType
    /// </summary>
    public ChangeControlObjectTypes ChangeControlObjectType { get; set; }
    /// <summary>
    /// Indicates if the hover (tooltip) text for the answer value is a column in the Answers table
    /// </summary>
    public bool HasHoverTextInAnswerTable { get; private set; }
    /// <summary>
    /// The name of the column that holds the hovertext for answers
    /// </summary>
    public string HoverTextAnswerColumnName { get; private set; }
    /// <summary> 
    /// The marketing text column name 
    /// </summary> 
    public string QuestionMarketingTextColumnName { get; private set; }
    /// <summary>
    /// Overriding the ToString for easy object identification
    /// </summary>
    /// <returns>returns the display name</returns>
    public override string ToString() { return DisplayName; }
    #region -- Constants -- 
    /// <summary>
    /// Fallback values returned by the string properties above whenever their backing field holds
    /// the unset marker.
    /// </summary>
    private const string Default_QuestionID_ColumnName = "QuestionID"; 
    private const string Default_QuestionOrder_ColumnName = "QuestionOrder"; 
    /// <summary>
    /// Backing field for DoesTableAnswerHaveStringValueColumn. Null marks "never assigned", and the
    /// getter turns that into true.
    /// </summary>
    private bool? m_bDoesTableAnswerHaveStringValueColumn = null;
    private const string Default_TableQ2AIDColumnName = "QuestionID"; 
    /// <summary> 
    /// EntityQuestionIDColE2Q  
    /// Normally it's QuestionID for most of the question levels expect for Dimensions,  
    /// whose database table name is DimensionID 
    /// </summary> 
    private const string Default_EntityQuestionIDColE2Q = "QuestionID"; 
    private const string Default_TableAnswerOrderbyCol = "AnswerOrder"; 
    private const string Default_SPAddEditDeleteQuestionParameter = "QuestionID"; 
    /// <summary>
    /// Both ConCheck fallbacks begin with '@', as their dimension-level overrides do, unlike the
    /// plain column-name fallbacks above.
    /// </summary>
    private const string Default_ConCheckColumnName = "@ConCheck"; 
    private const string Deafult_ConCheckLockedColumnName = "@ConCheckLocked"; 
    #endregion 
    #region -- Question Levels -- 
    /// <summary>
    /// String.Empty is the unset marker. QuestionIDColumnName and QuestionOrderColumnName test for
    /// it exactly; the other getters also accept null.
    /// </summary>
    private string m_sQuestionIDColumnName = string.Empty; 
    private string m_sQuestionOrderColumnName = string.Empty; 
    private string m_sTableQ2AIDColumnsName = string.Empty; 
    /// <summary> 
    /// EntityQuestionIDColE2Q  
    /// Normally it's QuestionID for most of the question levels expect for Dimensions,  
    /// whose database table name is DimensionID 
    /// </summary> 
    private string m_sEntityQuestionIDColE2Q = string.Empty; 
    private string m_sTableAnswerOrderbyCol = string.Empty; 
    private string m_sSPAddEditDeleteQuestionParameter = string.Empty; 
    private string m_sConCheckColumnName = string.Empty; 
    private string m_sConCheckLockedColumnName = string.Empty; 

    /// <summary>
    /// These start true so that a level gets each feature unless its initializer clears it. Only
    /// ProductListQuestions clears any of them.
    /// </summary>
    private bool _hasAnswerValueNumeric = true; 
    private bool _hasVisible = true; 
    private bool _hasConvertUOMOnDisplay = true; 
    private bool _hasImageFile = true; 
    private bool _hasIncludeInAttr = true; 
    private bool _hasHelpDesc = true; 
    private bool _hasInfoLinkIconInfo = true; 
    private bool _hasConsistencyCheck = true; 
    private bool _hasConsistencyCheckLock = true; 
    private bool _hasQuestionType = true; 
    private bool _hasNewQuestionButton = true; 
    private LockTypes _lockType; 
    /// <summary>
    /// Null means unset for both flags, and each getter reports true in that case.
    /// </summary>
    private bool? bDoesLevelSupportGlobalChangesAndPreferences = null;
    private bool? bDoesLevelHaveStringValueColumn = null;
    /// <summary>
    /// Assigned once by the static constructor and shared by every reader. Changing a member of one
    /// of these objects changes it for all code that uses that level.
    /// </summary>
    public static QuestionLevel WindowQuestions;
    public static QuestionLevel WrappingQuestions;
    public static QuestionLevel WindowSetLayoutQuestions;
    public static QuestionLevel RoomQuestions;
    public static QuestionLevel ExtensibleMullQuestions;
    public static QuestionLevel GrilleAppQuestions;
    public static QuestionLevel GrillePatternQuestions;
    /// <summary>
    /// The three parent group levels are also reachable through WindowQuestions.SubQuestionLevels,
    /// so each object is referenced from two places.
    /// </summary>
    public static QuestionLevel GrillesParentGroup;
    public static QuestionLevel WindowDimensions;
    public static QuestionLevel WindowSetDimensions;
    public static QuestionLevel WindowGroupDimensions;
    public static QuestionLevel ProductListQuestions;
    public static QuestionLevel DimensionsParentGroup;
    public static QuestionLevel WrappingParentGroup; 

    /// <summary>
    /// Runs once, before the first static member access or instance creation. Each Construct method
    /// reads only the instance it built itself, so the call order does not change the results. An
    /// exception here leaves the type unusable, and later accesses throw
    /// TypeInitializationException.
    /// </summary>
    static QuestionLevel() {
      ConstructWindowQuestion();
      ConstructWrappingQuestion();
      ConstructGrilleAppQuestion(); 
      ConstructGrillePatternQuestion(); 
      ConstructWindowSetLayoutQuestion(); 
      ConstructExtensibleMullQuestion(); 
      ConstructRoomQuestion(); 
      ConstructWindowSetDimension();
      ConstructWindowDimension();
      ConstructWindowGroupDimension();
      ConstructProductListQuestion();
    }

    /// <summary>
    /// Builds WindowQuestions first, then the three group-only levels. Its SubQuestionLevels list
    /// must exist before the Add calls below, and it is created earlier in this method. The groups
    /// end up at indices 0 (dimension), 1 (grilles) and 2 (wrapping).
    /// </summary>
    private static void ConstructWindowQuestion() {
      #region Windows 
      // One local variable is reused for all four levels. Reassigning it later does not affect
      // WindowQuestions, which keeps its own reference.
      QuestionLevel Level = new QuestionLevel();
        Level.DisplayName = Strings.WindowQuestions; 
        Level.EntityNamePlural = Strings.Windows; 
        Level.HasEntities = true; 
        Level.HasQuestionGroups = true; 
        Level.TableGroup = "QuestionGroups"; 
        Level.TableQuestion = "Questions"; 
        Level.HasPreserveOnTransform = true; 
        Level.HasAllowDrawingPreview = true;     
        Level.HasRequireAllSelected = true; 
        Level.HasLayoutQuestionType = false; 
        Level.HasDeleteGlass = true; 
        Level.HasCommonLogicValue = true; 
        Level.HasShowInDEC = false; 
        Level.HasCausesRedraw = true; 
        Level.HasCallQuestionChangeLogic = true; 
        Level.HasExcludeFromHash = true; 
        Level.HasUnansweredStopType = true;
        Level.HasDefaultAnswerInQ = false; 
        Level.LockType = LockTypes.WindowQuestionAssignment; 
        Level.TableAnswer = "Answers"; 
        Level.HasCustomReportValue = true; 
        Level.TableE2Q = "WindowsToQuestions"; 
        Level.EntityIDColE2Q = "WindowID"; 
        Level.HasDefinesStandard = true; 
        Level.HasDefaultAnswerInE2Q = true; 
        Level.TableQ2A = "WindowQuestionsToAnswers"; 
        Level.EntityIDColQ2A = "WindowID"; 
        Level.HasLeadTime = true; 
        Level.SPDeleteGroup = "RemoveQuestionGroup"; 
        Level.SPDeleteQuestion = "RemoveQuestion"; 
        Level.SPDeleteAnswer = "RemoveAnswer"; 
        Level.SPDeleteE2Q = "RemoveWindowToQuestion"; 
        Level.SPDeleteQ2A = "RemoveWindowQuestionToAnswer"; 
        Level.SPAddEditGroup = "AddEditQuestionGroup"; 
        Level.SPAddEditQuestion = "AddEditQuestion"; 
        Level.SPAddEditAnswer = "AddEditAnswer"; 
        Level.SPAddEditE2Q = "AddEditWindowToQuestion"; 
        Level.SPAddEditQ2A = "AddEditWindowQuestionToAnswer"; 
        Level.SPEntityParameter = "@WindowID"; 
        Level.HasIncludeInGCPrefs = true; 
        Level.QuestionAssignmentAllowed = true; 
        Level.SubQuestionLevels = new List<QuestionLevel>(); 
        // Window groups use uniqueidentifier keys. The group-only levels below use int keys
        // instead.
        Level.TableGroupIDEntity = "GroupID"; 
        Level.TableGroupIDEntityType = SqlDbType.UniqueIdentifier; 
        Level.TableGroupNameEntity = "GroupName"; 
        Level.TableGroupOrderEntity = "GroupOrder"; 
        Level.TableDefaultExpandedStateType = SqlDbType.TinyInt; 
        Level.UsesInfoLinks = true; 
        Level.UsesQuestionMarketingText = true; 
        // QuestionMarketingTextColumnName has a private setter, so only code inside this class,
        // such as these Construct methods, can assign it.
        Level.QuestionMarketingTextColumnName = "InfoLinkToolTipMessage"; 
        Level.HasQuestionExtraFields = true; 
        Level.ExtraFieldType = QuestionExtraFieldType.Window; 
        Level.ChangeControlObjectType = ChangeControlObjectTypes.QuestionsWindow;
      WindowQuestions = Level; 
      #endregion 
      #region  -- Dimension Group (For Windows) -- 
      // Dimension group level: it has no DisplayName, so ToString returns null, and no question,
      // answer or link tables. Only its group table and SPAddEditGroup are named.
      Level = new QuestionLevel();
        Level.HasEntities = false; 
        Level.HasQuestionGroups = true; 
        Level.TableGroup = "WindowDimensionGroups"; 
        Level.TableQuestion = null; 
        Level.HasPreserveOnTransform = true; 
        Level.HasAllowDrawingPreview = false; 
        Level.HasRequireAllSelected = true; 
        Level.HasLayoutQuestionType = false; 
        Level.HasDeleteGlass = false; 
        Level.HasCommonLogicValue = true; 
        Level.HasShowInDEC = false; 
        Level.HasCausesRedraw = false; 
        Level.HasExcludeFromHash = false; 
        Level.HasUnansweredStopType = false; 
        Level.HasCallQuestionChangeLogic = false; 
        Level.HasDefaultAnswerInQ = false; 
        Level.TableAnswer = null; 
        Level.HasCustomReportValue = false; 
        Level.TableE2Q = null; 
        Level.EntityIDColE2Q = null; 
        Level.HasDefinesStandard = false; 
        Level.HasDefaultAnswerInE2Q = false; 
        Level.TableQ2A = null; 
        Level.EntityIDColQ2A = null; 
        Level.HasLeadTime = false; 
        Level.SPDeleteGroup = null; 
        Level.SPDeleteQuestion = null; 
        Level.SPDeleteAnswer = null; 
        Level.SPDeleteE2Q = null; 
        Level.SPDeleteQ2A = null; 
        Level.SPAddEditGroup = "AddEditWindowDimensionGroup"; 
        Level.SPAddEditQuestion = null; 
        Level.SPAddEditAnswer = null; 
        Level.SPAddEditE2Q = null; 
        Level.SPAddEditQ2A = null; 
        Level.SPEntityParameter = "@GroupID"; 
        Level.HasIncludeInGCPrefs = false; 
        Level.QuestionAssignmentAllowed = false; 
        Level.TableGroupIDEntity = "GroupID"; 
        // Int keys here versus uniqueidentifier on WindowQuestions. Code that builds the group ID
        // parameter has to read TableGroupIDEntityType rather than assume one type.
        Level.TableGroupIDEntityType = SqlDbType.Int; 
        Level.TableGroupNameEntity = "DisplayName"; 
        Level.TableGroupOrderEntity = "GroupOrder"; 
        Level.SubQuestionLevels = new List<QuestionLevel>(); 
        Level.TableDefaultExpandedStateType = SqlDbType.TinyInt; 
        Level.HasQuestionExtraFields = true; 
      // Stored both in the parent's list and in DimensionsParentGroup. Changes made through either
      // reference are seen through the other.
      WindowQuestions.SubQuestionLevels.Add(Level); 
      DimensionsParentGroup = Level; 
      #endregion 

      #region MullGrilles        
      //Mull Grilles  
      Level = new QuestionLevel(); 
        // Grilles group level: the only group-only level with a DisplayName and with integer
        // question and answer IDs.
        Level.DisplayName = "Grilles"; 
        Level.IsAnswerIDInt = true; 
        Level.IsQuestionIDInt = true; 

        Level.HasEntities = false; 
        Level.HasQuestionGroups = true; 
        Level.TableGroup = "GrilleQuestionGroup"; 
        Level.TableQuestion = "GrilleQuestions"; 
        Level.HasPreserveOnTransform = true; 
        Level.HasAllowDrawingPreview = false; 
        Level.HasRequireAllSelected = true; 
        Level.HasLayoutQuestionType = false; 
        Level.HasDeleteGlass = false; 
        Level.HasCommonLogicValue = true; 
        Level.HasShowInDEC = false; 
        Level.HasCausesRedraw = false; 
        Level.HasExcludeFromHash = false; 
        Level.HasUnansweredStopType = false; 
        Level.HasCallQuestionChangeLogic = false; 
        Level.HasDefaultAnswerInQ = false; 
        Level.TableAnswer = null; 
        Level.HasCustomReportValue = false; 
        Level.TableE2Q = null; 
        Level.EntityIDColE2Q = null; 
        Level.HasDefinesStandard = false; 
        Level.HasDefaultAnswerInE2Q = false; 
        Level.TableQ2A = null; 
        Level.EntityIDColQ2A = null; 
        Level.HasLeadTime = false; 
        Level.SPDeleteGroup = null; 
        Level.SPDeleteQuestion = null; 
        Level.SPDeleteAnswer = null; 
        Level.SPDeleteE2Q = null; 
        Level.SPDeleteQ2A = null; 
        Level.SPAddEditGroup = "AddEditGrilleQuestionGroup"; 
        Level.SPAddEditQuestion = null; 
        Level.SPAddEditAnswer = null; 
        Level.SPAddEditE2Q = null; 
        Level.SPAddEditQ2A = null; 
        Level.SPEntityParameter = "@QGGID"; 
        Level.HasIncludeInGCPrefs = false; 
        Level.QuestionAssignmentAllowed = false; 
        // Uses its own group column names, GQGID and GQGOrder, unlike the GroupID and GroupOrder
        // pair that the other levels use.
        Level.TableGroupIDEntity = "GQGID"; 
        Level.TableGroupIDEntityType = SqlDbType.Int; 
        Level.TableGroupNameEntity = "DisplayName"; 
        Level.TableGroupOrderEntity = "GQGOrder"; 
        Level.SubQuestionLevels = new List<QuestionLevel>(); 
        // The only level whose expanded-state type is Bit; every other level that assigns it uses
        // TinyInt.
        Level.TableDefaultExpandedStateType = SqlDbType.Bit;
        // Unlike the dimension and wrapping group levels, this one turns off question extra
        // fields.
        Level.HasQuestionExtraFields = false; 
      WindowQuestions.SubQuestionLevels.Add(Level); 
      GrillesParentGroup = Level; 
      #endregion 

      #region Wrapping Groups 
      // Wrapping group level: same shape as the dimension group level, differing only in its group
      // table and SPAddEditGroup name. It hangs under WindowQuestions, not under
      // WrappingQuestions.
      Level = new QuestionLevel();
        Level.HasEntities = false; 
        Level.HasQuestionGroups = true; 
        Level.TableGroup = "WrappingQAGroups"; 
        Level.TableQuestion = null; 
        Level.HasPreserveOnTransform = true; 
        Level.HasAllowDrawingPreview = false; 
        Level.HasRequireAllSelected = true; 
        Level.HasLayoutQuestionType = false; 
        Level.HasDeleteGlass = false; 
        Level.HasCommonLogicValue = true; 
        Level.HasShowInDEC = false; 
        Level.HasCausesRedraw = false; 
        Level.HasExcludeFromHash = false; 
        Level.HasUnansweredStopType = false; 
        Level.HasCallQuestionChangeLogic = false; 
        Level.HasDefaultAnswerInQ = false; 
        Level.TableAnswer = null; 
        Level.HasCustomReportValue = false; 
        Level.TableE2Q = null; 
        Level.EntityIDColE2Q = null; 
        Level.HasDefinesStandard = false; 
        Level.HasDefaultAnswerInE2Q = false; 
        Level.TableQ2A = null; 
        Level.EntityIDColQ2A = null; 
        Level.HasLeadTime = false; 
        Level.SPDeleteGroup = null; 
        Level.SPDeleteQuestion = null; 
        Level.SPDeleteAnswer = null; 
        Level.SPDeleteE2Q = null; 
        Level.SPDeleteQ2A = null; 
        Level.SPAddEditGroup = "AddEditWrappingQAGroup"; 
        Level.SPAddEditQuestion = null; 
        Level.SPAddEditAnswer = null; 
        Level.SPAddEditE2Q = null; 
        Level.SPAddEditQ2A = null; 
        Level.SPEntityParameter = "@GroupID"; 
        Level.HasIncludeInGCPrefs = false; 
        Level.QuestionAssignmentAllowed = false; 
        Level.TableGroupIDEntity = "GroupID"; 
        Level.TableGroupIDEntityType = SqlDbType.Int; 
        Level.TableGroupNameEntity = "DisplayName"; 
        Level.TableGroupOrderEntity = "GroupOrder"; 
        Level.SubQuestionLevels = new List<QuestionLevel>(); 
        Level.TableDefaultExpandedStateType = SqlDbType.TinyInt; 
        Level.HasQuestionExtraFields = true; 
      WindowQuestions.SubQuestionLevels.Add(Level); 
      // At this point WindowQuestions.SubQuestionLevels holds exactly three entries.
      WrappingParentGroup = Level;

    #endregion 
    #endregion 
    } 

    /// <summary>
    /// Builds the wrapping level with one object initializer. It matches WindowQuestions in shape
    /// but turns off PreserveOnTransform, RequireAllSelected, CommonLogicValue, DeleteGlass and
    /// DefinesStandard, and its SubQuestionLevels stays empty.
    /// </summary>
    private static void ConstructWrappingQuestion() {

      WrappingQuestions = new QuestionLevel() {
        DisplayName = Strings.WrappingQuestions, 
        EntityNamePlural = Strings.Wrappings, 
        HasEntities = true, 
        HasQuestionGroups = true, 
        TableGroup = "WrappingQuestionGroups", 
        TableQuestion = "WrappingQuestions",
        HasPreserveOnTransform = false, 
        HasAllowDrawingPreview = true, 
        HasRequireAllSelected = false, 
        HasLayoutQuestionType = false, 
        HasDeleteGlass = false, 
        HasCommonLogicValue = false, 
        HasShowInDEC = false, 
        HasCausesRedraw = true, 
        HasExcludeFromHash = true, 
        HasUnansweredStopType = true,
        HasCallQuestionChangeLogic = true, 
        HasDefaultAnswerInQ = false, 
        LockType = LockTypes.WrappingQuestionAssignment, 
        TableAnswer = "WrappingAnswers", 
        HasCustomReportValue = true, 
        TableE2Q = "WrapToQuestions", 
        EntityIDColE2Q = "WrapID",
        HasDefinesStandard = false, 
        HasDefaultAnswerInE2Q = true, 
        TableQ2A = "WrapQuestionsToAnswers", 
        EntityIDColQ2A = "WrapID", 
        HasLeadTime = true, 
        SPDeleteGroup = "RemoveWrappingQuestionGroup",
        SPDeleteQuestion = "RemoveWrappingQuestion", 
        SPDeleteAnswer = "RemoveWrappingAnswer", 
        SPDeleteE2Q = "RemoveWrapToQuestion", 
        SPDeleteQ2A = "RemoveWrapQuestionToAnswer", SPAddEditGroup = "AddEditWrappingQuestionGroup",
        SPAddEditQuestion = "AddEditWrappingQuestion", 
        SPAddEditAnswer = "AddEditWrappingAnswer", 
        SPAddEditE2Q = "AddEditWrapToQuestion", 
        SPAddEditQ2A = "AddEditWrapQuestionToAnswer", 
        SPEntityParameter = "@WrapID",
        HasIncludeInGCPrefs = true, 
        QuestionAssignmentAllowed = true, 
        TableGroupIDEntity = "GroupID", 
        TableGroupIDEntityType = System.Data.SqlDbType.UniqueIdentifier, 
        TableGroupNameEntity = "GroupName", 
        TableGroupOrderEntity = "GroupOrder", 
        TableDefaultExpandedStateType = SqlDbType.TinyInt, 
        SubQuestionLevels = new List<QuestionLevel>(), 
        UsesInfoLinks = true, 
        UsesQuestionMarketingText = true, 
        QuestionMarketingTextColumnName = "InfoLinkToolTipMessage", 
        HasQuestionExtraFields = true, 
        ExtraFieldType = QuestionExtraFieldType.Wrapping,
        ChangeControlObjectType = ChangeControlObjectTypes.QuestionsWrapping };
    }


    #region Grille 
    /// <summary>
    /// Grille application level: it has no question groups, so the group table and both group
    /// procedures stay null. Along with GrillePatternQuestions, it is one of only two levels with
    /// HasShowInDEC true.
    /// </summary>
    private static void ConstructGrilleAppQuestion() {
      GrilleAppQuestions = new QuestionLevel() { 
        DisplayName = Strings.GrilleAppQuestions, 
        EntityNamePlural = Strings.GrilleApps, 
        HasEntities = true, 
        HasQuestionGroups = false, 
        TableGroup = null, 
        TableQuestion = "GrilleAppQuestion",
        HasPreserveOnTransform = false, 
        HasAllowDrawingPreview = true, 
        HasRequireAllSelected = false, 
        HasLayoutQuestionType = false, 
        HasDeleteGlass = false, 
        HasCommonLogicValue = false, 
        HasShowInDEC = true, 
        HasCausesRedraw = false, 
        HasExcludeFromHash = true, 
        HasUnansweredStopType = true, 
        HasCallQuestionChangeLogic = true, 
        HasDefaultAnswerInQ = false, 
        LockType = LockTypes.GrilleAppQuestionAssignment, 
        TableAnswer = "GrilleAppAnswer",
        HasCustomReportValue = true, 
        TableE2Q = "GrilleAppToQuestion", 
        EntityIDColE2Q = "GAI", 
        HasDefinesStandard = false, 
        HasDefaultAnswerInE2Q = false,
        TableQ2A = "GrilleAppQuestionToAnswer", 
        EntityIDColQ2A = "GAI", 
        HasLeadTime = false, 
        SPDeleteQuestion = "RemoveGrilleAppQuestion", 
        SPDeleteAnswer = "RemoveGrilleAppAnswer", 
        SPDeleteE2Q = "RemoveGrilleAppToQuestion", 
        SPDeleteQ2A = "RemoveGrilleAppQuestionToAnswer",
        SPAddEditQuestion = "AddEditGrilleAppQuestion", 
        SPAddEditAnswer = "AddEditGrilleAppAnswer",
        SPAddEditE2Q = "AddEditGrilleAppToQuestion",
        SPAddEditQ2A = "AddEditGrilleAppQuestionToAnswer",
        
        SPEntityParameter = "@GAI", 
        HasIncludeInGCPrefs = true,
        QuestionAssignmentAllowed = true, 
        TableGroupIDEntity = "GroupID", 
        TableGroupIDEntityType = System.Data.SqlDbType.UniqueIdentifier, 
        TableGroupNameEntity = "GroupName", 
        TableGroupOrderEntity = "GroupOrder",
        TableDefaultExpandedStateType = SqlDbType.TinyInt, 
        SubQuestionLevels = new List<QuestionLevel>(), 
        HasQuestionExtraFields = true, 
        ExtraFieldType = QuestionExtraFieldType.GrilleAppQuestion, 
        UsesInfoLinks = false, 
        UsesQuestionMarketingText = true, 
        QuestionMarketingTextColumnName = "InfoLinkToolTipMessage", 
        ChangeControlObjectType = ChangeControlObjectTypes.QuestionsGrilleApp 
      }; 
    }

    /// <summary>
    /// Mirrors GrilleAppQuestions, but turns off drawing preview and IncludeInGCPrefs, and assigns
    /// DoesLevelSupportGlobalChangesAndPreferences false. That makes it the only non-dimension
    /// entity level other than Room and ProductList that reports false there.
    /// </summary>
    private static void ConstructGrillePatternQuestion() {
      GrillePatternQuestions = new QuestionLevel() { 
        DisplayName = Strings.GrillePatternQuestions, 
        EntityNamePlural = Strings.GrillePatterns, 
        HasEntities = true, 
        HasQuestionGroups = false, 
        TableGroup = null, 
        TableQuestion = "GrillePatternQuestion",
        HasPreserveOnTransform = false, 
        HasAllowDrawingPreview = false, 
        HasRequireAllSelected = false, 
        HasLayoutQuestionType = false, 
        HasDeleteGlass = false, 
        HasCommonLogicValue = false, 
        HasShowInDEC = true, 
        HasCausesRedraw = false, 
        HasExcludeFromHash = true, 
        HasUnansweredStopType = true, 
        HasCallQuestionChangeLogic = true, 
        HasDefaultAnswerInQ = false, 
        LockType = LockTypes.GrillePatternQuestionAssignment, 
        TableAnswer = "GrillePatternAnswer",
        HasCustomReportValue = true, 
        TableE2Q = "GrillePatternToQuestion", 
        EntityIDColE2Q = "GPI", 
        HasDefinesStandard = false, 
        HasDefaultAnswerInE2Q = false,
        TableQ2A = "GrillePatternQuestionToAnswer", 
        EntityIDColQ2A = "GPI", 
        HasLeadTime = false, 
        SPDeleteQuestion = "RemoveGrillePatternQuestion", 
        SPDeleteAnswer = "RemoveGrillePatternAnswer", 
        SPDeleteE2Q = "RemoveGrillePatternToQuestion", 
        SPDeleteQ2A = "RemoveGrillePatternQuestionToAnswer",
        SPAddEditQuestion = "AddEditGrillePatternQuestion", 
        SPAddEditAnswer = "AddEditGrillePatternAnswer",
        SPAddEditE2Q = "AddEditGrillePatternToQuestion",
        SPAddEditQ2A = "AddEditGrillePatternQuestionToAnswer",
        
        SPEntityParameter = "@GPI", 
        HasIncludeInGCPrefs = false,
        QuestionAssignmentAllowed = true, 
        TableGroupIDEntity = "GroupID", 
        TableGroupIDEntityType = System.Data.SqlDbType.UniqueIdentifier, 
        TableGroupNameEntity = "GroupName", 
        TableGroupOrderEntity = "GroupOrder",
        TableDefaultExpandedStateType = SqlDbType.TinyInt, 
        SubQuestionLevels = new List<QuestionLevel>(), 
        HasQuestionExtraFields = true, 
        ExtraFieldType = QuestionExtraFieldType.GrillePatternQuestion, 
        DoesLevelSupportGlobalChangesAndPreferences = false,
        UsesInfoLinks = true, 
        UsesQuestionMarketingText = true, 
        QuestionMarketingTextColumnName = "InfoLinkToolTipMessage",
        ChangeControlObjectType = ChangeControlObjectTypes.QuestionsGrillePatterns }; 
    }
    #endregion 
    /// <summary>
    /// Window set layout level: the only level with HasLayoutQuestionType true. It uses an Int
    /// group ID type even though TableGroup is null.
    /// </summary>
    private static void ConstructWindowSetLayoutQuestion() {
      #region Window Sets 
      WindowSetLayoutQuestions = new QuestionLevel() { 
        DisplayName = Strings.WindowSetLayoutQuestions, 
        EntityNamePlural = Strings.WindowSets, 
        HasEntities = true, 
        HasQuestionGroups = false, 
        TableGroup = null, 
        TableQuestion = "LayoutQuestions", 
        HasPreserveOnTransform = false, 
        HasAllowDrawingPreview = false, 
        HasRequireAllSelected = false, 
        HasLayoutQuestionType = true, 
        HasDeleteGlass = false, 
        HasCommonLogicValue = false, 
        HasShowInDEC = false, 
        HasCausesRedraw = false, 
        HasExcludeFromHash = false, 
        HasUnansweredStopType = false, 
        HasCallQuestionChangeLogic = true, 
        HasDefaultAnswerInQ = false, 
        LockType = LockTypes.LayoutQuestionAssignment, 
        TableAnswer = "LayoutAnswers", 
        HasCustomReportValue = false, 
        TableE2Q = "WindowSetsToLayoutQuestions", 
        EntityIDColE2Q = "WindowSetID", 
        HasDefinesStandard = false, 
        HasDefaultAnswerInE2Q = true, 
        TableQ2A = "LayoutQuestionsToAnswers", 
        EntityIDColQ2A = "WindowSetID", 
        HasLeadTime = false, 
        SPDeleteQuestion = "RemoveLayoutQuestion", 
        SPDeleteAnswer = "RemoveLayoutAnswer", 
        SPDeleteE2Q = "RemoveWindowSetToLayoutQuestion", 
        SPDeleteQ2A = "RemoveLayoutQuestionToAnswer",
        SPAddEditQuestion = "AddEditLayoutQuestion", 
        SPAddEditAnswer = "AddEditLayoutAnswer", 
        SPAddEditE2Q = "AddEditWindowSetToLayoutQuestion", 
        SPAddEditQ2A = "AddEditLayoutQuestionToAnswer", 
        SPEntityParameter = "@WindowSetID",
        HasIncludeInGCPrefs = false, 
        QuestionAssignmentAllowed = true, 
        TableGroupIDEntity = "GroupID", 
        TableGroupIDEntityType = System.Data.SqlDbType.Int, 
        TableGroupNameEntity = "GroupName", 
        TableGroupOrderEntity = "GroupOrder",
        TableDefaultExpandedStateType = SqlDbType.TinyInt, 
        SubQuestionLevels = new List<QuestionLevel>(), 
        UsesInfoLinks = true, 
        UsesQuestionMarketingText = true, 
        QuestionMarketingTextColumnName = "InfoLinkToolTipMessage", 
        HasQuestionExtraFields = true, 
        ExtraFieldType = QuestionExtraFieldType.WindowsetLayout,
        ChangeControlObjectType = ChangeControlObjectTypes.QuestionsWindowset, }; 
      #endregion 
    }
    #region Extensible Mull 
    /// <summary>
    /// Mull level: it uses integer question and answer IDs and the "ConvertUOM" column. It and
    /// RoomQuestions are the only levels with HasDefaultAnswerInQ true. It never assigns
    /// UsesQuestionMarketingText or QuestionMarketingTextColumnName, so these read false and null.
    /// </summary>
    private static void ConstructExtensibleMullQuestion() {
      ExtensibleMullQuestions = new QuestionLevel() { 
        DisplayName = Strings.MullQuestions, 
        EntityNamePlural = Strings.Mulls, 
        HasEntities = true, 
        HasQuestionGroups = false, 
        TableGroup = null, 
        TableQuestion = "MullQuestions", 
        IsQuestionIDInt = true, 
        UOMConversionCol = "ConvertUOM", 
        HasPreserveOnTransform = false, 
        HasAllowDrawingPreview = true, 
        HasRequireAllSelected = false, 
        HasLayoutQuestionType = false, 
        HasDeleteGlass = false, 
        HasCommonLogicValue = false, 
        HasShowInDEC = false, 
        HasCausesRedraw = true, 
        HasExcludeFromHash = false, 
        HasUnansweredStopType = false, 
          HasCallQuestionChangeLogic = true, 
        HasDefaultAnswerInQ = true, 
        LockType = LockTypes.MullQuestionAssignment, 
        TableAnswer = "MullAnswers",
        IsAnswerIDInt = true, 
        HasCustomReportValue = true, 
        TableE2Q = "MullsToMullQuestions", 
        EntityIDColE2Q = "MullID", 
        HasDefinesStandard = false, 
        HasDefaultAnswerInE2Q = false,
        TableQ2A = "MullQuestionsToMullAnswers", 
        EntityIDColQ2A = "MullID", 
        HasLeadTime = false, 
        SPDeleteQuestion = "RemoveMullQuestion", 
        SPDeleteAnswer = "RemoveMullAnswer", 
        SPDeleteE2Q = "RemoveMullsToMullQuestions", 
        SPDeleteQ2A = "RemoveMullQuestionsToMullAnswers",
        SPAddEditQuestion = "AddEditMullQuestions", 
        SPAddEditAnswer = "AddEditMullAnswers",
        SPAddEditE2Q = "AddEditMullsToMullQuestions",
        SPAddEditQ2A = "AddMullQuestionToMullAnswer",
        
        SPEntityParameter = "@MullID", 
        HasIncludeInGCPrefs = true,
        QuestionAssignmentAllowed = true, 
        TableGroupIDEntity = "GroupID", 
        TableGroupIDEntityType = System.Data.SqlDbType.UniqueIdentifier, 
        TableGroupNameEntity = "GroupName", 
        TableGroupOrderEntity = "GroupOrder",
        TableDefaultExpandedStateType = SqlDbType.TinyInt, 
        SubQuestionLevels = new List<QuestionLevel>(), 
        HasQuestionExtraFields = true, 
        ExtraFieldType = QuestionExtraFieldType.MullExtensibleQuestion,
        ChangeControlObjectType = ChangeControlObjectTypes.QuestionsMull }; 
    }
    #endregion
    #region Rooms 
    /// <summary>
    /// Room level: HasEntities is false, so the entity link table, its procedures and
    /// SPEntityParameter are all null. It still names a question-to-answer table and its
    /// procedures, with EntityIDColQ2A null.
    /// </summary>
    private static void ConstructRoomQuestion() {
      RoomQuestions = new QuestionLevel() { 
        DisplayName = Strings.RoomQuestions, 
        EntityNamePlural = Strings.Rooms, 
        HasEntities = false, 
        HasQuestionGroups = false, 
        TableGroup = null, 
        TableQuestion = "RoomQuestions", 
        IsQuestionIDInt = true, 
        UOMConversionCol = "ConvertUOM", 
        HasPreserveOnTransform = false, 
        HasAllowDrawingPreview = false, 
        HasRequireAllSelected = false, 
        HasLayoutQuestionType = false, 
        HasDeleteGlass = false, 
        HasCommonLogicValue = false, 
        HasShowInDEC = false, 
        HasCausesRedraw = false, 
        HasExcludeFromHash = false, 
        HasUnansweredStopType = true,
        HasCallQuestionChangeLogic = false, 
        HasDefaultAnswerInQ = true, 
        LockType = LockTypes.RoomQuestionAssignment, 
        TableAnswer = "RoomAnswers", 
        IsAnswerIDInt = true,
        HasCustomReportValue = false, 
        TableE2Q = null, 
        EntityIDColE2Q = null, 
        HasDefinesStandard = false, 
        HasDefaultAnswerInE2Q = false, 
        TableQ2A = "RoomQuestionsToRoomAnswers", 
        EntityIDColQ2A = null, 
        HasLeadTime = false, 
        SPDeleteQuestion = "RemoveRoomQuestion", 
        SPDeleteAnswer = "RemoveRoomAnswer", 
        SPDeleteE2Q = null, 
        SPDeleteQ2A = "RemoveRoomQuestionsToRoomAnswers",
        SPAddEditQuestion = "AddEditRoomQuestions", 
        SPAddEditAnswer = "AddEditRoomAnswers",
        SPAddEditE2Q = null,
        SPAddEditQ2A = "AddRoomQuestionToRoomAnswer",
        
        SPEntityParameter = null, 
        HasIncludeInGCPrefs = false,
        QuestionAssignmentAllowed = true, 
        TableGroupIDEntity = "GroupID", 
        TableGroupIDEntityType = System.Data.SqlDbType.UniqueIdentifier, 
        TableGroupNameEntity = "GroupName", 
        TableGroupOrderEntity = "GroupOrder",
        TableDefaultExpandedStateType = SqlDbType.TinyInt, 
        SubQuestionLevels = new List<QuestionLevel>(), 
        HasQuestionExtraFields = false, 
        DoesLevelSupportGlobalChangesAndPreferences = false,
        ChangeControlObjectType = ChangeControlObjectTypes.QuestionsRoom }; 
    }
    #endregion 

    private static void ConstructWindowSetDimension() {
      #region Window Set Dimension       
      WindowSetDimensions = new QuestionLevel() { 
        DisplayName = Strings.WindowSetDimensions, 
        EntityNamePlural = Strings.WindowSets, 
        QuestionIDColumnName = "DimensionID", 
        HasEntities = true, 
        HasDefinesStandard = false,
        DoesLevelSupportGlobalChangesAndPreferences = false, 
        LockType = LockTypes.WindowSetDimensionAssignment, 
        TableE2Q = "WindowSetsToDimensions", 

        TableQuestion = "Dimensions", QuestionOrderColumnName = "DimensionOrder", 
        TableAnswer = "DimensionAnswers", TableQ2AIDColumnName = "DimensionID", 
        UOMConversionCol = "UOMConvert", TableQ2A = "DimensionsToDimensionAnswers",
        EntityIDColQ2A = "WindowSetID", EntityIDColE2Q = "WindowSetID",
        EntityQuestionIDColE2Q = "DimensionID", QuestionTableMeasurementTypeColumnValue = 2, 
        QuestionTableLockedColumnValue = 0, ConCheckColumnName = "@ConsistencyCheck", 
        ConCheckLockedColumnName = "@ConsistencyCheckLockedForExternal", 
        SPAddEditDeleteQuestionParameter = "@DimensionID", SPAddEditQuestion = "AddEditDimensions",
        SPDeleteQuestion = "RemoveDimensions", SPAddEditAnswer = "AddEditDimensionAnswers", 
        SPDeleteAnswer = "RemoveDimensionAnswers",  SPDeleteE2Q = "RemoveWindowsetsToDimensions", 
        SPDeleteQ2A = "RemoveDimensionsToDimensionAnswers", SPAddEditE2Q = "AddWindowsetsToDimensions", 
        SPAddEditQ2A = "AddDimensionsToDimensionAnswers", SPEntityParameter = "@WindowsetID", 
        QuestionAssignmentAllowed = true, DoesTableAnswerHaveStringValueColumn = false, 
        HasCommonLogicValue = true, HasUnansweredStopType = true,SubQuestionLevels = new List<QuestionLevel>(), 
        TableDefaultExpandedStateType = SqlDbType.TinyInt, UsesInfoLinks = true, 
        UsesQuestionMarketingText = true, QuestionMarketingTextColumnName = "InfoLinkToolTipMessage", 
        HasQuestionExtraFields = true, ExtraFieldType = QuestionExtraFieldType.WindowsetDimension, 
        AnswerValueNumericIsRequired = true, IsDimension = true, 
        ChangeControlObjectType = ChangeControlObjectTypes.QuestionsWindowsetDimensions, };       
      #endregion 
    }

    /// <summary>
    /// Window dimension level: same shape as WindowSetDimensions over the window tables. It adds
    /// HasRequireAllSelected and the group name and order entities, but leaves TableGroupIDEntity
    /// null.
    /// </summary>
    private static void ConstructWindowDimension() {
      #region Window Dimension  
      WindowDimensions = new QuestionLevel() { 
        DisplayName = Strings.WindowDimensions,
        LockType = LockTypes.WindowDimensionAssignment,
        EntityNamePlural = Strings.Windows,
        TableQuestion = "WindowDimensions",
        QuestionOrderColumnName = "DimensionOrder",
        QuestionIDColumnName = "DimensionID",
        HasEntities = true,
        HasDefinesStandard = false,
        TableAnswer = "WindowDimensionAnswers",
        TableQ2A = "WindowDimensionsToDimensionAnswers",
        TableGroupNameEntity = "DisplayName",
        TableGroupOrderEntity = "GroupOrder",
        UOMConversionCol = "UOMConvert",
        TableQ2AIDColumnName = "DimensionID",
        TableE2Q = "WindowsToDimensions",
        EntityIDColE2Q = "WindowID",
        EntityIDColQ2A = "WindowID",
        EntityQuestionIDColE2Q = "DimensionID",
        DoesLevelSupportGlobalChangesAndPreferences = false, 
        QuestionTableMeasurementTypeColumnValue = 2,
        QuestionTableLockedColumnValue = 0, ConCheckColumnName = "@ConsistencyCheck",
        ConCheckLockedColumnName = "@ConsistencyCheckLockedForExternal", SPAddEditDeleteQuestionParameter = "@DimensionID",
        SPAddEditQuestion = "AddEditWindowDimensions", SPDeleteQuestion = "RemoveWindowDimensions",
        SPAddEditAnswer = "AddEditWindowDimensionAnswers", SPDeleteAnswer = "RemoveWindowDimensionAnswers",
        SPDeleteE2Q = "RemoveWindowsToDimensions", SPDeleteQ2A = "RemoveWindowDimensionsToDimensionAnswers",
        SPAddEditE2Q = "AddWindowsToDimensions", SPAddEditQ2A = "AddWindowDimensionsToWindowDimensionAnswers", SPEntityParameter = "@WindowID",
        TableGroupIDEntityType = System.Data.SqlDbType.Int, HasCommonLogicValue = true, HasUnansweredStopType = true,
        QuestionAssignmentAllowed = true,  SubQuestionLevels = new List<QuestionLevel>(),  
        TableDefaultExpandedStateType = SqlDbType.TinyInt, UsesInfoLinks = true, 
        UsesQuestionMarketingText = true, QuestionMarketingTextColumnName = "InfoLinkToolTipMessage",
        DoesTableAnswerHaveStringValueColumn = false, HasRequireAllSelected = true, HasQuestionExtraFields = true, 
        ExtraFieldType = QuestionExtraFieldType.WindowDimension, AnswerValueNumericIsRequired = true, 
        IsDimension = true, ChangeControlObjectType = ChangeControlObjectTypes.QuestionsWindowDimensions };       
      #endregion 
    }

    /// <summary>
    /// Product list level. It clears most of the features that start true and is the only level
    /// that leaves SubQuestionLevels unassigned, so that property reads null here. It is also the
    /// only level that sets HasHoverTextInAnswerTable, and both hover and marketing text read from
    /// "HelpText".
    /// </summary>
    private static void ConstructProductListQuestion() {


      #region Product List Question 
      ProductListQuestions = new QuestionLevel() {
        DisplayName = Strings.ProductListQuestions, 
        EntityNamePlural = Strings.ProductLists,
        QuestionOrderColumnName = Default_QuestionOrder_ColumnName,
        HasEntities = true, 
        HasAnswerValueNumeric = false, 
        HasVisible = false, 
        HasConvertUOMOnDisplay = false, 
        HasImageFile = true, 
        HasIncludeInAttr = false, 
        HasHelpDesc = false, 
        HasInfoLinkIconInfo = false,
        HasConsistencyCheck = false,
        HasConsistencyCheckLock = false,
        HasQuestionType = false, 
        HasNewQuestionButton = false, 
        TableGroup = null, 
        DoesTableAnswerHaveStringValueColumn = false, 
        DoesLevelSupportGlobalChangesAndPreferences = false,
        UsesQuestionMarketingText = true,
        HasHoverTextInAnswerTable = true, 
        HoverTextAnswerColumnName = "HelpText", 
        QuestionMarketingTextColumnName = "HelpText",
        LockType = LockTypes.ProductListQuestionAssignment,
        TableQuestion = "ProductListQuestions", 
        TableAnswer = "ProductListAnswers", 
        TableE2Q = "ProductListToProductListQuestions",
        EntityIDColE2Q = "ProductListID", 
        TableQ2A = "ProductListQuestionsToAnswers", 
        EntityIDColQ2A = "ProductListID", 
        SPDeleteQuestion = "RemoveProductListQuestion", 
        SPDeleteAnswer = "RemoveProductListAnswer", 
        SPDeleteE2Q = "RemoveProductListQuestionToProductList", 
        SPDeleteQ2A = "RemoveProductListAnswerToProductList",
        SPAddEditQuestion = "AddEditProductListQuestion", 
        SPAddEditAnswer = "AddEditProductListAnswer",
        SPAddEditE2Q = "AddEditProductListToProductListQuestion",
        SPAddEditQ2A = "AddEditProductListQuestionsToAnswers",

        SPEntityParameter = "@ProductListID",
        QuestionAssignmentAllowed = true, 
        TableDefaultExpandedStateType = SqlDbType.TinyInt,
        UsesInfoLinks = true,
        ChangeControlObjectType = ChangeControlObjectTypes.ProductListQuestions }; 
      #endregion 
    }

    private static void ConstructWindowGroupDimension() {
      #region Window Group Dimension       
      WindowGroupDimensions = new QuestionLevel() { 
        DisplayName = Strings.WindowGroupDimensions, 
        EntityNamePlural = Strings.WindowGroups, 
        QuestionIDColumnName = "DimensionID", 
        HasEntities = true, 
        HasDefinesStandard = false,
        DoesLevelSupportGlobalChangesAndPreferences = false, 
        LockType = LockTypes.WindowGroupDimensionAssignment, 
        TableE2Q = "WindowGroupsToDimensions", 
        TableQuestion = "WindowGroupDimensions", QuestionOrderColumnName = "DimensionOrder",
        TableAnswer = "WindowGroupDimensionAnswers", TableQ2AIDColumnName = "DimensionID", 
        UOMConversionCol = "UOMConvert", TableQ2A = "WindowGroupDimensionsToDimensionAnswers",
        EntityIDColQ2A = "WindowGroupID", EntityIDColE2Q = "WindowGroupID",
        EntityQuestionIDColE2Q = "DimensionID", QuestionTableMeasurementTypeColumnValue = 2, 
        QuestionTableLockedColumnValue = 0, ConCheckColumnName = "@ConsistencyCheck", 
        ConCheckLockedColumnName = "@ConsistencyCheckLockedForExternal", 
        SPAddEditDeleteQuestionParameter = "@DimensionID", SPAddEditQuestion = "AddEditWindowGroupDimensions",
        SPDeleteQuestion = "RemoveWindowGroupDimensions", SPAddEditAnswer = "AddEditWindowGroupDimensionAnswers", 
        SPDeleteAnswer = "RemoveWindowGroupDimensionAnswers",  SPDeleteE2Q = "RemoveWindowGroupsToDimensions", 
        SPDeleteQ2A = "RemoveWindowGroupDimensionsToDimensionAnswers", SPAddEditE2Q = "AddWindowGroupsToDimensions", 
        SPAddEditQ2A = "AddWindowGroupDimensionsToDimensionAnswers", SPEntityParameter = "@WindowGroupID", 
        QuestionAssignmentAllowed = true, DoesTableAnswerHaveStringValueColumn = false,
        HasConsistencyCheck = true, HasConsistencyCheckLock = true, 
        HasCommonLogicValue = true, HasUnansweredStopType = true,SubQuestionLevels = new List<QuestionLevel>(), 
        TableDefaultExpandedStateType = SqlDbType.TinyInt, UsesInfoLinks = true, 
        UsesQuestionMarketingText = true, QuestionMarketingTextColumnName = "InfoLinkToolTipMessage", 
        HasQuestionExtraFields = true, ExtraFieldType = QuestionExtraFieldType.WindowGroupDimension, 
        AnswerValueNumericIsRequired = true, IsDimension = true, 
        ChangeControlObjectType = ChangeControlObjectTypes.QuestionsWindowGroupDimensions, };     
      #endregion 
    }
  } 
}
