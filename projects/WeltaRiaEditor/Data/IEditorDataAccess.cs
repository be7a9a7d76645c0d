using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;
using System.Threading.Tasks;
using ZALDETIA.ClientDiscounts;
using TormeVex;
using TormeVex.Brands;
using TormeVex.CommonExceptions;
using TormeVex.MarketingTexts;
using TormeVex.NameValue;
using static TormeVex.NameValue.DiscountCode;
using TormeVex.NFRC;
using TormeVex.PKConformanceRules;
using TormeVex.ProductGroups;
using WeltaRia;
using WeltaRia.Discounts;
using WeltaRia.QuestionAnswerLogic.ManualMullMappings;
using WeltaRia.QuestionAnswerLogic.ProductListQuestionMapping;
using WeltaRia.QuestionAnswerLogic.StandardSizeRecommendation;
using WeltaRiaEditor.ClientDiscounts;
using WeltaRiaEditor.DoorModels;
using WeltaRiaEditor.ImportStepSets;
using WeltaRiaEditor.ManufacturerBrands;
using WeltaRiaEditor.ProductLists;
using WeltaRiaEditor.Templates;
using WeltaRiaNet.EntryDoors;
using WeltaRiaNet.EntryDoors.DoorEdml;
using WeltaRiaNet.EntryDoors.EDMLData;
using WeltaRiaNet.EntryDoors.EDMLData.DoorEdml;
using WeltaRiaNet.Grilles;
using WeltaRiaNet.Looks;
using ZALDETIA.PricingBom;
using ZALDETIA.Touchquote.Edit.Core.Models;

#nullable enable
namespace WeltaRiaEditor.Data
{
    /// <summary>
    /// Every implementation is disposable, so whoever creates one must dispose it when finished
    /// with it.
    /// </summary>
    public interface IEditorDataAccess : IDisposable
    {
        #region BrabeRen Connection
        /// <summary>
        /// Paradigm Plus Database Connection
        /// </summary>
        /// <value>returns db connection</value>
        string PPConnectionString { get; }

        /// <summary>
        /// Returns a new DbConnection that the caller owns and must dispose. Most other members
        /// take no connection, so callers only need this for work done outside the interface.
        /// </summary>
        DbConnection CreateBrabeRenConnection();
        #endregion

        #region BrabeRen Database Utility
        /// <summary>
        /// This method will call sp_ZALDETIAGetStandardPKType stored proc
        /// </summary>
        /// <returns>A string value of either Calnovio, Masterplus or Masterplus LP is returned</returns>
        StandardPKTypes StandardPKType { get; }

        /// <summary>
        /// This is a separate value from StandardPKVersion. The two version strings are not
        /// interchangeable.
        /// </summary>
        string DBAppVersion { get; }

        /// <summary>
        /// This method will read the version number of the Database as Version.ProductNumber.BuildNumber.Update Number
        /// </summary>
        /// <returns>A string containing the version </returns>
        string StandardPKVersion { get; }

        /// <summary>
        /// Returns a bool rather than a StandardPKTypes value. Callers that only need this yes/no
        /// answer can skip comparing against StandardPKType.
        /// </summary>
        bool IsCalnovioEnvironment();

        /// <summary>
        /// Kept apart from IsCalnovioEnvironment because a version 3 environment needs its own
        /// check. A true from the general check does not imply a true here.
        /// </summary>
        bool IsCalnovioEnvironmentVersion3();
        #endregion

        #region PK Conformance Rules
        /// <summary>
        /// Gets a collection of rules defined for the current BrabeRen database that applies to the provided context. 
        /// </summary>
        /// <param name="activeOnly">True when only active rules should be returned.</param>
        /// <param name="context">The context the rules will be used in.</param>
        /// <returns>A collection of conformance roules.</returns>
        PKConformanceRuleList GetPKConformanceRules(bool activeOnly, AvailableRuleContexts context);

        /// <summary>
        /// Saves a collection of modified conformance rules that are currently stored in the database.
        /// </summary>
        /// <param name="rules">The conformance rules to update.</param>
        void UpdatePKConformanceRules(PKConformanceRuleList rules);

        /// <summary>
        /// Save PK Conformance Rule Results from PKConformanceRuleTestSession.
        /// </summary>
        /// <param name="ruleResults">List of PKConformanceRules loaded after RunAllRulesOnDemand.</param>
        /// <param name="userID">User Id of the current editor user.</param>
        /// <param name="brandID">Optional parameter that indicates a brand id that is being added during the current test session.</param>
        /// <param name="forHotfixDatabase">Indicates whether the test session to save is for the hotfix database.</param>
        void SavePKConformanceRuleResults(PKConformanceRuleList ruleResults, Guid userID, int? brandID, bool forHotfixDatabase);

        /// <summary>
        /// Unlike most members here, this one takes the BrabeRen connection as an argument. The
        /// caller supplies that connection and controls its lifetime, so the delete runs on
        /// whatever connection the caller already holds.
        /// </summary>
        void DeletePKConformanceRuleTestSession(int PKConformanceRuleTestSessionID, DbConnection BrabeRenConnection);

        /// <summary>
        /// Get PKConformanceRuleTestSessionList
        /// </summary>
        PKConformanceRuleTestSessionList GetPKConformanceRuleTestSessions();

        /// <summary>
        /// Loads a single session by its integer ID. GetPKConformanceRuleTestSessions loads the
        /// whole list.
        /// </summary>
        PKConformanceRuleTestSession GetPKConformanceRuleTestSession(int testSessionID);

        /// <summary>
        /// GetPKConformanceRuleResultsForTestSession
        /// </summary>
        /// <param name="PKConformanceRuleTestSessionID">used to retrieve PKConformanceRuleResults</param>
        PKConformanceRuleList GetPKConformanceRuleResultsForTestSession(int PKConformanceRuleTestSessionID);
        #endregion

        #region WindowCallSizeGroup
        /// <summary>
        /// Returns window-level groups. GetAllWindowsetCallSizeGroups returns the window set level
        /// in the same list type, so the list type alone does not say which level the groups belong
        /// to.
        /// </summary>
        WindowCallSizeGroupList GetAllWindowCallSizeGroups();

        /// <summary>
        /// Returns window set level groups in the same WindowCallSizeGroupList type that
        /// window-level groups use.
        /// </summary>
        WindowCallSizeGroupList GetAllWindowsetCallSizeGroups();

        /// <summary>
        /// isWindowLevel picks which level groupId belongs to. The same number can name different
        /// groups at the two levels.
        /// </summary>
        WindowCallSizeGroup GetCallSizeGroup(bool isWindowLevel, int groupId);

        /// <summary>
        /// isWindowLevel selects the level to search, and shortDescription is the value matched
        /// within it. Results come back as NameID pairs rather than full groups.
        /// </summary>
        List<NameID> GetCallSizeGroupsUsingCase(bool isWindowLevel, string shortDescription);

        /// <summary>
        /// isWindowLevel selects whether window or window set dimension answers are returned.
        /// </summary>
        List<DimensionAnswerClass> GetCallSizeDimensionAnswers(bool isWindowLevel);

        /// <summary>
        /// Each tuple pairs a Guid with an int. Item1 is the Guid and Item2 is the int.
        /// isWindowLevel selects the level the pairs are read from.
        /// </summary>
        List<Tuple<Guid, int>> GetDimensionAnswersUsedByCallSizeGroups(bool isWindowLevel);

        /// <summary>
        /// isWindowLevel decides which level the answer is stored under. Pass the same flag when
        /// reading it back with GetCallSizeDimensionAnswers.
        /// </summary>
        void AddDimensionAnswer(bool isWindowLevel, DimensionAnswerClass answer);

        /// <summary>
        /// targetDimensionFloatValue is nullable, so a mapping can be recorded without a target
        /// value. The group, the answer ID and the measurement type together identify the record.
        /// HasWindowDimensionAnswersToTargetDimensionValueRecord takes the same three.
        /// </summary>
        void AddWindowDimensionAnswersToTargetDimensionValue(
            WindowCallSizeGroup group,
            Guid callSizeAnswerID,
            float? targetDimensionFloatValue,
            Guid callSizeDimensionID,
            MeasurementTypes measurementType);

        /// <summary>
        /// Identifies the record by group, answer ID and measurement type, the same key used when
        /// it was added. A different measurement type refers to a different record.
        /// </summary>
        void DeleteWindowDimensionAnswersToTargetDimensionValue(WindowCallSizeGroup group, Guid answerID, MeasurementTypes measurementType);

        /// <summary>
        /// Saves a window or window set call size group, depending on whether the group is a window level group or window set level group. Returns True if
        /// the call size group is added or saved successfully.
        /// </summary>
        /// <param name="oGroup">The group to add.</param>
        /// <param name="editGroup">A value indicating whether this is an existing group that has been modified.</param>
        /// <returns>A value indicating whether the record was added or saved successfully.</returns>
        bool AddWindowCallSizeGroup(WindowCallSizeGroup oGroup, bool editGroup);

        /// <summary>
        /// Same contract as AddWindowCallSizeGroup, but for the window set level. editGroup
        /// separates saving an existing group from adding a new one, and the bool result reports
        /// success.
        /// </summary>
        bool AddWindowsetCallSizeGroup(WindowCallSizeGroup oGroup, bool editGroup);

        /// <summary>
        /// Takes the integer group ID rather than a WindowCallSizeGroup object.
        /// </summary>
        void DeleteCasesFromWindowDimensionAnswersToTargetDimensionValue(int iGroupID);

        /// <summary>
        /// Deletes at window level only. Window set groups go through DeleteWindowsetCallSizeGroup.
        /// </summary>
        void DeleteWindowCallSizeGroup(int groupId);

        /// <summary>
        /// Deletes at window set level only. Window groups go through DeleteWindowCallSizeGroup.
        /// </summary>
        void DeleteWindowsetCallSizeGroup(int groupId);

        /// <summary>
        /// isWindowLevel selects the level, and isWidth selects between width dimensions and the
        /// other dimensions.
        /// </summary>
        List<Guid> GetCallSizeDimensionIDs(bool isWindowLevel, bool isWidth);

        /// <summary>
        /// Links a window-level dimension to an answer. The window set counterpart is
        /// AddWindowsetDimensionToDimensionAnswer.
        /// </summary>
        void AddWindowDimensionToDimensionAnswer(Guid dimensionID, Guid answerID);

        /// <summary>
        /// Links a window set level dimension to an answer. The window-level counterpart is
        /// AddWindowDimensionToDimensionAnswer.
        /// </summary>
        void AddWindowsetDimensionToDimensionAnswer(Guid dimensionID, Guid answerID);

        /// <summary>
        /// Takes the same key as AddWindowDimensionAnswersToTargetDimensionValue, so it can be
        /// checked before adding with that key.
        /// </summary>
        bool HasWindowDimensionAnswersToTargetDimensionValueRecord(WindowCallSizeGroup group, Guid callSizeAnswerID, MeasurementTypes measurementType);
        #endregion

        #region Questions and Answers

        /// <summary>
        /// Gets a list of all categories for the Look Configurator
        /// </summary>
        /// <returns>A list of all RoomAnswers</returns>
        List<RoomAnswer> GetAllCategories();

        /// <summary>
        /// Gets all of the numberwide answers.
        /// </summary>
        /// <returns>A list of all Numberwide answers</returns>
        AnswerList GetAllNumberWideAnswers();

        /// <summary>
        /// Retrieves a counts of questions answer pairs for the given question level. For window and window set questions this count will include /excludes window and window set specific question answer
        /// pairs based on the query called.  Default applies general pair count.
        /// </summary>
        /// <param name="Level">Question level (Window, Window Set, Default - general question answer pairs)</param>
        /// <returns>List of FullQuestionGroup objects</returns>
        int GetCountOfQuestionAnswerPairs(QuestionLevel Level);

        /// <summary>
        /// Retrieves a list of all FullQuestionGroup objects in the BrabeRen Database
        /// </summary>
        /// <returns>List of FullQuestionGroup objects</returns>
        FullQuestionGroupList LoadAllQuestionGroups(QuestionLevel Level, bool LoadAssignments);

        /// <summary>
        /// Retrieves a list of all FullQuestion objects in the BrabeRen Database
        /// </summary>
        /// <returns>List of FullQuestion objects</returns>
        FullQuestionList LoadAllQuestions(QuestionLevel Level, bool LoadAssignments);

        /// <summary>
        /// The display name of a window question's group, with which the global preferences name a nomenclature's header
        /// </summary>
        /// <return>Name of the Group of Question passed in</return>
        string GetQuestionGroupNameForWindowQuestion(Guid questionID);

        /// <summary>
        /// Saves a collection of FullQuestionGroup objects in the BrabeRen Database overwriting any previous values
        /// </summary>
        /// <param name="Groups">The groups to save</param>
        void SaveQuestionGroups(QuestionLevel Level, FullQuestionGroupList Groups);

        /// <summary>
        /// Saves a collection of FullQuestion objects in the BrabeRen Database overwriting any previous values
        /// </summary>
        /// <param name="Questions">The questions to save</param>
        void SaveQuestions(QuestionLevel Level, FullQuestionList Questions);

        /// <summary>
        /// Both the Guid and the integer ID of the question are passed. Callers must hold both
        /// identifiers for the record, and level selects which question set is affected.
        /// </summary>
        void DeleteQuestionRecord(QuestionLevel level, Guid questionID, int questionIntID);

        /// <summary>
        /// As with DeleteQuestionRecord, both the Guid and the integer ID of the answer are
        /// required, and level selects which answer set is affected.
        /// </summary>
        void DeleteQuestionAnswerRecord(QuestionLevel level, Guid answerID, int answerIntID);

        #endregion

        #region Miscellaneous
        /// <summary>
        /// Retrieves a list of all QuestionExtraField objects in the BrabeRen Database
        /// </summary>
        /// <returns>List of QuestionExtraField objects</returns>
        List<QuestionExtraField> LoadAllQuestionExtraFields();

        /// <summary>
        /// The values belong to one extra field, identified by its integer ID.
        /// </summary>
        List<QuestionExtraFieldValue> GetQuestionExtraFieldValues(int ExtraFieldID);

        /// <summary>
        /// Returns a bool, unlike DeleteQuestionExtraFieldValues, which returns nothing. Callers
        /// can detect a delete that did not happen.
        /// </summary>
        bool DeleteQuestionExtraField(int ExtraFieldID);

        /// <summary>
        /// Adds the field definition only. Its values are added separately with
        /// AddQuestionExtraFieldValue.
        /// </summary>
        void AddQuestionExtraField(QuestionExtraField ExtraField);

        /// <summary>
        /// Removes every value of the field at once. Delete before re-adding a full value list, or
        /// the old values remain.
        /// </summary>
        void DeleteQuestionExtraFieldValues(int ExtraFieldID);

        /// <summary>
        /// Order is passed explicitly with each value, so the caller decides where the value sits
        /// in the list.
        /// </summary>
        void AddQuestionExtraFieldValue(int ExtraFieldID, string Value, int Order);

        /// <summary>
        /// Add and edit share one call. The question is identified by both its Guid and its integer
        /// ID, and Type together with FieldName select which extra value is written.
        /// </summary>
        void AddEditQuestionExtraValues(Guid QuestionID, QuestionExtraFieldType Type, string FieldName, string Value, int questionIntID);

        /// <summary>
        /// Identified by the question's Guid plus its integer ID, and by the question type.
        /// </summary>
        void DeleteQuestionExtraValues(Guid questionID, QuestionExtraFieldType questionType, int questionIntID);

        /// <summary>
        /// Returns values for one QuestionExtraFieldType only.
        /// </summary>
        QuestionExtraValueList GetQuestionExtraValues(QuestionExtraFieldType Type);
        #endregion

        #region Nomenclature
        /// <summary>
        /// Loads the all Nomenclature questions for a specified version.
        /// </summary>
        /// <param name="versionID">The version ID.</param>
        /// <returns>Question List</returns>
        FullQuestionList LoadAllNomenclatureQuestions(int versionID);

        /// <summary>
        /// Loads all nomenclature version back end names.
        /// </summary>
        /// <returns>List of Strings of Backend Names</returns>
        List<string> LoadAllNomenclatureVersions();

        /// <summary>
        /// Determines whether a NomenclatureVersion backend name exists.
        /// </summary>
        /// <param name="BackendName">Name of the backend.</param>
        /// <returns>Boolean value indicating whether the NomenclatureVersion backend name already exists</returns>
        bool DoesNomenclatureVersionBackendNameExist(string BackendName);

        /// <summary>
        /// Gets a list of nomenclature tree nodes and the answers associated with each node. Returns a dictionary
        /// with keys of the node IDs and values of the answer IDs. This includes window gallery records.
        /// </summary>
        /// <returns>A list of mappings from nomenclature tree nodes to the answer IDs. Includes window gallery records.</returns>
        Dictionary<int, HashSet<Guid>> GetNomenclatureTreeNodesToAnswers(int versionID);

        /// <summary>
        /// Saves a list of new nomenclature tree node mappings on the server.
        /// </summary>
        /// <param name="answerMappings">A list of Tuples where Item1 is the node ID and Item2 is the answer ID.</param>
        void SaveNewNomenclatureTreeNodeMappings(List<Tuple<int, Guid>> answerMappings, int versionID);

        /// <summary>
        /// Loads the all Nomenclature rules (Backend Definition) for a specified version.
        /// </summary>
        /// <param name="versionID">The version ID.</param>
        /// <returns>Rule List</returns>
        NomenclatureRuleList LoadNomenclatureRules(int versionID);

        /// <summary>
        /// Gets the barebones wrapping questions. Barebones qustions are stripped down
        /// versions of the full questions. These are just the question / answer IDs and the
        /// question / answer name.
        /// </summary>
        /// <param name="versionID">The version ID.</param>
        /// <returns>List of FullQuestionGroup</returns>
        FullQuestionGroupList LoadBareboneWrappingQuestions();

        /// <summary>
        /// Gets the barebones window questions. Barebones qustions are stripped down
        /// versions of the full questions. These are just the question / answer IDs and the
        /// question / answer name.
        /// </summary>
        /// <param name="versionID">The version ID.</param>
        /// <returns>List of FullQuestionGroup</returns>
        FullQuestionGroupList LoadBareboneWindowQuestions();

        /// <summary>
        /// Gets the barebones layout questions. Barebones qustions are stripped down
        /// versions of the full questions. These are just the question / answer IDs and the
        /// question / answer name.
        /// </summary>
        /// <param name="versionID">The version ID.</param>
        /// <returns>List of FullQuestionGroup</returns>
        IEnumerable<FullQuestionGroup> LoadBareboneLayoutQuestions();

        /// <summary>
        /// Gets the barebones grille questions. Barebones qustions are stripped down
        /// versions of the full questions. These are just the question / answer IDs and the
        /// question / answer name.
        /// </summary>
        /// <param name="versionID">The version ID.</param>
        /// <returns>List of FullQuestionGroup</returns>
        IEnumerable<FullQuestionGroup> LoadBareboneGrilleQuestions();

        /// <summary>
        /// Saves all Nomenclature rules (Backend definition) for a specified version.
        /// </summary>
        /// <param name="ruleList">List of Rules</param>
        /// <param name="versionID">The version ID</param>
        void SaveNomenclatureRules(NomenclatureRuleList ruleList, int versionID);

        /// <summary>
        /// Takes a list of integer rule IDs. An empty list names no rules.
        /// </summary>
        void DeleteNomenclatureRules(List<int> deletedIDList);

        /// <summary>
        /// Saves only the order of the rules for one version. The rules themselves are saved with
        /// SaveNomenclatureRules.
        /// </summary>
        void SaveNomenclatureRuleOrder(NomenclatureRuleList ruleList, int versionID);

        /// <summary>
        /// This method loads the nomenclature version to window sets.
        /// </summary>
        /// <param name="versionID">The nomenclature versionID</param>
        /// <returns>Returns a NameIDList</returns>
        NameIDList GetNomenclatureVersionsToWindowSets(int versionID);

        /// <summary>
        /// This method saves window sets to nomenclature versions.
        /// </summary>
        /// <param name="versionID">The nomenclature versionID.</param>
        /// <param name="delete">The mapping IDs to delete.</param>
        /// <param name="addOrUpdate">The windowsets to add or update</param>
        void SaveNomenclatureVersionsToWindowSets(int versionID, List<int> delete, NameIDList addOrUpdate);

        /// <summary>
        /// Loads the nomenclature by its backend name.
        /// </summary>
        /// <param name="strBackendName">Backend name.</param>
        /// <returns>A <see cref="Nomenclature"/> or null if not found.</returns>
        Nomenclature LoadNomenclature(string strBackendName);

        /// <summary>
        /// This method loads a nomenclature version by the Id.
        /// </summary>
        /// <param name="nVersionID">Unique nomenclature version Id.</param>
        /// <returns>Returns NomenclatureVersion</returns>
        NomenclatureVersion LoadNomenclatureVersion(int nVersionID);

        /// <summary>
        /// This method loads a nomenclature version by the Id.
        /// </summary>
        /// <param name="strBackendName">Unique nomenclature version backend name.</param>
        /// <returns>Returns NomenclatureVersion</returns>
        NomenclatureVersion LoadNomenclatureVersion(string strBackendName);

        /// <summary>
        /// This method loads questions and answers for nomenclature version.
        /// </summary>
        /// <param name="nNomenclatureID">The nomenclature version ID to query by</param>
        /// <returns>Returns FullQuestionList</returns>
        FullQuestionList LoadAllNomenclatureWindowQuestions(int nNomenclatureID);

        /// <summary>
        /// This method loads a list of questions with their answers from a windowset.
        /// </summary>
        /// <param name="nWindowsetID">Windowset ID.</param>
        /// <param name="includeUnansweredAnswer">True if the 'Unanswered' answer should be included.</param>
        /// <returns>A <see cref="FullQuestionList"/>.</returns>
        FullQuestionList LoadAllWindowsetWindowQuestions(int nWindowsetID, bool includeUnansweredAnswer);

        /// <summary>
        /// This method gets the nomenclature ID from the backend name.
        /// </summary>
        /// <returns>Returns a NomenclatureList</returns>
        List<Nomenclature> LoadAllNomenclatures();

        /// <summary>
        /// This method creates new Questions and Answers from the Window_* tables.
        /// </summary>
        /// <param name="nNomenclatureID">The Nomenclature ID to source the Questions and Answers.</param>
        /// <param name="nVersionID">The Version ID for query.</param>
        void SaveNewVersionQuestionsAndAnswers(int nNomenclatureID, int nVersionID);

        /// <summary>
        /// If the nomenclature already exists, it updates the backend name and description. Otherwise, it creates a new nomenclature.
        /// </summary>
        /// <param name="nomenclature"><see cref="Nomenclature"/> to save.</param>
        void SaveNomenclature(Nomenclature nomenclature);

        /// <summary>
        /// This method saves a newly created version.
        /// </summary>
        /// <param name="oNewVersion">The Nomenclature Version to save</param>
        /// <param name="ImportVersion">If true, import existing window and windowset links.</param>
        /// <returns>Returns the nomenclature version ID.</returns>
        int SaveNomenclatureVersion(NomenclatureVersion oNewVersion, bool ImportVersion);

        /// <summary>
        /// This method deletes all NomenclatureVersion to Question to Answer records.
        /// </summary>
        /// <param name="nVersionID">The versionID to query by</param>
        /// <returns>Boolean value.</returns>
        bool DeleteNomenclatureVersionQuestionToAnswer(int nVersionID);

        /// <summary>
        /// This method saves the NomenclatureVersion to Question to Answer mapping records.
        /// </summary>
        /// <param name="nVersionID">The versionID to query by.</param>
        /// <param name="gQuestionID">The QuestionID to save</param>
        /// <param name="gAnswerID">The AnswerID to save</param>
        /// <returns>Boolean value.</returns>
        bool SaveNomenclatureVersionQuestionToAnswer(int nVersionID, Guid gQuestionID, Guid gAnswerID);

        /// <summary>
        /// This method Saves a Nomenclature Question to the database.
        /// </summary>
        /// <param name="oRule">The NomeclatureRule rule to save</param>
        /// <returns>Boolean value.</returns>
        bool SaveNomenclatureQuestion(NomenclatureRule oRule);

        /// <summary>
        /// This method Saves a Nomenclature Answer to the database.
        /// </summary>
        /// <param name="oRule">The NomeclatureRule rule to save</param>
        /// <returns>Boolean value.</returns>
        bool SaveNomenclatureAnswer(NomenclatureRule oRule);

        /// <summary>
        /// This method cleans up the Question and Answer changes made to the database in support of
        /// the Nomencalture feature.
        /// </summary>
        /// <param name="nVersionID">The versionID to query and update by</param>
        void CleanupNomenclatureQandA(int nVersionID);

        /// <summary>
        /// copies the Nomenclature version data from pervious version.
        /// </summary>
        /// <param name="nNomenclatureID">The nomenclature ID.</param>
        /// <param name="nNewVersionID">The new version ID.</param>
        void CopyNomenclatureVersionDataFromPreviousVersion(int nNomenclatureID, int nNewVersionID);
        #endregion

        /// <summary>
        /// this method loads all Nomenclaturewindowsets
        /// </summary>
        /// <returns>Returns List&lt;string&gt;</returns>
        List<string> LoadAllNomenclatureWindowsets();

        /// <summary>
        /// This method gets the brands for nomenclature.
        /// </summary>
        /// <param name="nomenclatureBackendName">Name of the nomenclature backend.</param>
        /// <param name="brands">Brands collection.</param>
        /// <returns>KeyValuePair collection.</returns>
        List<KeyValuePair<string, int>> GetBrandsForNomenclature(string nomenclatureBackendName, BrandList brands);

        /// <summary>
        /// Returns all questions and answers used by windows belonging to the specified series.
        /// </summary>
        /// <param name="seriesID">The ID of the series, or <see cref="int.MinValue"/> to return all questions and answers used by windows belonging to any serie.</param>
        /// <returns>A list of questions and answers used by windows belonging to the specified series.</returns>
        FullQuestionList GetQuestionsAndAnswersForSeries(int seriesID);

        /// <summary>
        /// Only versionID is given, so the source of the copied nodes is decided inside the
        /// implementation.
        /// </summary>
        void CopyNomenclatureTreeNodesToNewVersion(int versionID);

        #region Discount

        /// <summary> Gets all discounts. </summary>
        /// <returns>A list of all discounts.</returns>
        DiscountList GetAllDiscounts();

        /// <summary>
        /// syncToErp controls whether the delete is also passed on to the ERP. Pass false to keep
        /// the change local.
        /// </summary>
        void DeleteDiscount(Guid discountID, bool syncToErp);

        /// <summary>
        /// Asynchronously send a message to sync the discount with the ERP, and wait for the send to complete.
        /// </summary>
        /// <param name="discount">The discount to add to the sync queue.</param>
        void SendPostDiscountMessage(Discount discount);

        #endregion

        #region PK Client Grouping
        /// <summary>
        /// This method determines whether a client grouping exists.
        /// </summary>
        /// <param name="ClientGroupingName">Name of the client grouping.</param>
        /// <param name="GroupType">GroupType</param>
        /// <param name="EditedGroupID">Guid for groupId which has been edited</param>
        /// <returns>Determines where the client grouping name already exists</returns>
        bool DoesPKClientGroupingExist(string ClientGroupingName, string GroupType, Guid EditedGroupID);

        /// <summary>
        /// Saves the PK Client Grouping to the database and returnss the new ID (identity) field      /// </summary>
        /// <param name="grouping">The client grouping to save.</param>
        /// <param name="childGroups">Collection of child client groupings under this grouping</param>
        /// <param name="childClients">Collection of child clients under this grouping</param>
        void SavePKClientGrouping(ClientGroupingForAdmin grouping, ClientGroupingForAdminList childGroups, List<Clients> childClients);

        /// <summary>
        /// Deletes the PK Client Grouping
        /// </summary>
        /// <param name="clientGroupingID">Client Grouping ID</param>
        void DeletePKClientGrouping(Guid clientGroupingID);

        /// <summary>
        /// Gets a client grouping and its child groups and clients.
        /// </summary>
        /// <param name="clientGroupingID">The client grouping ID.</param>
        /// <param name="childGroups">The child groups.</param>
        /// <param name="childClients">The child clients.</param>
        /// <returns>A <see cref="ClientGroupingForAdmin"/>.</returns>
        ClientGroupingForAdmin GetPKClientGrouping(Guid clientGroupingID, out ClientGroupingList childGroups, out ClientGroupingList childClients);

        /// <summary>
        /// Gets the all PK client groupings from the database
        /// </summary>
        /// <returns>A <see cref="ClientGroupingForAdminList"/> of all client groups.</returns>
        ClientGroupingForAdminList GetAllPKClientGroupings();

        /// <summary>
        /// Gets the list of all  braberen client groupings.
        /// </summary>
        /// <returns>The list of all client groupings.</returns>
        ClientGroupingForAdminList GetAllBraberenClientGroupings();

        /// <summary>
        /// Gets a list of all client groupings types.
        /// </summary>
        /// <returns>listChoice; System.String[].</returns>
        string[] GetAllPKClientGroupingTypes();



        /// <summary>
        /// This method determines whether a part client grouping exists.
        /// </summary>
        /// <param name="ClientGroupingName">Name of the client grouping.</param>
        /// <param name="GroupType">GroupType</param>
        /// <param name="EditedGroupID">Guid for groupId which has been edited</param>
        /// <returns>Determines where the client grouping name already exists</returns>
        bool DoesPartClientGroupingExist(string ClientGroupingName, string GroupType, Guid EditedGroupID);

        /// <summary>
        /// Saves the PK Part Grouping to the database and returnss the new ID (identity) field      /// </summary>
        /// <param name="grouping">The client grouping to save.</param>
        /// <param name="childGroups">Collection of child client groupings under this grouping</param>
        /// <param name="childClients">Collection of child clients under this grouping</param>
        void SavePartClientGrouping(ClientGroupingForAdmin grouping, ClientGroupingForAdminList childGroups, List<Clients> childClients);

        /// <summary>
        /// Deletes the PK Part Grouping
        /// </summary>
        /// <param name="clientGroupingID">Client Grouping ID</param>
        void DeletePartClientGrouping(Guid clientGroupingID);

        /// <summary>
        /// Gets a part client grouping and its child groups and clients.
        /// </summary>
        /// <param name="clientGroupingID">The part client grouping ID.</param>
        /// <param name="childGroups">The child groups.</param>
        /// <param name="childClients">The child clients.</param>
        /// <returns>A <see cref="ClientGroupingForAdmin"/>.</returns>
        ClientGroupingForAdmin GetPartClientGrouping(Guid clientGroupingID, out ClientGroupingList childGroups, out ClientGroupingList childClients);

        /// <summary>
        /// Gets the all PK client groupings from the database
        /// </summary>
        /// <returns>A <see cref="ClientGroupingForAdminList"/> of all client groups.</returns>
        ClientGroupingForAdminList GetAllPartClientGroupings();

        /// <summary>
        /// Gets a list of all client groupings types.
        /// </summary>
        /// <returns>listChoice; System.String[].</returns>
        string[] GetAllPartClientGroupingTypes();
        #endregion PK Client Grouping

        #region UserInfo
        /// <summary>
        /// Gets the name of the user.
        /// </summary>
        /// <param name="UserID">UserID</param>
        /// <param name="BrabeRenConnection">Active BrabeRen Connection</param>
        /// <returns>Name</returns>
        string GetUserName(Guid UserID);

        /// <summary>
        /// Gets a user name.
        /// </summary>
        /// <param name="userID">The user ID.</param>
        /// <param name="brabeRenConnection">Connection to the BrabeRen database.</param>
        /// <returns>The user's name.</returns>
        string GetUserName(Guid userID, SqlConnection brabeRenConnection);
        #endregion

        #region Templates
        /// <summary>
        /// Add Template Record
        /// </summary>
        /// <param name="oTemplate">Template object being added/edited</param>
        /// <returns>Boolean value indicating whether the record was added or edited successfully</returns>
        bool AddTemplateRecord(Template oTemplate);

        /// <summary>
        /// Delete template record
        /// </summary>
        /// <param name="oTemplate">Template object being deleted</param>
        /// <returns>Boolean value indicating whether the record was deleted successfully</returns>
        bool DeleteTemplateRecord(Template oTemplate);

        /// <summary>
        /// Saves the template record.
        /// </summary>
        /// <param name="oTemplate">The template.</param>
        /// <param name="txtOverrideText">Something to do with the overridetext field.  Probably an artifact...</param>
        /// <returns>Boolean value indicating whether the record was updated successfully</returns>
        bool UpdateTemplateRecord(Template oTemplate);

        /// <summary>
        /// Gets all templates.
        /// </summary>
        /// <returns>collection of all templates</returns>
        TemplateList GetAllTemplates();

        /// <summary>
        /// Gets the templates by type.
        /// </summary>
        /// <param name="eType">Template type</param>
        /// <returns>Templates of specified type</returns>
        TemplateList GetTemplatesByType(TemplateTypes eType);

        /// <summary>
        /// Gets the templates by type.
        /// </summary>
        /// <param name="eType">Template type</param>
        /// <param name="ActiveOnly">if set to <c>true</c> return active records only.</param>
        /// <returns>Templates of specified type</returns>
        TemplateList GetTemplatesByType(TemplateTypes eType, bool ActiveOnly);

        /// <summary>
        /// Gets a template by its type and unique ID.
        /// </summary>
        /// <param name="eType">Template type</param>
        /// <param name="RecordID">Unique record ID.</param>
        /// <returns>A matching <see cref="Template"/> or <c>null</c> if no match.</returns>
        Template GetTemplateByTypeAndID(TemplateTypes eType, int RecordID);
        #endregion

        #region Wrapping

        /// <summary>
        /// Returns every wrapping with no filter.
        /// </summary>
        WrappingList GetAllWrappings();

        #endregion

        #region Windows
        /// <summary>
        /// Gets the WindowGroup Table's windowgroup IDs
        /// </summary>
        /// <returns>A List of Window Group Ids</returns>
        List<int> GetWindowGroupIDs();

        /// <summary>
        /// Gets all mull mapping the a list of all Mull Options
        /// </summary>
        /// <returns>A list of Mull Options</returns>
        List<ExtensibleMull> GetAllMullOptions();

        /// <summary>
        /// Gets all Mulls to window sets.
        /// </summary>
        /// <returns>A List of ENI tuples in GenericIDToIDList.</returns>
        GenericIDToIDList GetAllMullsToWindowSets();

        /// <summary>
        /// Gets all mull values.
        /// </summary>
        /// <returns>A list of Mull Values</returns>
        List<MullValues> GetAllMullValues();

        /// <summary>
        /// Gets all mullvalues to window sets.
        /// </summary>
        /// <returns>A List of Mullvalues to windowsets</returns>
        Dictionary<Guid, List<int>> GetAllMullValuesToWindowSets();

        /// <summary>
        /// Clears the mull option to windowsets.
        /// </summary>
        /// <param name="lWindowSetIDs">The window set ids.</param>
        void ClearMullOptionToWindowSet(List<int> lWindowSetIDs);

        /// <summary>
        /// Clears the mull value to window sets
        /// </summary>
        /// <param name="lWindowSetIDs">The windowsetids to clear</param>
        void ClearMullValueToWindowSet(List<int> lWindowSetIDs);

        /// <summary>
        /// Adds the mull options to windowsets.
        /// </summary>
        /// <param name="mullsToWindowSets">The extensible mullsand the windowsets to add</param>
        void AddMullOptionToWindowSet(GenericIDToIDList mullsToWindowSets);

        /// <summary>
        /// Adds the mull values to window sets
        /// </summary>
        /// <param name="mullValuesToWindowSets">The mullvalues to windowsets to add</param>
        void AddMullValueToWindowSet(Dictionary<Guid, List<int>> mullValuesToWindowSets);

        /// <summary>
        /// Deletes all instances of a mull Option.
        /// </summary>
        /// <param name="mullID">The Mull's ID to query</param>
        void DeleteMullOption(int mullID);

        /// <summary> Adds edits mull option. </summary>
        /// <param name="mullID"> The mull id. </param>
        /// <param name="visible"> A value indicating whether this <see cref="T:WeltaRiaEditor.Data.IEditorDataAccess" /> is visible. </param>
        /// <param name="displayName"> The display name. </param>
        /// <param name="backendName"> Name of the backend. </param>
        /// <param name="orientation"> The orientation. </param>
        /// <param name="helpImage"> The help image. </param>
        /// <param name="helpDescription"> The help description. </param>
        /// <returns> The int. </returns>
        int AddEditMullOption(int mullID, bool visible, string displayName, string backendName, MullOrientations orientation, string helpImage,
            string helpDescription);

        /// <summary>
        /// Gets all mulls by window set.
        /// </summary>
        /// <param name="windowSetID">The nWindowSetID.</param>
        /// <returns>A List of Mulls</returns>
        List<ExtensibleMull> GetMullOptionsForWindowSet(int windowSetID);

        /// <summary>
        /// Gets the mullvalues for a WindowSet
        /// </summary>
        /// <param name="windowSetID">Windowset ID</param>
        /// <returns>List of MullValues</returns>
        List<MullValues> GetMullValues(int windowSetID);

        /// <summary>
        /// Saves the mull value.
        /// </summary>
        /// <param name="mullValue">The mullValue value.</param>
        void SaveMullValue(MullValues mullValue);

        /// <summary>
        /// Deletes all mull values.
        /// </summary>
        /// <param name="mullID">The nMullID.</param>
        void DeleteMullValue(Guid mullID);

        /// <summary>
        /// Get the selectedmulloptions
        /// </summary>
        /// <param name="mullValueID">Mullvalue Id to query by</param>
        /// <returns>List of SelectedMulls</returns>
        List<int> GetMullOptionsToMullValues(Guid mullValueID);

        /// <summary>
        /// Saves the mull options to mull values.
        /// </summary>
        /// <param name="mullValueID">The MullValueID</param>
        /// <param name="mullOptionIDs">The mullOptionIDs to save.</param>
        void SaveMullOptionsForMullValue(Guid mullValueID, List<int> mullOptionIDs);

        /// <summary>
        /// Deletes the mull options for mull values.
        /// </summary>
        /// <param name="mullValueID">The MullValueID</param>
        /// <param name="mullOptionIDs">The mullOptionIDs to save.</param>
        void DeleteMullOptionsForMullValue(Guid mullValueID, List<int> mullOptionIDs);


        /// <summary>
        /// Gets the mull values by orientation.
        /// </summary>
        /// <param name="mullOrientation">The mullOrientation.</param>
        /// <returns>A List of MullValues</returns>
        List<MullValues> GetMullValuesByOrientation(MullOrientations mullOrientation);
        //The below method is the list of possible mull values for each mull option.
        List<MullValues> GetMullValuesByMullOption(int mullOptionID);

        /// <summary>
        /// Saves the mull values for mull option.
        /// </summary>
        /// <param name="mullOptionID">The MullOptionID.</param>
        /// <param name="mullValueIDs">The mullValueIDs.</param>
        void SaveMullValuesForMullOption(int mullOptionID, List<Guid> mullValueIDs);

        /// <summary>
        /// Deletes the mull values for mull option.
        /// </summary>
        /// <param name="mullOptionID">The MullOptionID.</param>
        /// <param name="mullValueIDs">The mullValueIDs.</param>
        void DeleteMullValuesForMullOption(int mullOptionID, List<Guid> mullValueIDs);

        #endregion

        #region Grilles

        /// <summary>
        /// Returns grille apps as a GrilleAppList. GetAllGrilleAppsRecords returns them as record
        /// objects instead.
        /// </summary>
        GrilleAppList GetAllGrilleApps();
        /// <summary>
        /// Returns patterns as a struct list. GetAllGrillePatternsRecords returns
        /// GrillePatternRecord objects instead.
        /// </summary>
        GrillePatternStructList GetAllGrillePatterns();

        /// <summary>
        /// Returns pairs linking grille apps to windows, in the same GenericIDToIDList that
        /// AddGrilleAppToWindow accepts.
        /// </summary>
        GenericIDToIDList GetAllGrilleAppToWindows();
        /// <summary>
        /// Returns pairs linking grille patterns to windows, in the same GenericIDToIDList that
        /// AddGrillePatternToWindow accepts.
        /// </summary>
        GenericIDToIDList GetAllGrillePatternToWindows();

        /// <summary>
        /// Function to get all grille apps.
        /// </summary>
        List<GrilleAppRecord> GetAllGrilleAppsRecords();

        /// <summary>
        /// Function to get all grille patterns.
        /// </summary>
        List<GrillePatternRecord> GetAllGrillePatternsRecords();

        /// <summary>
        /// Add or edit a grille app record.
        /// </summary>
        void AddEditGrilleApp(GrilleAppRecord grilleApp);

        /// <summary>
        /// Function to delete a grille app.
        /// </summary>
        void DeleteGrilleApp(int grilleAppID);

        /// <summary>
        /// Add or edit a grille pattern record.
        /// </summary>
        void AddEditGrillePatternRecord(GrillePatternRecord grillePatternRecord);

        /// <summary>
        /// Deletes the grille pattern and any windows it's attached to.
        /// </summary>
        void DeleteGrillePatternAndRelations(int grillePatternID);

        /// <summary>
        /// This method attaches to GrilleApps to Windows.
        /// </summary>
        /// <param name="lGrilleAppToWindow">List of records to create.</param>
        /// <returns>True if succesful.</returns>
        bool AddGrilleAppToWindow(GenericIDToIDList lGrilleAppToWindow);

        /// <summary>
        /// This method attaches to GrillePatterns to Windows.
        /// </summary>
        /// <param name="lGrillePatternToWindow">List of records to create.</param>
        /// <returns>True if succesful.</returns>
        bool AddGrillePatternToWindow(GenericIDToIDList lGrillePatternToWindow);

        /// <summary>
        /// This method clears any GrilleAppToWindow records.
        /// </summary>
        void ClearGrilleAppToWindow(List<int> WindowIDs);

        /// <summary>
        /// This method clears any GrillePatternToWindow records.
        /// </summary>
        void ClearGrillePatternToWindow(List<int> WindowIDs);

        /// <summary>
        /// Get the grille question group order number.
        /// </summary>
        /// <returns>Int to display order of grille question group.</returns>
        int GetGrilleQuestionGroupOrder();

        /// <summary>
        /// Get the grille question group.
        /// </summary>
        /// <returns>Grille question group.</returns>
        GrilleQuestionGroup GetGrilleQuestionGroup();

        /// <summary>
        /// Get the grille questions.
        /// </summary>
        /// <returns>List of grille questions.</returns>
        List<GrilleQuestionClass> GetGrilleQuestion();

        /// <summary>
        /// Add the grille question group.
        /// </summary>
        void AddGrilleQuestionGroup();

        /// <summary>
        /// Delete Grille Type question and answer from database and add it again.
        /// </summary>
        void DeleteAndAddGrilleQuestion();

        /// <summary>
        /// Update grille question group.
        /// </summary>
        /// <param name="grilleQuestionGroup"></param>
        void EditGrilleQuestionGroup(GrilleQuestionGroup grilleQuestionGroup);

        /// <summary>
        /// Edit grille question and answer.
        /// </summary>
        /// <param name="grilleQuestion"></param>
        void EditGrilleQuestion(GrilleQuestionClass grilleQuestion);
        #endregion

        #region Windows
        /// <summary>
        /// Gets a list of all windows from the database
        /// </summary>
        /// <param name="IgnoreInactiveTemplates">if true, and the backend windows is inactive and a template, don't return it</param>
        /// <returns>A list of windows</returns>
        WindowList GetAllWindows(bool IgnoreInactiveTemplates);

        /// <summary>
        /// Gets all a list of all non template windows from the database
        /// </summary>
        /// <returns>A list of windows that are not templates</returns>
        WindowList GetAllNonTemplateWindows();

        /// <summary>
        /// Deletes a window from the database
        /// </summary>
        /// <param name="windowID">The ID of the window to delete</param>
        void DeleteWindow(int windowID);

        /// <summary>
        /// Deletes all the standards attributes for a window
        /// </summary>
        /// <param name="windowID">The window to delete the standards for</param>
        void DeleteWindowStandards(int windowID);

        /// <summary>
        /// Queries the database to see if the provided Windowset ID exists
        /// </summary>
        /// <param name="WSID">A WINDOW SET ID</param>
        /// <returns>True if it exists, false otherwise</returns>
        bool DoesWindowsetExist(int WSID);

        /// <summary>
        /// Gets all the windowsets in the database, and the orphaned window sets, and puts them tree order.  The tree orders the windowsets by: series, product type, and shape
        /// </summary>
        /// <returns>A list of windowsets</returns>
        WindowSetList GetWindowsetsInTreeOrderIncludeOrphanedAndRootLevelWS();

        /// <summary>
        /// Queries the database for windowsets based on IDs passed in
        /// </summary>
        /// <param name="IgnoreInactiveTemplates">if true, and the backend window set is inactive and a template, don't return it</param>
        /// <returns>A List of Windowsets</returns>
        WindowSetList GetAllWindowSets(bool IgnoreInactiveTemplates);

        /// <summary>
        /// Gets the window sets in tree order.
        /// </summary>
        /// <returns>Returns a list of windowsets</returns>
        WindowSetList GetWindowsetsInTreeOrder();

        /// <summary>
        /// Updates a windowset's icon
        /// </summary>
        /// <param name="WindowSetID">The windowset to update</param>
        /// <param name="IconBytes">The array of bytes to put in the database</param>
        void UpdateWindowSetIcon(int WindowSetID, byte[] IconBytes);

        /// <summary>
        /// Gets a specified windowset's icon
        /// </summary>
        /// <param name="WindowSetID">The windowset's ID</param>
        /// <returns>A 1-dimensional, 0-based array of bytes that the database has for a specified windowset</returns>
        byte[] GetWindowSetIcon(int WindowSetID);

        /// <summary>
        /// Gets a full windowset.  This function returns a windowset and it's icon.
        /// </summary>
        /// <param name="WindowSetID">The windowset to retrieve</param>
        /// <returns>A windowset and all associated windowset data</returns>
        FullWindowSet GetFullWindowSet(int WindowSetID);

        /// <summary>
        /// includeTemplates decides whether template window sets are part of the result.
        /// </summary>
        List<FullWindowSet> GetFullWindowSets(bool includeTemplates);

        /// <summary>
        /// Saves a full windowset to the database.  If windowset exists it's updated, otherwise a new windowset is created
        /// </summary>
        /// <param name="WSet">The windowset and all associated windowset data to save</param>
        void SaveFullWindowSet(FullWindowSet WSet);

        /// <summary>
        /// Saves updated product definition fields for a list of window sets. This method will iterate
        /// through the list and save each one and it's icon to the database.
        /// </summary>
        /// <param name="WSetList">The windowset and all associated windowset data to save</param>
        bool SaveFullWindowSetList(List<FullWindowSet> WSetList);

        /// <summary>
        /// Queries the windowset standards table and determines whether a windowset has standards defined for it
        /// </summary>
        /// <param name="WindowSetID">The windowset's ID</param>
        /// <returns>Boolean value indicating if the provided windowset has any windowset standards</returns>
        bool HaveWindowSetStandards(int WindowSetID);

        /// <summary>
        /// Deletes the standards attributes from the windowset standards table
        /// </summary>
        /// <param name="WindowSetID">The windowset ID to delete standards attributes for</param>
        void DeleteWindowsetStandards(int WindowSetID);

        /// <summary>
        /// Deletes a windowset from the database
        /// </summary>
        /// <param name="windowSetID">The ID of the windowset to delete</param>
        void DeleteWindowSet(int windowSetID);
        #endregion
        #region Tree Maint

        /// <summary>
        /// Gets all tree nodes from the database as a flattened list
        /// </summary>
        /// <returns>Gets all tree nodes from the database as a flattened list</returns>
        ProductTreeNodeList GetAllTreeNodes();

        /// <summary>
        /// Gets a single tree node from the database
        /// </summary>
        /// <param name="TreeID">The ID of the single tree node to get</param>
        /// <returns>A product tree node</returns>
        ProductTreeNode GetSingleTreeNode(int TreeID);

        /// <summary>
        /// Gets a flattened list of all window sets to show in the tree editor
        /// </summary>
        /// <returns>A flattened list of all window sets to show in the tree editor</returns>
        WindowSetInTreeList GetWindowSetsForTree();

        /// <summary>
        /// Gets a single window set for nomenclature (will be removed once the tree no long has window set level icons on nodes)
        /// </summary>
        /// <param name="WSID">Windowset ID</param>
        /// <returns>Windowset information</returns>
        WindowSetInTree GetSingleWindowSetForTree(int WSID);

        /// <summary>
        /// Saves a single tree node, overriting any existing node or adding a new node
        /// </summary>
        /// <param name="Node">The single tree node to save</param>
        void SaveSingleTreeNode(ProductTreeNode Node);

        /// <summary>
        /// Saves an entire tree, overwriting any existing information
        /// </summary>
        /// <param name="FlatList">Flattened list of tree notes to save</param>
        /// <param name="WSets">Window Set list of what windowsets should appear in the tree</param>
        /// <param name="QCodes">Quick Code list of what quick codes should appear in the tree</param>
        void SaveTree(ProductTreeNodeList FlatList, WindowSetInTreeList WSets, QuickCodeInTreeList QCodes);

        //This method doesn't actually save anything.  It overwrites any data that currently exists in the quickcodeToTree table
        /// <summary>
        /// Saves the quick code record for tree.
        /// </summary>
        /// <param name="QCInTreeList">The QC in tree list.</param>
        void SaveQuickCodeRecordForTree(QuickCodeInTreeList QCInTreeList);

        /// <summary>
        /// Gets all quick codes as a QuickCodeInTreeList
        /// </summary>
        /// <returns>A QuickCodeInTreeList</returns>
        QuickCodeInTreeList GetQuickCodesForTree();
        #endregion

        #region Pricing

        /// <summary>
        /// This method adds a new Pricing Book.
        /// </summary>
        /// <param name="name">The Price Book Name</param>
        /// <returns>The ID </returns>
        int AddPriceBook(string name);

        /// <summary>
        /// This method copies a Pricing Book.
        /// </summary>
        /// <param name="name">The new Price Book name.</param>
        /// <param name="sourcePriceBookID">The source pricebook ID to copy from.</param>
        /// <param name="errorMessage">An error message output.</param>
        /// <returns>The ID</returns>
        int CopyPriceBook(string name, int sourcePriceBookID, out string errorMessage);

        /// <summary>
        /// Deletes the specified price book.
        /// </summary>
        /// <param name="id">The price book ID.</param>
        void DeletePriceBook(int id);

        /// <summary>
        /// Changes the name of an existing book, identified by id.
        /// </summary>
        void UpdatePriceBook(int id, string name);


        /// <summary>
        /// Gets the next available Primary key from a PriceBooks associated table data (greatest value + 1)
        /// </summary>
        /// <param name="TableName">The PriceBooks associated table Name</param>
        /// <returns>The next highest value + 1</returns>
        int GetMaxID(string TableName);

        /// <summary>
        /// Deletes the pricing lookup dim records.
        /// </summary>
        /// <param name="lookupTableName">Name of the lookup table.</param>
        /// <param name="priceBookID">The price book ID.</param>
        void DeletePricingLookupDimRecords(string lookupTableName, int priceBookID);

        /// <summary>
        /// The column's question is passed as a whole SimpleRuleQuestion object.
        /// </summary>
        void AddSimpleRuleQuestionForLookupColumn(SimpleRuleQuestion oSRQ);

        /// <summary>
        /// Removes a simple rule question by its integer ID.
        /// </summary>
        void DeleteSimpleRuleQuestion(int ID);

        /// <summary>
        /// Adds a new Pricing Modifier
        /// </summary>
        /// <param name="oMod"> Pricing Modifier being added. </param>
        /// <param name="PriceBookID"> The Price Book ID. </param>
        void AddPriceMod(PriceMod oMod, int PriceBookID);

        /// <summary>
        /// Deletes a Pricing Modifer
        /// </summary>
        /// <param name="ID">The prcing modifier ID</param>
        /// <returns>Boolean value indicating it the record was added or edited successfully.</returns>
        bool DeletePriceMod(int ID);

        /// <summary>
        /// Updates a Pricing Modifier
        /// </summary>
        /// <param name="oMod"> Pricing Modifier being updated. </param>
        /// <param name="PriceBookID"> The Price Book ID. </param>
        /// <returns>Boolean value indicating it the record was added or edited successfully.</returns>
        bool UpdatePriceMod(PriceMod oMod, int PriceBookID);




        /// <summary>
        /// Adds a new pricing variable
        /// </summary>
        /// <param name="oVariable">The pricing variable being added</param>
        /// <param name="PriceBookID">The id for selected price book</param>
        void AddPricingVariable(CustomCalculation oVariable, int PriceBookID);

        /// <summary>
        /// Deletes a pricing modifier variable
        /// </summary>
        /// <param name="ID">The ID of the Variable to be deleted</param>
        void DeletePricingVariable(int ID);

        /// <summary>
        /// Updates a pricing variable
        /// </summary>
        /// <param name="oVariable">The edited pricing variable being updated</param>
        /// <param name="PriceBookID">The id for selected price book</param>
        void UpdatePricingVariable(CustomCalculation oVariable, int PriceBookID);

        #endregion

        #region SQL
        /// <summary>
        /// Executes the provided SQL statement
        /// </summary>
        /// <param name="Query">the valid SQL statement to execute</param>
        /// <returns>A DataSet containing the results of the SQL.  The DataSet will contain a DataTable matching the format given by the query</returns>
        DataSet ExecuteSQLQuery(string Query);
        #endregion SQL

        #region Profile Series
        /// <summary>
        /// Gets the all the profile series.
        /// </summary>
        /// <returns> Returns <see cref="ProfileSeriesList" />. </returns>
        ProfileSeriesList GetAllProfileSeries();

        /// <summary>
        /// Gets the all the profile categories.
        /// </summary>
        /// <returns> Returns <see cref="ProfileCategoryList" />. </returns>
        ProfileCategoryList GetAllProfileCategories();

        /// <summary>
        /// Adds the profile series.
        /// </summary>
        /// <param name="profileSeries"> The series to add. </param>
        /// <returns> Boolean value indicating it the record was added or edited successfully. </returns>
        bool AddProfileSeries(ProfileSeries profileSeries);

        /// <summary>
        /// Saves the profile series.
        /// </summary>
        /// <param name="profileSeries"> The profile series. </param>
        /// <param name="orginalBackendName"> Name of the orginal backend. </param>
        /// <param name="deleteLink"> true to delete link. </param>
        /// <returns> Boolean value indicating it the record was added or edited successfully. </returns>
        bool SaveProfileSeries(ProfileSeries profileSeries, string orginalBackendName, bool deleteLink);

        /// <summary>
        /// Deletes the profile series.
        /// </summary>
        /// <param name="profileSeries"> The profile series to delete. </param>
        /// <returns> Boolean value indicating it the record was added or edited successfully. </returns>
        bool DeleteProfileSeries(ProfileSeries profileSeries);

        /// <summary>
        /// Adds the profile category.
        /// </summary>
        /// <param name="profileCategory"> The category to add. </param>
        /// <returns> Boolean value indicating it the record was added or edited successfully. </returns>
        bool AddProfileCategory(ProfileCategory profileCategory);

        /// <summary>
        /// Saves the profile category.
        /// </summary>
        /// <param name="profileCategory">  The to save.  </param>
        /// <param name="originalBackendName"> Name of the original backend name. </param>
        /// <param name="deleteLink"> delete true to link. </param>
        /// <returns> Boolean value indicating it the record was added or edited successfully. </returns>
        bool SaveProfileCategory(ProfileCategory profileCategory, string originalBackendName, bool deleteLink);

        /// <summary>
        /// Deletes the profile category.
        /// </summary>
        /// <param name="profileCategory"> The category to delete. </param>
        /// <returns></returns>
        bool DeleteProfileCategory(ProfileCategory profileCategory);

        /// <summary>
        /// Generates the discount codes for series.
        /// </summary>
        /// <param name="syncDiscountsAndChargesDataToERP"> true: synchronize the ERP dye discounts .</param>
        /// <param name="brandID"> The brand ID. </param>
        /// <returns> The resultant number of discount codes generated </returns>
        int GenerateDiscountCodesForSeries(bool syncDiscountsAndChargesDataToERP, int brandID);

        /// <summary>
        /// Generates the discount codes for price mods.
        /// </summary>
        /// <param name="syncDiscountsAndChargesDataToERP"> true: synchronize the ERP dye discounts . </param>
        /// <param name="brandID"> The brand ID. </param>
        /// <returns> The resultant number of discount codes generated. </returns>
        int GenerateDiscountCodesForPriceMods(bool syncDiscountsAndChargesDataToERP, int brandID);

        /// <summary>
        /// Generates the discount codes.
        /// </summary>
        /// <param name="syncDiscountsAndChargesDataToERP"> true: synchronize the ERP dye discounts. </param>
        /// <param name="brandID"> The brand ID.</param>
        /// <param name="autogenType"> The autogen type.</param>
        /// <returns>The resultant number of discount codes generated.</returns>
        int GenerateDiscountCodes(bool syncDiscountsAndChargesDataToERP, int brandID, AutoGeneratedTypes autogenType);

        /// <summary>
        /// Generates the discount code for profile series.
        /// </summary>
        /// <param name="syncDiscountsAndChargesDataToERP"> true: synchronize the ERP dye discounts. </param>
        /// <param name="profileSeries"> The profile series.</param>
        /// <param name="brandID"> The brand ID. </param>
        /// <param name="originalBackendName"> The original backend Name. </param>
        /// <param name="deleteLink"> true to delete profile link. </param>
        void GenerateDiscountCodeForProfileSeries(
          bool syncDiscountsAndChargesDataToERP,
          ProfileSeries profileSeries,
          int brandID,
          string originalBackendName,
          bool deleteLink);

        /// <summary>
        /// Generates the discount code for profile category.
        /// </summary>
        /// <param name="syncDiscountsAndChargesDataToERP"> true: synchronize the ERP dye discounts. </param>
        /// <param name="profileCategory"> The profile category.</param>
        /// <param name="brandID"> The brand ID.</param>
        /// <param name="originalBackendName"> The original backend Name.</param>
        /// <param name="deleteLink"> true to delete profile link.</param>
        void GenerateDiscountCodeForProfileCategory(
          bool syncDiscountsAndChargesDataToERP,
          ProfileCategory profileCategory,
          int brandID,
          string originalBackendName,
          bool deleteLink);

        /// <summary>
        /// Deletes the discount code for profile item.
        /// </summary>
        /// <param name="syncDiscountsAndChargesDataToERP"> if set to <c>true</c> [synchronize discounts and charges data to ERP]. </param>
        /// <param name="brandID"> The brand ID. </param>
        /// <param name="codeType"> Type of the code. </param>
        /// <param name="profileItemBackendName"> Name of the profile item backend. </param>
        void DeleteDiscountCodeForProfileItem(
          bool syncDiscountsAndChargesDataToERP,
          int brandID,
          AutoGeneratedTypes codeType,
          string profileItemBackendName);

        #endregion Profile Series

        #region Inclusions
        /// <summary>
        /// Returns a SqlDataAdapter rather than the data itself. The caller fills from it and must
        /// dispose it, and this ties callers to SqlClient.
        /// </summary>
        SqlDataAdapter GetAllInclusions();
        #endregion Inclusions

        #region Custom Inclusions
        /// <summary>
        /// Returns a SqlDataAdapter, as GetAllInclusions does. The caller fills from it and
        /// disposes it.
        /// </summary>
        SqlDataAdapter GetAllCustomInclusions();
        #endregion Custom Inclusions

        #region Stack Relationships

        /// <summary>
        /// Gets the stacking relationships for a specified Template
        /// </summary>
        /// <param name="Type">Template Type Being Queried For</param>
        /// <param name="brabeRenConnection">BrabeRen Connection</param>
        SqlDataAdapter GetStackingRelationshipsForType(TemplateTypes Type);

        /// <summary>
        /// Gets the stacking for a specified pair of windowsets, in the database's LCID
        /// </summary>
        /// <param name="WSID1">First WindowsetID to query by</param>
        /// <param name="WSID2">Seconds WindowsetID to query by</param>
        /// <returns>Returns the Stacking Data for provided Windowsets as a CustomLocation Object</returns>
        CustomLocation GetStackingForWindowsetCombination(int WSID1, int WSID2);
        #endregion  Stack Relationships

        #region Generate Preferences/Global Changes XML Resources
        /// <summary>
        /// Preferences selects preferences over global changes. The two int bounds limit which rows
        /// are returned.
        /// </summary>
        DataTable GetWindowQAGCPref(bool Preferences, int iGreaterThanValue, int iLessThanValue);

        /// <summary>
        /// Preferences selects preferences data when true and global-changes data when false. The
        /// other GetXxxGCPref members use the flag the same way.
        /// </summary>
        DataTable GetWrappingQAGCPref(bool Preferences);

        /// <summary>
        /// Preferences selects between preferences and global changes.
        /// </summary>
        DataTable GetGrilleAppQAGCPref(bool Preferences);

        /// <summary>
        /// Preferences selects between preferences and global changes.
        /// </summary>
        DataTable GetGrilleAppGCPref(bool Preferences);

        /// <summary>
        /// Preferences selects between preferences and global changes.
        /// </summary>
        DataTable GetGrillePatternGCPref(bool Preferences);

        /// <summary>
        /// Preferences selects between preferences and global changes.
        /// </summary>
        DataTable GetLayoutQAGCPref(bool Preferences);

        /// <summary>
        /// Preferences selects between preferences and global changes.
        /// </summary>
        DataTable GetMullQAGCPref(bool Preferences);

        /// <summary>
        /// Returns three group question IDs through out parameters, as strings rather than Guids.
        /// </summary>
        void GetGroupQuestionIDs(out string GrilleTypeGQID, out string GrillePatternGQID, out string GrilleQuestionGroupGQID);

        #endregion

        #region Translation Utility
        /// <summary>
        /// iLCID names the locale that the XML is stored for. The bool reports whether the update
        /// succeeded.
        /// </summary>
        bool UpdateGlobalChanges(string sXML, int iLCID);

        /// <summary>
        /// Counterpart to UpdateGlobalChanges for preferences, keyed by the same iLCID.
        /// </summary>
        bool UpdatePreferences(string sXML, int iLCID);

        /// <summary>
        /// This overload identifies the locale by a culture string. The other overload takes an
        /// LCID.
        /// </summary>
        bool HasTranslatedXML(bool bIsPreference, string sCultureOption);

        /// <summary>
        /// Same question as the culture-string overload, with the locale given as an LCID.
        /// </summary>
        bool HasTranslatedXML(bool bIsPreference, int iLCID);

        /// <summary>
        /// Locale given as a culture string. bIsPreference selects preferences or global changes.
        /// </summary>
        string GetTranslatedXML(bool bIsPreference, string sCultureOption);

        /// <summary>
        /// Locale given as an LCID. bIsPreference selects preferences or global changes.
        /// </summary>
        string GetTranslatedXML(bool bIsPreference, int iLCID);

        /// <summary>
        /// Takes no locale, unlike GetTranslatedXML. isPreference selects which XML is returned.
        /// </summary>
        string GetPreferencesOrGlobalChangesXml(bool isPreference);
        #endregion

        #region Limitations
        /// <summary>
        /// Gets the all limitations.
        /// </summary>
        /// <returns> Returns a limit list. </returns>
        LimitationList GetAllLimitations();

        /// <summary> Gets the limitations by type. </summary>
        /// <param name="eType"> Type of limit. </param>
        /// <returns> A Limitation </returns>
        LimitationList GetLimitationsByType(LimitationTypes eType);

        /// <summary> Gets the limitation. </summary>
        /// <param name="BackendName"> Name of the backend. </param>
        /// <param name="Type"> The type of limit. </param>
        /// <param name="UserType"> Type of the user. </param>
        /// <param name="PopulateValues"> Populate the values. (Currently unused and good for speed.) </param>
        /// <returns> A Limitation </returns>
        Limitation GetLimitation(string BackendName, LimitationTypes Type, LimitationUserTypes UserType, bool PopulateValues);

        /// <summary>
        /// Converts the standard limitations to custom.
        /// </summary>
        /// <param name="oLimitations">a list of limitations </param>
        void ConvertStandardLimitationsToCustom(LimitationList oLimitations);

        /// <summary>
        /// Converts a standard limit to a custom limit.
        /// </summary>
        /// <param name="oLimitation">The limitation to convert. </param>
        void ConvertStandardLimitationToCustom(Limitation oLimitation);

        /// <summary>
        /// Adds or edits limitation.
        /// </summary>
        /// <param name="oLimitation"> The limitation to add or edit </param>
        /// <returns> Boolean value indicating it the record was added or edited successfully </returns>
        bool AddEditLimitation(Limitation oLimitation);

        /// <summary>
        /// Deletes the given Limitation Record
        /// </summary>
        /// <param name="oLimitation"> The limitation to delete </param>
        /// <returns> Boolean value indicating it the record was deleted successfully </returns>
        bool DeleteLimitation(Limitation oLimitation);

        /// <summary>
        /// This method adds/edits a limitation value.
        /// </summary>
        /// <param name="oLimitationValue"> The limitation value object. </param>
        /// <returns> Boolean value indicating it the record was added or edited successfully </returns>
        bool AddEditLimitationValue(LimitationValue oLimitationValue);

        /// <summary> Deletes a whole limitation values </summary>
        /// <param name="oLimitationValues"> The list of limitation values to delete </param>
        /// <returns> Boolean value indicating it the record was deleted successfully </returns>
        bool DeleteLimitationValues(LimitationValueList oLimitationValues);

        /// <summary>
        /// Deletes a limitation value
        /// </summary>
        /// <param name="oLimitationValue"> The limitation value to delete </param>
        /// <returns> Boolean value indicating it the record was deleted successfully </returns>
        bool DeleteLimitationValue(LimitationValue oLimitationValue);

        /// <summary>
        /// Saves a limitation list inlcuding values.
        /// </summary>
        /// <param name="oLimitationList"> The limitation List object. </param>
        void SaveLimitationList(LimitationList oLimitationList);

        /// <summary>
        /// Saves a limitation.
        /// </summary>
        /// <param name="oLimitation"> The limitation object. </param>
        void SaveLimitation(Limitation oLimitation);

        /// <summary>
        /// Saves a limitation value list
        /// </summary>
        /// <param name="oLimitationValueList"> The limitation value list object.</param>
        void SaveLimitationValueList(LimitationValueList oLimitationValueList);

        /// <summary>
        /// Saves a limitation value.
        /// </summary>
        /// <param name="oLimitationValue"> The limitation value object. </param>
        void SaveLimitationValue(LimitationValue oLimitationValue);
        #endregion Limitations

        #region Locks (DB record and Soft)
        /// <summary> This method attempts to add a lock to the database to prevent concurrent access to the DB </summary>
        /// <param name="lockToAcquire"> The record lock to add </param>
        /// <returns> Boolean value indicating it the record was added or edited successfully. </returns>
        LockResult AddLock(Lock lockToAcquire);

        /// <summary>
        /// This method removes a lock record from the database.
        /// </summary>
        /// <param name="lockToRelease">The record lock to remove.</param>
        /// <returns>True if successful.</returns>
        bool RemoveLock(Lock lockToRelease);

        /// <summary>
        /// Removes the soft lock.
        /// </summary>
        /// <returns>True if successful.</returns>
        bool RemoveSoftLock();
        #endregion

        #region Item Group Extracts

        /// <summary>
        /// Returns a list of all existing Item Group records in the TrackPoint DB,
        /// without loading the associated attribute and attribute group extracts
        /// </summary>
        /// <returns>List of itemgroup extracts from the trackpoint database</returns>
        ItemGroupExtractList GetItemGroupsFromTrackPoint();
        /// <summary>
        /// LoadItemMasterExtracts controls whether the associated extracts are loaded. The
        /// parameterless overload loads them without.
        /// </summary>
        ItemGroupExtractList GetItemGroupsFromTrackPoint(bool LoadItemMasterExtracts);

        /// <summary>
        /// Removes any ts and pp item group extract records not existing in trackpoint
        /// </summary>
        /// <param name="TrackPointGroups">List of TrackPoint Extract Records</param>
        void RemoveGroupsNotExistingInTrackPoint(ItemGroupExtractList TrackPointGroups);

        /// <summary>
        /// Copies item group extranct data from the temporary import table to 
        /// the live TS and PP tables
        /// </summary>
        /// <param name="oList">The List of trackpoint extracts to save to the database</param>
        /// <param name="oStatus">Parent form </param>
        void ImportItemGroupExtracts(ItemGroupExtractList oList, IStatusMessage oStatus);



        #endregion

        #region NFRC Values

        /// <summary>
        /// Returns every NFRC group.
        /// </summary>
        List<NFRCGroup2> GetAllNFRCGroups();

        /// <summary>
        /// Takes no argument, so it reports on NFRC groups in general rather than on a named group.
        /// </summary>
        bool NFRCGroupExists();

        /// <summary>
        /// UseDynamicNFRCRatingsTable selects which ratings table is read, and IncludeDeletedRows
        /// adds rows marked deleted. Pass the flag returned by UseDynamicNFRCRatings so the right
        /// table is used.
        /// </summary>
        DataTable GetNFRCRatingsForProductLine(string ProductLine, bool UseDynamicNFRCRatingsTable, bool IncludeDeletedRows);

        /// <summary>
        /// One call both deletes and undeletes: DoDelete picks the direction. ProductLinesModified
        /// is a set that is passed in, so the product lines touched are gathered there for the
        /// caller.
        /// </summary>
        void DeleteOrUndeleteNFRCRecords(DataTable dt, bool UseDynamicNFRCRatingsTable, bool ShowingDeletedRows, bool DoDelete, HashSet<string> ProductLinesModified);

        /// <summary>
        /// Saves the NFRC group.
        /// </summary>
        /// <param name="NFRCGroup">The NFRC group.</param>
        /// <returns>True if Success</returns>
        bool SaveNFRCGroup(NFRCGroup2 NFRCGroup);

        /// <summary>
        /// Deletes the NFRC group.
        /// </summary>
        /// <param name="NFRCGroup">The NFRC group.</param>
        /// <returns>True if Success</returns>
        bool DeleteNFRCGroup(NFRCGroup2 NFRCGroup);





        /// <summary>
        /// Returns values for a single group only.
        /// </summary>
        DataTable GetNFRCValues(int NFRCGroupID);

        /// <summary>
        /// Saves the NFRC ratings for a window.
        /// </summary>
        /// <param name="NFRCValues">NFRC Values datatable</param>
        /// <returns>True if successful </returns>
        bool SaveNFRCValues(DataTable NFRCValues);

        /// <summary>
        /// Copies the NFRC values to a new group.
        /// </summary>
        /// <param name="SourceNFRCGroupID">The source NFRC group ID.</param>
        /// <param name="DestinationNFRCGroupID">The destination NFRC group ID.</param>
        /// <returns>True if Successful</returns>
        bool CopyNFRCValuesToNewGroup(int SourceNFRCGroupID, int DestinationNFRCGroupID);







        /// <summary>
        /// Gets the NFRC configuration.
        /// </summary>
        /// <returns>A NFRC Configuration Object</returns>
        NFRCConfiguration GetNFRCConfiguration();

        /// <summary>
        /// xml formatting is done at the NFRCConfiguration object
        /// </summary>
        /// <param name="NewConfigurationData">XML formatted string </param>
        void SaveNFRCConfiguration(string NewConfigurationData);

        /// <summary> Gets all manufacturer IDs or CPD product lines </summary>
        /// <param name="ManufacturerIdentifier"> true to get all manufacturer IDs, false to get all CPD product lines </param>
        /// <returns> List of All Manufacturer IDs </returns>
        List<string> GetAllCPDValues(bool ManufacturerIdentifier);

        /// <summary>
        /// The return value says whether dynamic ratings are used. The out flag separately reports
        /// whether the StandardPK version supports them at all.
        /// </summary>
        bool UseDynamicNFRCRatings(out bool StandardPKVersionSupportsDynamicNFRCRatings);

        /// <summary>
        /// Gives the same answer as the shorter overload. It also reports support for the original
        /// ratings and whether any NFRC data exists.
        /// </summary>
        bool UseDynamicNFRCRatings(out bool StandardPKVersionSupportsDynamicNFRCRatings, out bool StandardPKVersionSupportsOriginalNFRCRatings, out bool HasNFRCData);

        #endregion

        #region Quick Codes
        /// <summary>
        /// Adds Quick Codes
        /// </summary>
        /// <param name="QuickCode">Quick Code object.</param>
        void AddEditFullyConfiguredQuickCode(clsQuickCode QuickCode);

        /// <summary>
        /// This adds a basic quick code without all of the fields filled out 
        /// </summary>
        /// <param name="QuickCode">Quick code object.</param>
        void AddEditQuickCode(clsQuickCode QuickCode);

        /// <summary>
        /// Gets a full configured quick code.
        /// </summary>
        /// <param name="ID">The ID of the quick code to retrieve.</param>
        /// <returns>A full configured quick code.</returns>
        clsQuickCode GetFullConfiguredQuickCode(Guid ID);

        /// <summary>
        /// Gets the quick code.
        /// </summary>
        /// <param name="ID">The ID.</param>
        /// <returns>clsQuickCode object</returns>
        clsQuickCode GetQuickCode(Guid ID);
        #endregion

        #region Configurator
        /// <summary>
        /// Returns a ConfiguratorStruct describing the current version.
        /// </summary>
        ConfiguratorStruct GetConfiguratorCurrentVersion();
        #endregion

        #region Entry Door Groups

        /// <summary>
        /// Stores the setting that UseEntryDoorGroups reads back.
        /// </summary>
        void UpdateUseEntryDoorGroups(bool UseGroups);

        /// <summary>
        /// Reads back the setting that UpdateUseEntryDoorGroups stores.
        /// </summary>
        bool UseEntryDoorGroups();

        /// <summary>
        /// Gets the entry door groups from the EntryDoorSizeGroups table
        /// </summary>
        /// <returns>An EntryDoorGroupList</returns>
        EntryDoorGroupList GetEntryDoorGroups();

        /// <summary>
        /// Add a new entry door group or modify an existing one.
        /// </summary>
        /// <param name="id">The primary key of the group to modify.</param>
        /// <param name="name">The updated group name.</param>
        /// <param name="sizeType">The updated group size type.</param>
        /// <returns>The group's new primary key on add or the input if edit was successful. -1 if it failed.</returns>
        int AddEditEntryDoorGroup(int id, string name, byte sizeType);

        /// <summary>
        /// Copy an existing Entry Door Group to a new one.
        /// </summary>
        /// <param name="Name">The name to give the new group.</param>
        /// <param name="SourceEDSGroupID">The primary key of the group to copy.</param>
        /// <returns>The new group ID or -1 if the copy failed.</returns>
        int CopyEntryDoorGroup(string Name, int SourceEDSGroupID);

        /// <summary>
        /// Deletes the specified Entry Door Group and all of the data associated with it.
        /// </summary>
        /// <param name="ID">The ID of the group to delete.</param>
        /// <returns>True if successful, false if an SQL error occured.</returns>
        bool DeleteEntryDoorGroup(int ID);

        #endregion

        #region Threshold Data

        /// <summary>
        /// Reads every record with no group filter.
        /// </summary>
        EntryDoorWindowCallSizeGroupDataList GetEntryDoorWindowCallSizeGroupData();

        /// <summary>
        /// Saves the whole list passed in.
        /// </summary>
        void SaveEntryDoorWindowCallSizeGroupData(EntryDoorWindowCallSizeGroupDataList List);

        #endregion

        #region Question and Answer Assignments

        /// <summary>
        /// Returns the assignments for one group, identified by GroupID.
        /// </summary>
        EntryDoorQuestionAssignmentList GetEntryDoorQuestionAssignments(int GroupID);

        /// <summary>
        /// GroupID is passed alongside the list and names the group the assignments are saved
        /// under.
        /// </summary>
        void SaveEntryDoorQuestionAssignments(EntryDoorQuestionAssignmentList List, int GroupID);

        /// <summary>
        /// Returns results only for the question IDs supplied. An empty list asks for none.
        /// </summary>
        GenericQuestionToGenericAnswerList GetEntryDoorQuestions(List<Guid> Questions);

        #endregion

        #region Glass and Slab Definitions

        /// <summary>
        /// Returns the glass definitions for one group.
        /// </summary>
        EntryDoorGlassDefinitionDataList GetEntryDoorGlassDefinitions(int GroupID);

        /// <summary>
        /// Takes no group ID, so the group must come from the records in the list.
        /// </summary>
        void SaveEntryDoorGlassDefinitions(EntryDoorGlassDefinitionDataList List);

        /// <summary>
        /// Returns the slab definitions for one group.
        /// </summary>
        EntryDoorSlabDefinitionDataList GetEntryDoorSlabDefinitions(int GroupID);

        /// <summary>
        /// Takes no group ID, so the group must come from the records in the list.
        /// </summary>
        void SaveEntryDoorSlabDefinitions(EntryDoorSlabDefinitionDataList List);

        /// <summary>
        /// Returns the main glass question as a whole object. GetEntryDoorMainGlassQuestionID
        /// returns just its Guid.
        /// </summary>
        GenericQuestionAnswerObject GetEntryDoorMainGlassQuestion(int GroupID);

        /// <summary>
        /// Returns only the Guid of the main glass question for the group.
        /// </summary>
        Guid GetEntryDoorMainGlassQuestionID(int GroupID);

        /// <summary>
        /// Returns the answers to the group's main glass question.
        /// </summary>
        GenericQuestionAnswerObjectList GetEntryDoorMainGlassAnswers(int GroupID);

        /// <summary>
        /// Returns call sizes with no group filter.
        /// </summary>
        EntryDoorCallSizeDataList GetEntryDoorCallSizes();

        /// <summary>
        /// Differs from GetEntryDoorCallSizes in being tied to groups.
        /// </summary>
        EntryDoorCallSizeDataList GetEntryDoorCallSizesForGroups();

        #endregion

        #region Glass Offset Groups

        /// <summary>
        /// Returns the offset groups under one entry door group.
        /// </summary>
        EntryDoorSlabGlassOffsetGroupDataList GetEntryDoorSlabGlassOffsetGroups(int GroupID);

        /// <summary>
        /// Saves a single group object.
        /// </summary>
        void SaveEntryDoorSlabGlassOffsetGroup(EntryDoorSlabGlassOffsetGroupData Group);

        /// <summary>
        /// Deletes the group that the object identifies.
        /// </summary>
        void DeleteEntryDoorSlabGlassOffsetGroup(EntryDoorSlabGlassOffsetGroupData Group);

        #endregion



        /// <summary>
        /// Gets the measurement type.
        /// </summary>
        /// <param name="ReturnMeasurementType">Type of the return measurement.</param>
        /// <returns>True if Success, False if Failure</returns>
        bool GetMeasurementType(out ManufacturerMeasurementTypes ReturnMeasurementType);

        /// <summary>
        /// Gets the measurement type.
        /// </summary>
        /// <param name="TargetMeasurementType">Target type of the measurement.</param>
        /// <returns>True if Success, False if Failure </returns>
        bool LoadMeasurementType(ref ManufacturerMeasurementTypes TargetMeasurementType);

        /// <summary>
        /// Saves the type of the measurement.
        /// </summary>
        /// <param name="SourceMeasurementType">Source type of the measurement.</param>
        /// <returns>True if Success, False if Failure</returns>
        bool SaveMeasurementType(ManufacturerMeasurementTypes SourceMeasurementType);

        /// <summary>
        /// Returns a bool success flag, as SaveMeasurementType does.
        /// </summary>
        bool ClearMeasurementType();

        /// <summary>
        /// Clears an entire configurator settings table.
        /// </summary>
        /// <param name="Configname">The value to match for deletion.</param>
        /// <returns>True if successful.</returns>
        bool ClearConfiguratorSettingsTable(string Configname);

        /// <summary>
        /// Reads a single value by its key. The matching writer is SaveConfiguratorSettingsValue.
        /// </summary>
        string LoadConfiguratorSettingsValue(string Key);

        /// <summary>
        /// Stores the value under Key so that LoadConfiguratorSettingsValue can read it back.
        /// </summary>
        void SaveConfiguratorSettingsValue(string Key, string Value);

        /// <summary>
        /// Determines whether a local database password exists
        /// </summary>
        /// <returns></returns>
        bool HaveExistingLocalDBPassword();

        /// <summary>
        /// Get the local DB password
        /// </summary>
        /// <returns>null if the password doesnt exist</returns>
        byte[]? GetLocalDBPassword();

        /// <summary>
        /// Save the local DB password
        /// </summary>
        /// <param name="password">The password to save to the db</param>
        void SaveLocalDBPassword(byte[] password);

        /// <summary>
        /// Reports the setting written by UpdateSQLiteEnabledSetting.
        /// </summary>
        bool IsSqlLiteEnabled();

        /// <summary>
        /// Writes the setting that IsSqlLiteEnabled reads.
        /// </summary>
        void UpdateSQLiteEnabledSetting(bool enabled);

        /// <summary>
        /// Edits the manufacturer brand.
        /// </summary>
        /// <param name="brand">The edited brand.</param>
        /// <param name="userID">The user ID.</param>
        void EditManufacturerBrand(ManufacturerBrand brand, Guid userID);

        /// <summary>
        /// Deletes the manufacturer brand.
        /// </summary>
        /// <param name="brand">The brand to delete.</param>
        /// <param name="userID">The user ID.</param>
        void DeleteManufacturerBrand(ManufacturerBrand brand, Guid userID);

        /// <summary>
        /// Gets the users.
        /// </summary>
        DataTable GetUsers();

        /// <summary>
        /// Gets the brand where user is admin and brand is active.
        /// </summary>
        /// <param name="userID">The user ID.</param>
        /// <param name="mainParadigmPlusDatabase">The main database</param>
        /// <returns>The DataTable of available user brands</returns>
        DataTable GetManufacturerBrands(Guid userID, string mainParadigmPlusDatabase);

        /// <summary>
        /// Loads the manufacturer brand by ID.
        /// </summary>
        /// <param name="manufacturerBrandID">The manufacturer brand ID.</param>
        /// <returns>The <see cref="ManufacturerBrand"/></returns>
        ManufacturerBrand LoadManufacturerBrand(int manufacturerBrandID);
        /// <summary>
        /// The method sets the PriceBook Type.
        /// </summary>
        /// <param name="priceBookID">The price book ID.</param>
        /// <param name="priceTypeID">The price type ID.</param>
        /// <param name="markupPct">The pricing markup percent number.</param>
        void SetPriceBookType(int priceBookID, int priceTypeID, decimal markupPct);

        /// <summary>
        /// Retrieves a list of change control comments ordered by date modified desc.
        /// </summary>
        /// <param name="numComments">Upper limit of records to return.</param>
        /// <returns>List of string comments.</returns>
        List<string> GetMostRecentChangeControlComments(int numComments);

        /// <summary>
        /// Saves a record to the ChangeControlComments table.
        /// </summary>
        /// <param name="commentID">The comment identifier.</param>
        /// <param name="userID">The user identifier.</param>
        /// <param name="windowsUser">The windows user.</param>
        /// <param name="projectID">The project identifier.</param>
        /// <param name="comment">The comment.</param>
        /// <returns>The new ID.</returns>
        int SaveChangeControlComment(int commentID, Guid userID, string windowsUser, string projectID, string comment);

        /// <summary>
        /// Saves a record to the ChangeControlChanges table.
        /// </summary>
        /// <param name="action">The action.</param>
        /// <param name="objectType">Type of the object.</param>
        /// <param name="recordID">The record identifier.</param>
        /// <param name="recordID2">The record identifier2.</param>
        /// <param name="commentID">The comment identifier.</param>
        /// <param name="details">The details.</param>
        void SaveChangeControlChange(int action, int objectType, int recordID, int recordID2, int commentID, string details);

        /// <summary>
        /// Searches the ChangeControlHistory table.
        /// </summary>
        /// <param name="filters">The search filters.</param>
        /// <returns>List of change control changes.</returns>
        ChangeControlChangeList SearchChangeControlHistory(ChangeControlSearchFilter filters);

        /// <summary>
        /// Tests the connection.
        /// </summary>
        /// <returns>A value indicating whether the connection test was successful.</returns>
        bool TestPKHistoryConnection();

        /// <summary>
        /// Loads the deactivation quote data for one brand.
        /// </summary>
        DeactivationQuoteDataForBrandInformation GetDeactivationQuoteDataForBrand(int brandID);

        /// <summary>
        /// Adds an Edits a brand.
        /// </summary>
        /// <param name="data">The data.</param>.
        /// <returns>The brand record ID.</returns>
        int AddEditBrand(AddEditBrandSaveData data);

        /// <summary>
        /// Gets the PK vendors.
        /// </summary>
        /// <returns>List of PKVendors.</returns>
        List<PKVendors> GetPKVendors();

        /// <summary>
        /// Identifies the table by its integer ID. IsDrawingParameterLookupInUseByRule can check
        /// for rule usage before deleting.
        /// </summary>
        void DeleteDrawingParameterLookUp(int nDPTableID);

        /// <summary>
        /// Reports whether any rule references the lookup table.
        /// </summary>
        bool IsDrawingParameterLookupInUseByRule(int LookupTableID);

        /// <summary>
        /// Returns a HashSet, so each routing code name appears once.
        /// </summary>
        HashSet<string> GetRoutingCodesName();

        // The logic of Importing Routing Code from CSV file into database is not standard so implemented it here
        void ImportRoutingCodeRecords();

        /// <summary>
        /// Returns a HashSet, so each part number appears once.
        /// </summary>
        HashSet<string> GetPartNumbers();

        /// <summary>
        /// Returns the attribute values of one group, identified by its integer ID.
        /// </summary>
        List<string> GetAllAttributeValueByGroupID(int groupID);

        /// <summary>
        /// includePartialMatches widens the search beyond exact matches. validateFullPartCodes is a
        /// separate flag that can be combined with it.
        /// </summary>
        List<BOMRuleActionSearchResult> GetStandardValueBOMRulesForValue(string value, bool includePartialMatches, bool validateFullPartCodes);

        /// <summary>
        /// Uses the same two flags as GetStandardValueBOMRulesForValue, but searches lookup tables
        /// instead of rules.
        /// </summary>
        List<BOMLookupTableSearchResult> GetBOMLookupTablesForAttributeValue(string value, bool includePartialMatches, bool validateFullPartCodes);

        /// <summary>
        /// Returns true if update was successful, false otherwise
        /// </summary>
        /// <param name="lookupTableGroupID"></param>
        /// <param name="matchingAttributeValue"></param>
        /// <param name="newAttributeValue"></param>
        /// <param name="includePartialMatches"></param>
        /// <returns></returns>
        bool UpdateAttributeValuesForBOMLookupTable(int lookupTableID, string matchingAttributeValue, string newAttributeValue, bool includePartialMatches);

        /// <summary>
        /// saveTableNotes decides whether the table's notes are written along with the table.
        /// </summary>
        bool AddRuleLookupTable(RuleLookup table, bool saveTableNotes);

        /// <summary>
        /// saveTableNotes decides whether notes are written. SaveNotesForLookupTable saves notes by
        /// themselves.
        /// </summary>
        bool UpdateRuleLookupTable(RuleLookup table, bool saveTableNotes);

        /// <summary>
        /// useType is required because the same tableId number can exist under different use types.
        /// </summary>
        bool DeleteRuleLookupTable(int tableId, RuleLookupUseTypes useType);

        /// <summary>
        /// Returns a collection of lookups for a table of a KNOWN groupType.  This query is filtering by groupType (and price book for pricing)
        /// </summary>
        /// <param name="useType">used to determine which table the query is executed against</param>
        /// <param name="lookupType">kept for legacy reasons, and will be refactored out at a later time.</param>
        /// <param name="priceBookId"> used for pricing type tables, if not equal to ZERO will be used in the where clause of the query</param>
        /// <returns></returns>
        List<NameID> GetRuleLookupTableNames(RuleLookupUseTypes useType, RuleLookupTypes lookupType, int priceBookId);

        /// <summary>
        /// priceBookId is taken on add but not on update, so the book is fixed when the column is
        /// created.
        /// </summary>
        bool AddRuleLookupColumn(RuleLookupColumn column, RuleLookupUseTypes useType, int priceBookId);



        /// <summary>
        /// Has no priceBookId, unlike AddRuleLookupColumn.
        /// </summary>
        bool UpdateRuleLookupColumn(RuleLookupColumn column, RuleLookupUseTypes useType);

        /// <summary>
        /// The column is identified by columnId together with useType.
        /// </summary>
        bool DeleteRuleLookupColumn(int columnId, RuleLookupUseTypes useType);

        /// <summary>
        /// Takes the whole calculation object.
        /// </summary>
        void AddCustomCalculation(CustomCalculation calc);

        /// <summary>
        /// Takes the whole calculation object.
        /// </summary>
        void UpdateCustomCalculation(CustomCalculation calc);

        /// <summary>
        /// Removes a calculation by its integer ID.
        /// </summary>
        void DeleteCustomCalculation(int calculationID);

        /// <summary>
        /// Saves a record to RuleLookupDimRecordList, updating if it already exists.
        /// </summary>
        /// <param name="dimRecordList">The Dim Range lookup.</param>
        void AddRuleLookupDimRecordList(RuleLookupDimRecordList dimRecordList);

        /// <summary>
        /// Deletes the specified dimension range lookup.
        /// </summary>
        /// <param name="groupId">The group id.</param>
        void DeleteRuleLookupDimRecords(int groupID);

        /// <summary>
        /// Saves a record to RuleLookupAttrRecordList, updating if it already exists.
        /// </summary>
        /// <param name="attrRecordList">The Attributes Range lookup.</param>
        void AddRuleLookupAttrRecordList(RuleLookupAttrRecordList attrRecordList);

        /// <summary>
        /// Deletes the specified attribute lookup.
        /// </summary>
        /// <param name="groupId">The group id.</param>
        void DeleteRuleLookupAttrRecords(int groupId);

        /// <summary>
        /// Deletes a member of the specified attributes pricing group.
        /// </summary>
        /// <param name="tableName">Name of the lookup table.</param>
        /// <param name="priceBookId">The price book id.</param>
        /// <param name="groupId">The group id .</param>
        void DeleteRuleLookupPricingAttrRecords(string tableName, int priceBookId, int groupId);

        /// <summary>
        /// The new group ID comes back through the out parameter.
        /// </summary>
        void AddDimAttrPricingGroup(string name, out int groupID);

        /// <summary>
        /// Renames the group identified by groupID.
        /// </summary>
        void UpdateDimAttrPricingGroup(string name, int groupID);

        /// <summary>
        /// Deletes a pricing group by its integer ID.
        /// </summary>
        void DeleteDimAttrPricingGroup(int groupID);


        /// <summary>
        /// Like AddDimAttrPricingGroup, the new ID comes back through the out parameter. useType
        /// selects the table family.
        /// </summary>
        void AddRuleLookupAttributesGroup(string name, out int groupID, RuleLookupUseTypes useType);

        /// <summary>
        /// useType must match the value the group was added with.
        /// </summary>
        void UpdateRuleLookupAttributesGroup(string name, int groupID, RuleLookupUseTypes useType);

        /// <summary>
        /// Gets all attribute lookup tables.
        /// </summary>
        /// <param name="tableType">The table type.</param>
        /// <returns>The base attribute lookup tables.</returns>
        List<AttributesGroup> GetAllAttributeGroups(PricingType tableType);

        /// <summary>
        /// Saves one group object.
        /// </summary>
        void SaveAttributeGroup(AttributesGroup groupToSave);

        /// <summary>
        /// Deletes the records in the Attribute groups table that match the info passed into the method.
        /// </summary>
        /// <param name="isPricing">if set to <c>true</c> delete a pricing table instead of a rule lookup table.</param>
        /// <param name="groupId">The attribute group id</param>
        void DeleteAttributeGroup(PricingType tableType, int groupId);

        /// <summary> Gets the attribute records.
        /// </summary>
        /// <param name="attributesTableType"> Type of the attributes table. </param>
        /// <param name="groupId"> The group id. </param>
        /// <param name="attributesTableFormat"> The displayed format of the Attributes table. </param>
        /// <returns>A data table containing columns: ResultID [if pricing], Rule Lookup ID
        /// (null if no rule lookup), Min, Max, Value for each of the lookup tables.</returns>
        DataTable GetAttributeRecords(PricingType tableType, int groupId, AttributesTableFormat attributesTableFormat);

        /// <summary> Saves a changed record back to the DB.</summary>
        /// <param name="attributeRecords"> The datatable as returned by GetAttributeRecords(). </param>
        /// <param name="groupId"> The original group id of the attribute records. </param>
        /// <param name="attributesTableType"> True if the attribute records are for a pricing table, false if they are for rule lookup tables. </param>
        /// <param name="attributesTableFormat"> The displayed format of the Attributes table. </param>
        /// <returns>Return value to indicate errors, duplicate records, etc</returns>
        int UpdateAttributeRecords(DataTable attributeRecords, int groupId, PricingType tableType, AttributesTableFormat attributesTableFormat);

        /// <summary>
        /// Gets the business segment names.
        /// </summary>
        /// <returns>A BusinessSegmentList of BusinessSegment.</returns>
        BusinessSegmentList GetBusinessSegments();

        /// <summary>
        /// Gets the names of the product groups.
        /// </summary>
        /// <param name="productGroupType">Option to filter results by a <see cref="ProductGroupTypes"/>, or <c>null</c> to retrieve all.</param>
        /// <returns>Dictionary of key/value pairs where the key is the product group ID and the value is the product group name.</returns>
        Dictionary<int, string> GetProductGroups(ProductGroupTypes? productGroupType);

        /// <summary>
        /// Returns a bool, unlike DeleteRuleLookupDimRecords, which returns nothing.
        /// </summary>
        bool DeleteRuleLookupDimRecordList(RuleLookupDimRecordList oDimRecordList);

        /// <summary>
        /// Returns true if there are no Rule Lookups with the given name.  False if there are Rule Lookups in the DB with the same name.
        /// </summary>
        /// <param name="lookupTableId"></param>
        /// <param name="useType"></param>
        /// <param name="name"></param>
        /// <param name="priceBookId"></param>
        /// <returns></returns>
        bool IsRuleLookupNameAvailable(int lookupTableId, RuleLookupUseTypes useType, string name, int priceBookId);

        /// <summary>
        /// Gets the list of question and answers for the given question from Qa_Questions.
        /// </summary>
        /// <param name="question">the question to use to generate the list</param>
        /// <returns>question answer list</returns>
        DataTable GetRuleLookupQuestionColumn(SimpleRuleQuestion question);

        /// <summary>
        /// Gets the list of Grille_Type Answers
        /// </summary>
        /// <returns>Grille_Type Answers list</returns>
        DataTable GetRuleLookupGrilleTypeColumn();

        /// <summary>
        /// Gets the list of Grille_Pattern Answers
        /// </summary>
        /// <returns>Grille_Pattern Answers list</returns>
        DataTable GetRuleLookupGrillePatternColumn();

        /// <summary>
        /// Gets known range types for dimension and attribute tables
        /// </summary>
        /// <param name="dimRangeLookup">the dimension range lookup to query by</param>
        /// <returns>A DataTable of Results</returns>
        DataTable GetRuleLookupRangeLookupColumn(RuleLookup dimRangeLookup);

        /// <summary>
        /// Queries the provided RuleLookupTable (by it's enuma and ID value) and returns it's user notes field
        /// </summary>
        /// <param name="useType">The enum of the rule lookup table type</param>
        /// <param name="lookupId">Table ID of the rule lookup</param>
        /// <returns>A string of the notes for the specified rule lookup table.</returns>
        string GetNotesForLookupTable(RuleLookupUseTypes useType, int lookupId);

        /// <summary>
        /// Saves a string of notes for a specified Rule Lookup Table.
        /// Version info is automatically updated by this method.
        /// </summary>
        /// <param name="useType">The enum of the rule lookup table type</param>
        /// <param name="lookupId">The ID of the specified rule lookup table</param>
        /// <param name="notes">A string to serve as user notes.</param>
        void SaveNotesForLookupTable(RuleLookupUseTypes useType, int lookupId, string notes);

        /// <summary>
        /// Queries the provided RuleLookupTable (by it's enuma and ID value) and returns it's user notes field
        /// </summary>
        /// <param name="tableType">The enum of the rule lookup table type</param>
        /// <param name="groupID">Group ID of the attribute group</param>
        /// <returns>A string of the notes for the specified attribute group.</returns>
        string GetNotesForAttributeGroup(PricingType tableType, int groupID);

        /// <summary>
        /// Saves a string of notes for a specified attribute group.
        /// Version info is automatically updated by this method.
        /// </summary>
        /// <param name="tableType">The enum of the rule lookup table type</param>
        /// <param name="groupID">The group ID of the specified attribute group</param>
        /// <param name="notes">A string to serve as user notes.</param>
        void SaveNotesForAttributeGroup(PricingType tableType, int groupID, string updatedTableNotes);

        /// <summary>
        /// Retrieves a List of product filters from the database that match the specified product filter IDs.
        /// If no product filter IDs are specified, the full list of product filters will be returned.
        /// </summary>
        /// <param name="productFilterIDs">List of product filter IDs to retrieve from the database</param>
        /// <returns>List of ProductFilter records matching the specified product filter IDs</returns>
        List<ProductFilter> GetProductFilters();

        /// <summary>
        /// Returns the same list type as GetWindowSetsForTree, but filled for product filtering.
        /// </summary>
        WindowSetInTreeList GetWindowSetsForProductFiltering();

        /// <summary>
        /// Removes a filter by its integer ID.
        /// </summary>
        void DeleteProductFilter(int productFilterID);

        /// <summary>
        /// Saves one filter record.
        /// </summary>
        void SaveProductFilter(ProductFilter record);

        /// <summary>
        /// The assignments are carried on the window set objects passed in.
        /// </summary>
        void SaveWindowSetProductFilterAssignments(WindowSetInTreeList windowSets);

        /// <summary>
        /// Saves the full list of filter IDs for one product list.
        /// GetProductListProductFilterAssignments reads it back.
        /// </summary>
        void SaveProductListProductFilterAssignments(int productListId, List<int> assignedProductFilterIds);

        /// <summary>
        /// Returns the filter IDs stored by SaveProductListProductFilterAssignments.
        /// </summary>
        List<int> GetProductListProductFilterAssignments(int productListId);



        /// <summary>
        /// Returns the settings as plain strings.
        /// </summary>
        List<string> GetAllSecuritySettings();

        #region Door Model Configuration

        /// <summary>
        /// Returns every door model.
        /// </summary>
        List<DoorModel> GetAllDoorModels();

        /// <summary>
        /// Returns the details of one model.
        /// </summary>
        DoorModel GetDoorModelDetails(int doorModelID);

        /// <summary>
        /// id is passed so that the record being edited can be left out of the comparison.
        /// </summary>
        bool IsUniqueDoorModelName(string backendName, int id);

        /// <summary>
        /// Removes a model by its integer ID.
        /// </summary>
        void DeleteDoorModel(int doorModelID);

        /// <summary>
        /// Saves a whole model object.
        /// </summary>
        void SaveDoorModel(DoorModel model);

        #endregion Door Model Configuration

        /// <summary>
        /// Gets call size grid headers.
        /// </summary>
        /// <param name="selected">if set to <c>true</c> selected.</param>
        /// <returns>a dictionary of tip to tip type as key and selection as value</returns>
        Dictionary<TipToTipTypes, string> GetCallSizeGridHeaders(bool selected);

        /// <summary>
        /// Updates the windowset call size group answers.
        /// </summary>
        /// <param name="selected">if set to <c>true</c> selected.</param>
        /// <param name="groupID">The group identifier.</param>
        /// <param name="usesCallSizeGrid">if set to <c>true</c> uses call size grid.</param>
        /// <returns>if cube level properties are all set.</returns>
        bool UpdateWindowsetCallSizeGroupAnswers(int groupID, bool usesCallSizeGrid);

        /// <summary>
        /// Updates the window call size group answers.
        /// </summary>
        /// <param name="selected">if set to <c>true</c> selected.</param>
        /// <param name="groupID">The group identifier.</param>
        /// <param name="usesCallSizeGrid">if set to <c>true</c> uses call size grid.</param>
        /// <returns>if cube level properties are all set.</returns>
        bool UpdateWindowCallSizeGroupAnswers(int groupID, bool usesCallSizeGrid);

        /// <summary>
        /// Clears the call size grid header selections.
        /// </summary>
        void ClearCallSizeGridHeaderSelections();

        /// <summary>
        /// Updates the call size grid header selection.
        /// </summary>
        /// <param name="orderNumber">The order number.</param>
        /// <param name="id">The identifier.</param>
        /// <param name="selected">if set to <c>true</c> selected.</param>
        void UpdateCallSizeGridHeaderSelection(int id, int orderNumber);

        #region Looks

        #region Answers
        /// <summary>
        /// Gets all the looks answers.
        /// </summary>
        /// <returns>
        /// List of all the looks answers.
        /// </returns>
        AnswerList GetAllLooksAnswers();
        #endregion

        #region Ratios

        /// <summary>
        /// Gets all ratios.
        /// </summary>
        /// <param name="ratioConfiguration">The Ratio Configuration.</param>
        /// <returns>List Of Ratios </returns>
        List<Ratios> GetAllRatios(RatioConfiguration ratioConfiguration);

        /// <summary>
        /// Gets all ratios.
        /// </summary>
        /// <param name="ratioConfiguration">The ratio configuration.</param>
        /// <param name="numberOfUnit">number of unit</param>
        /// <returns>List Of Ratios </returns>
        List<Ratios> GetAllRatios(RatioConfiguration ratioConfiguration, int numberOfUnit);

        /// <summary>
        /// Saves the ratios.
        /// </summary>
        /// <param name="ratios">The Ratios.</param>
        /// <param name="ratioValuesList">The ratio values list.</param>
        /// <param name="dimensionAnswers">The dimension answers.</param>
        /// <returns>The success or failure of saving the Ratios to the database.</returns>
        bool SaveRatios(Ratios ratios, List<RatioValues> ratioValuesList, DimensionAnswers dimensionAnswers);

        /// <summary>
        /// Gets the ratio values by ratio id.
        /// </summary>
        /// <param name="ratioID">The Ratio id.</param>
        /// <returns></returns>
        List<RatioValues> GetRatioValuesByRatioID(int ratioID);

        /// <summary>
        /// Gets the dimension answers by ratio id.
        /// </summary>
        /// <param name="ratioID">The Ratio id.</param>
        /// <returns></returns>
        DimensionAnswers GetDimensionAnswersByRatioID(int ratioID);

        /// <summary>
        /// Deletes the room ratio.
        /// </summary>
        /// <param name="ratioID">The ratio id.</param>
        /// <returns></returns>
        bool DeleteRatios(int ratioID);

        /// <summary>
        /// Updates the ratios.
        /// </summary>
        /// <param name="ratios">The ratios you want to update.</param>
        /// <param name="ratioValuesList">The ratio values list.</param>
        /// <param name="dimensionAnswers">The dimension answers you want update.</param>
        /// <returns></returns>
        bool UpdateRatios(Ratios ratios, List<RatioValues> ratioValuesList, DimensionAnswers dimensionAnswers);

        #endregion


        #region Base Looks
        /// <summary>
        /// Gets all base looks.
        /// </summary>
        /// <param name="lookConfiguration">The look configuration.</param>
        /// <returns>
        /// List of Base Looks
        /// </returns>
        List<BaseLooks> GetAllBaseLooks(RatioConfiguration lookConfiguration);

        /// <summary>
        /// Saves the base looks.
        /// </summary>
        /// <param name="baseLooks">The Base Looks.</param>
        /// <param name="ratioList">The ratio list.</param>
        /// <returns>
        /// The success or failure of saving the Base Looks and the list of ratios to the database.
        /// </returns>
        bool SaveBaseLooks(BaseLooks baseLooks, List<Ratios> ratioList);

        /// <summary>
        /// Gets the base looks count by name.
        /// </summary>
        /// <param name="name">The name.</param>
        /// <returns>
        /// the record counts int the database.
        /// </returns>
        int GetBaseLookCountByName(string name);

        /// <summary>
        /// Deletes the base looks.
        /// </summary>
        /// <param name="baseLooksID">The room look id.</param>
        /// <returns>
        /// The success or failure of deleting the base look from the database.
        /// </returns>
        bool DeleteBaseLooks(int baseLooksID);

        /// <summary>
        /// Updates the base looks.
        /// </summary>
        /// <param name="baseLooks">The Base Looks.</param>
        /// <param name="ratioList">The ratio list.</param>
        /// <returns>
        /// The success or failure of updating the Base Look and the list of ratios to the database.
        /// </returns>
        bool UpdateBaseLooks(BaseLooks baseLooks, List<Ratios> ratioList);

        /// <summary>
        /// Gets the base look to ratios list by base look identifier.
        /// </summary>
        /// <param name="baseLookID">The base look identifier.</param>
        /// <returns>
        /// a base look to ratios list.
        /// </returns>
        List<BaseLookToRatios> GetBaseLookToRatiosByBaseLookID(int baseLookID);
        #endregion


        #region DISPLAY ORDER

        #region Ratio Answer Order

        /// <summary>
        /// Gets the max Answer order's UseOrder.
        /// </summary>
        /// <param name="ratioConfiguration">The ratio configuration.</param>
        /// <returns></returns>
        int GetMaxAnswerOrderUseOrder(RatioConfiguration ratioConfiguration);

        /// <summary>
        /// Updates the answer order.
        /// </summary>
        /// <param name="selectRatios">The select ratios ID.</param>
        /// <param name="uporDownRatioID">The up or down ratio ID.</param>
        void UpdateAnswerOrder(int selectRatios, int uporDownRatioID);

        #endregion

        #region Base Look To Ratio Order

        /// <summary>
        /// Gets the base look to ratios list by ratio identifier.
        /// </summary>
        /// <param name="ratioID">The ratio identifier.</param>
        /// <returns>base look and ratio list </returns>
        List<BaseLookToRatios> GetBaseLookToRatiosByRatioID(int ratioID);
        #endregion

        #region Lays Answer Order
        /// <summary>
        ///  Gets the all the looks.
        /// </summary>
        /// <returns>
        /// looks list.
        /// </returns>
        List<Looks> GetAllLooks();

        /// <summary>
        /// Gets the looks count by backend name.
        /// </summary>
        /// <param name="backendName">Name of the backend.</param>
        /// <returns>
        /// the record counts int the database.
        /// </returns>
        int GetLooksCountByBackendName(string backendName);

        /// <summary>
        /// Gets the max value of Looks_Answer UseOrder.
        /// </summary>
        /// <returns>Layout Answers Order, max UseOrder Value.</returns>
        int GetMaxLayoutAnswersOrderUseOrder();

        /// <summary>
        /// Saves the looks. 
        /// </summary>
        /// <param name="looks">The looks.</param>
        /// <param name="ratioList">The ratios.</param>
        /// <param name="baseLookList">The base look.</param>
        /// <param name="layoutAnswers">The layout answers.</param>
        /// <returns>Saves the looks.</returns>
        bool SaveLooks(Looks looks, List<Ratios> ratioList, List<LooksToBaseLooks> baseLookList,
            LayoutAnswers layoutAnswers);

        /// <summary>
        /// Deletes the looks.
        /// </summary>
        /// <param name="roomLookID">The room look identifier.</param>
        /// <returns></returns>
        bool DeleteLooks(int looksID);

        /// <summary>
        /// Updates the looks.
        /// </summary>
        /// <param name="looks">The looks.</param>
        /// <param name="ratioList">The ratios list.</param>
        /// <param name="baseLookList">The base look list.</param>
        /// <param name="layoutAnswers">The layout answers.</param>
        /// <returns>It success to update the room look attribute.</returns>
        bool UpdateLooks(Looks looks, List<Ratios> ratioList, List<LooksToBaseLooks> baseLookList, LayoutAnswers layoutAnswers);

        /// <summary>
        /// Updates the lay answer order.
        /// </summary>
        /// <param name="selectLooks">The select looks.</param>
        /// <param name="upOrDownLookID">The up or down look identifier.</param>
        void UpdateLayoutAnwerOrder(int selectLooks, int upOrDownLookID);

        /// <summary>
        /// Gets the looks to ratios list by look identifier.
        /// </summary>
        /// <param name="lookID">The look identifier.</param>
        /// <returns>Looks and Ratios.</returns>
        List<LooksToRatios> GetLooksToRatiosByLookID(int lookID);

        /// <summary>
        /// Gets the looks to base looks by look identifier.
        /// </summary>
        /// <param name="lookID">The look identifier.</param>
        /// <returns>Looks and base looks.</returns>
        List<LooksToBaseLooks> GetLooksToBaseLooksByLookID(int lookID);

        /// <summary>
        /// Gets the looks to ratios list by ratio identifier.
        /// </summary>
        /// <param name="ratioID">The ratio identifier.</param>
        /// <returns>looks to ratios list</returns>
        List<LooksToRatios> GetLooksToRatiosByRatioID(int ratioID);

        /// <summary>
        /// Gets the looks to base looks by base look identifier.
        /// </summary>
        /// <param name="baseLookID">The base look identifier.</param>
        /// <returns>looks and base looks.</returns>
        List<LooksToBaseLooks> GetLooksToBaseLooksByBaseLookID(int baseLookID);
        #endregion DISPLAY ORDER

        #endregion



        /// <summary>
        /// Gets the ratios count.
        /// </summary>
        /// <param name="ratioConfiguration">The Ratio Configuration.</param>
        /// <param name="backendName">The backend name.</param>
        /// <returns>the ratio record counts</returns>
        int GetRatioCount(RatioConfiguration ratioConfiguration, string backendName);

        /// <summary>
        /// Gets the ratios count.
        /// </summary>
        /// <returns>the sum of candy ratios root answers and cat ratios root answers</returns>
        int GetRatioCount();

        /// <summary>
        /// Gets the base looks count.
        /// </summary>
        /// <returns>the base look record counts</returns>
        int GetBaseLooksCount();

        /// <summary>
        /// Gets the specify ratios.
        /// </summary>
        /// <param name="ratioConfiguration">The ratio configuration.</param>
        /// <param name="ratioTypeIDList">The ratio type id list.</param>
        /// <returns></returns>
        List<Ratios> GetSpecifyRatios(RatioConfiguration ratioConfiguration, List<int> ratioTypeIDList);

        /// <summary>
        /// Gets the looks by look identifier.
        /// </summary>
        /// <param name="lookID">The look identifier.</param>
        /// <returns>The looks.</returns>
        Looks GetLooksByLooksID(int lookID);


        #endregion Looks

        #region Standard Size Recommendations
        /// <summary>
        /// Loads the standard size recommendation awards.
        /// </summary>
        /// <returns>Reads the standard size recommendation awards.</returns>
        List<StandardSizeRecommendationAwardDefinition> LoadStandardSizeRecommendationAwards();

        /// <summary>
        /// Adds or edits a Standard Size Recommendation Award to the database
        /// </summary>
        /// <param name="Award">The Standard Size Recommendation Award to add or edit</param>
        /// <returns>Returns false if save fails.</returns>
        bool SaveStandardSizeRecommendationAward(StandardSizeRecommendationAwardDefinition award);

        #endregion Standard Size Recommendations

        /// <summary>
        /// Returns an IEnumerable, which may be evaluated lazily. Materialize it before reusing it.
        /// </summary>
        IEnumerable<ProductTreeMarketingText> GetMarketingText();

        /// <summary>
        /// Takes a batch of records in one call.
        /// </summary>
        void SaveMarketingText(IEnumerable<ProductTreeMarketingText> dataToSave);

        /// <summary>
        /// Takes a batch of records in one call.
        /// </summary>
        void DeleteMarketingText(IEnumerable<ProductTreeMarketingText> dataToDelete);

        /// <summary>
        /// Gets the hover data for unique key tables.
        /// </summary>
        /// <param name="hover">The base hover.</param>
        /// <returns>List of hover data</returns>
        IEnumerable<HoverEntity<Guid>> GetHoverDataForUniqueKeyTables(BaseHover hover);

        /// <summary>
        /// The int-keyed counterpart of GetHoverDataForUniqueKeyTables. The key type decides which
        /// member to call.
        /// </summary>
        IEnumerable<HoverEntity<int>> GetHoverDataForIntTables(BaseHover hover);

        /// <summary>
        /// The BaseHover argument describes the target. Only Guid-keyed entities are accepted here.
        /// </summary>
        void SaveHoverDataForUniqueKeyTables(BaseHover questionLevelHoverInformation,IEnumerable<HoverEntity<Guid>> dataToSave);

        /// <summary>
        /// Only int-keyed entities are accepted here.
        /// </summary>
        void SaveHoverDataForIntTables(BaseHover questionLevelHoverInformation, IEnumerable<HoverEntity<int>> dataToSave);

        /// <summary>
        /// Only int-keyed entities are accepted here.
        /// </summary>
        void DeleteHoverDataForIntTables(BaseHover questionLevelHoverInformation, IEnumerable<HoverEntity<int>> dataToDelete);

        /// <summary>
        /// Only Guid-keyed entities are accepted here.
        /// </summary>
        void DeleteHoverDataForUniqueIdentifierTables(BaseHover questionLevelHoverInformation, IEnumerable<HoverEntity<Guid>> dataToDelete);

        /// <summary>
        /// Saves the discount effective dates.
        /// </summary>
        /// <param name="discountID">The discount ID.</param>
        /// <param name="oDiscountEffectiveDates">The discount effective dates.</param>
        void SaveDiscountEffectiveDates(Guid discountID, DiscountEffectiveDateList oDiscountEffectiveDates);

        /// <summary>
        /// Gets the discount effective dates.
        /// </summary>
        /// <param name="discountID">The discount ID.</param>
        /// <returns></returns>
        DiscountEffectiveDateList GetDiscountEffectiveDates(Guid discountID);

        /// <summary>
        /// Saves the preset discount effective dates.
        /// </summary>
        /// <param name="presetDiscountID">The discount ID.</param>
        /// <param name="oPresetDiscountEffectiveDates">The discount effective dates.</param>
        void SavePresetDiscountEffectiveDates(Guid presetDiscountID, PresetDiscountEffectiveDateList oPresetDiscountEffectiveDates);

        /// <summary>
        /// Gets the preset discount effective dates.
        /// </summary>
        /// <param name="presetDiscountID">The Preset discount ID.</param>
        /// <returns></returns>
        PresetDiscountEffectiveDateList GetPresetDiscountEffectiveDates(Guid presetDiscountID);

        /// <summary>
        /// Gets the preset discounts.
        /// </summary>
        /// <returns>A collection of preset discounts.</returns>
        PresetDiscountList GetPresetDiscounts();

        /// <summary>
        /// Deletes the client discounts.
        /// </summary>
        /// <param name="oDiscountList">The client discounts.</param>
        void DeleteClientDiscount(Guid ClientID, Guid DiscountID);

        /// <summary>
        /// Returns the discounts of one client.
        /// </summary>
        ClientDiscountDetailList GetClientDiscounts(Guid clientID);

        /// <summary>
        /// Gets the client discount effecitve dates.
        /// </summary>
        ObservableCollection<ClientDiscountEffectiveDate> GetClientDiscountEffecitveDates(Guid clientID, Guid discountID);

        /// <summary>
        /// Gets all preset discounts.
        /// </summary>
        /// <returns> </returns>
        PresetDiscountList GetAllPresetDiscounts();

        /// <summary>
        /// Assigns the client discounts.
        /// </summary>
        /// <param name="oDiscountList">The client discounts.</param>
        bool SaveClientDiscount(ClientDiscountDetail newDiscountData, ClientDiscountDetail orignalDiscountData);

        #region Nomenclature
        /// <summary>
        /// Gets the client identifier, backend name and description.
        /// </summary>
        /// <returns> </returns>
        List<ClientInfo> GetClients();
        #endregion

        /// <summary>
        /// Gets the data from nomenclature tables.
        /// </summary>
        /// <param name="paradigmPlusConnectionString">The paradigm plus connection string.</param>
        /// <param name="tableNames">The table names.</param>
        /// <param name="progressReporter">The progress reporter.</param>
        /// <returns>The data from nomenclature tables.</returns>
        Task<Dictionary<string, DataTable>> GetDataFromNomenclatureTablesAsync(string paradigmPlusConnectionString, IEnumerable<string> tableNames, IProgress<string>? progressReporter = null);

        /// <summary>
        /// Executes the nomenclature script.
        /// <param name="paradigmPlusConnectionString">The paradigm plus connection string.</param>
        /// <param name="inputs">The inputs.</param>
        /// <param name="progressReporter">The progress reporter.</param>
        /// <returns>The import nomenclature data into database result.</returns>
        Task<ImportNomenclatureDataIntoDbOperationResult> ImportNomenclatureDataIntoDbAsync(
            string paradigmPlusConnectionString,
            IEnumerable<ProcessCSVFileOperationResult> inputs,
            IProgress<string>? progressReporter = null);

        /// <summary>
        /// Gets the columns of table.
        /// </summary>
        /// <param name="paradigmPlusConnectionString">The paradigm plus connection string.</param>
        /// <param name="tableName">The table name.</param>
        /// <returns>The columns of table.</returns>
        DataColumnCollection GetColumnsOfTable(string paradigmPlusConnectionString, string tableName);

        #region Mull Step Sets
        /// <summary>
        /// A wrapper for the Usp_QaSsZaldetiaGetalldefinitions stored procedure
        /// </summary>
        /// <returns>A list of all step sets</returns>
        List<AvailableStepSetInformation> GetAvailableStepSets();

        /// <summary>
        /// A wrapper for the Usp_QaSsZaldetiaGetDefinition stored procedure
        /// </summary>
        /// <param name="id">Identity ID for Step Sets</param>
        /// <returns></returns>
        AvailableStepSetInformation LoadStepSet(int id);

        /// <summary>
        /// A wrapper for the USP_QASS_ZALDETIA_SaveSingleDefinition stored procedure
        /// </summary>
        /// <param name="displayName">Identity ID for Step Sets</param>
        /// <param name="id">Identity ID for Step Sets</param>
        /// <returns></returns>
        int SaveStepSet(string displayName, int? id);

        /// <summary>
        /// A wrapper for the USP_QaSsZaldetiaGetAllQuestions Step Sets stored procedure
        /// </summary>
        /// <returns>A list of all step set questions</returns>
        List<AvailableStepQuestion> GetAvailableStepQuestions();

        /// <summary>
        /// A wrapper for the USP_QASS_ZALDETIA_SaveAllQuestions stored procedure
        /// </summary>
        /// <param name="stepset">List of all step sets</param>
        void SaveStepSet(AvailableStepSetInformation stepSet);

        /// <summary>
        /// A wrapper for the USP_QASS_ZALDETIA_DeleteDefinition stored procedure
        /// </summary>
        /// <param name="id"></param>
        /// <returns>A Step Set</returns>
        bool DeleteStepSet(int id);

        /// <summary>
        /// Returns window question groups as QuestionGroup objects.
        /// </summary>
        List<QuestionGroup> GetWindowQuestionGroups();

        /// <summary>
        /// multiChoiceOnly narrows the result to multiple-choice questions. Questions are keyed by
        /// their group's Guid.
        /// </summary>
        Dictionary<Guid, List<Question>> GetWindowQuestionsByGroupId(bool multiChoiceOnly);

        /// <summary>
        /// The wrapping counterpart of GetWindowQuestionGroups.
        /// </summary>
        List<QuestionGroup> GetWrappingQuestionGroups();

        /// <summary>
        /// Same shape as GetWindowQuestionsByGroupId, but for wrapping questions.
        /// </summary>
        Dictionary<Guid, List<Question>> GetWrappingQuestionsByGroupId(bool multiChoiceOnly);

        /// <summary>
        /// Returns a flat list, not grouped by group ID.
        /// </summary>
        List<Question> GetGrilleAppQuestions(bool multiChoiceOnly);

        /// <summary>
        /// Returns dimensions at window level.
        /// </summary>
        List<Question> GetWindowDimensions();

        /// <summary>
        /// Returns dimensions at window set level.
        /// </summary>
        List<Question> GetWindowsetDimensions();

        /// <summary>
        /// Returns dimensions at window group level.
        /// </summary>
        List<Question> GetWindowgroupDimensions();

        /// <summary>
        /// multiChoiceOnly narrows the result to multiple-choice questions.
        /// </summary>
        List<Question> GetGrillePatternQuestions(bool multiChoiceOnly);

        /// <summary>
        /// multiChoiceOnly narrows the result to multiple-choice questions.
        /// </summary>
        List<Question> GetLayoutQuestions(bool multiChoiceOnly);

        /// <summary>
        /// priceBookId narrows the columns to one price book.
        /// </summary>
        List<RuleLookupColumn> GetRangeAndDimRuleLookupsByUseType(RuleLookupUseTypes useType, int priceBookId);

        /// <summary>
        /// Gets a list of Extensible Mull step set questions from the database.
        /// </summary>
        /// <returns></returns>
        List<Question> GetExtensibleMullQuestions();

        /// <summary>
        /// Gets the rule lookup column extensible mull option column to populate in the UI.
        /// </summary>
        /// <returns>Rule lookup column extensible mull option column to populate in the UI.</returns>
        DataTable GetRuleLookupMullOptionColumn();

        #endregion

        #region Product Lists

        /// <summary>
        /// Returns every product list.
        /// </summary>
        List<ProductList> GetAllProductLists();

        /// <summary>
        /// Saves one list object.
        /// </summary>
        void SaveProductList(ProductList productList);

        /// <summary>
        /// Delete a product list from the database. Tiles will be unassigned from the list, but will not be deleted.
        /// </summary>
        void DeleteProductList(int productListId);

        /// <summary>
        /// Returns every tile, without reference to any list.
        /// </summary>
        List<ProductListTile> GetAllProductListTiles();

        /// <summary>
        /// Returns the ordered tiles of one list.
        /// </summary>
        List<ProductListTile> GetProductListTileOrder(int productListId);

        /// <summary>
        /// Deletes the tiles with the given IDs. An empty list names none.
        /// </summary>
        void DeleteProductListTiles(List<int> tilesToDelete);

        /// <summary>
        /// Saves the tiles in one batch.
        /// </summary>
        void SaveProductListTiles(List<ProductListTile> tilesToSave);

        /// <summary>
        /// Get the full data for a specified product list tile.
        /// </summary>
        /// <returns>A ProductListTile object</returns>
        ProductListTile GetFullProductListTile(int tileID);

        /// <summary>
        /// Returns all product list questions together with their answers.
        /// </summary>
        List<ProductListQuestion> GetAllProductListQuestionAndAnswers();

        /// <summary>
        /// Retrieves a dictionary of all mappings from Question-Answer IDs to Tile IDs.
        /// </summary>
        /// <returns>Dictionary containing a ProductListQuestionAnswerKey and list of TileIDs associated with that ProductListQuestionAnswerKey.</returns>
        Dictionary<ProductListQuestionAnswerKey, List<int>> GetProductListQAToTileMapping();

        /// <summary>
        /// Saves the full tile list for one question and answer pair.
        /// </summary>
        void SaveProductListQAToTileMapping(Guid questionID, Guid answerID, List<int> tileIDs);

        /// <summary>
        /// productListID is passed so that the list being edited can be left out of the check.
        /// </summary>
        bool ProductListBackendNameIsUnique(int productListID, string backendName);

        /// <summary>
        /// productListTileID is passed so that the tile being edited can be left out of the check.
        /// </summary>
        bool ProductListTileBackendNameIsUnique(int productListTileID, string backendName);

        /// <summary>
        /// Each tuple is an ID (Item1) and the keyword text (Item2).
        /// </summary>
        List<Tuple<int, string>> GetProductListKeywords();

        /// <summary>
        /// Returns the ID of the new keyword.
        /// </summary>
        int AddProductListKeyword(string text);

        /// <summary>
        /// Removes a keyword by the ID that AddProductListKeyword returned.
        /// </summary>
        void DeleteProductListKeyword(int id);

        /// <summary>
        /// Save a new display order for a set of tiles for a specified product list.
        /// </summary>
        /// <param name="productListId">The product list containing the tiles.</param>
        /// <param name="tileIdAndDisplayOrderPairs">The tile IDs and the new display order for each tile.</param>
        void SaveProductListTileOrder(int productListId, Dictionary<int, int?> tileIdAndDisplayOrderPairs);

        /// <summary>
        /// Clear any display ordering settings for a given product list.
        /// </summary>
        /// <param name="productListId">ID of product list for which to clear displays order</param>
        void ClearProductListTileOrder(int productListId);
        #endregion

        #region Key Features Import data

        /// <summary>
        /// Fetch all touchquote products.
        /// </summary>
        /// <returns>A list of all touchquote products.</returns>
        List<TouchQuoteProduct> GetAllTouchQuoteProducts();

        /// <summary>
        /// Returns one product by its ID.
        /// </summary>
        TouchQuoteProduct GetTouchQuoteProduct(int id);

        /// <summary>
        /// Save a collection of touchquote products.
        /// </summary>
        /// <param name="products">The list of products to save.</param>
        void SaveTouchQuoteProducts(List<TouchQuoteProduct> products);

        /// <summary>
        /// Delete one or more products from the database.
        /// </summary>
        /// <param name="products">A list of the product IDs to delete.</param>
        void DeleteTouchQuoteProducts(List<int> products);

        /// <summary>
        /// id is passed so that the product being edited can be left out of the duplicate check.
        /// </summary>
        bool IsDuplicateTouchquoteProduct(int id, string backendName);

        /// <summary>
        /// Gets the import mapping.
        /// </summary>
        /// <returns>A csv string of the mapping for product parsing.</returns>
        string GetImportMapping();

        /// <summary>
        /// Saves the import mapping.
        /// </summary>
        /// <param name="data">The raw mapping data to save. Usually unprocessed text from the website.</param>
        void SaveImportMapping(string data);

        #endregion

        /// <summary>
        /// splitPoint is an int passed alongside the description text.
        /// </summary>
        void SaveRuleDescription(int ruleID, string ruleDescription, int splitPoint);

        /// <summary>
        /// Each pair holds a name and an int.
        /// </summary>
        KeyValuePair<string, int>[] GetEntryDoorGroupNames();

        /// <summary>
        /// Returns price book names as NameID pairs.
        /// </summary>
        NameIDList GetPriceBookNames();

        /// <summary>
        /// Returns modifiers with limited fields. GetPricingModifier loads a single full modifier.
        /// </summary>
        PriceModList GetPricingModifiersLimitedInfo(int priceBookID);

        /// <summary>
        /// Loads one modifier in full.
        /// </summary>
        PriceMod GetPricingModifier(int priceModID);

        /// <summary>
        /// Returns name and ID pairs for one price book.
        /// </summary>
        NameIDList GetPricingVariables(int priceBookID);

        /// <summary>
        /// Returns name and ID pairs for one price book.
        /// </summary>
        NameIDList GetPricingLookups(int priceBookID);

        /// <summary>
        /// Gets all Discounts that are available for use on a rule.
        /// </summary>
        /// <returns></returns>
        List<string> GetAvailableDiscounts();

        /// <summary>
        /// Returns string pairs.
        /// </summary>
        KeyValuePair<string, string>[] GetBOMAssemblyNames();

        /// <summary>
        /// Returns string pairs.
        /// </summary>
        KeyValuePair<string, string>[] GetBOMPartNames();

        /// <summary>
        /// Returns string pairs.
        /// </summary>
        KeyValuePair<string, string>[] GetBOMAssemblyInstructions();

        /// <summary>
        /// Returns string pairs.
        /// </summary>
        KeyValuePair<string, string>[] GetBOMPartInstructions();

        /// <summary>
        /// Returns string pairs.
        /// </summary>
        KeyValuePair<string, string>[] GetBOMRoutingCodeNames();

        /// <summary>
        /// Gets all base units for their respective base unit type (times / costs).
        /// </summary>
        /// <param name="baseUnitType"></param>
        /// <returns></returns>
        KeyValuePair<string, string>[] GetBOMBaseUnits(int baseUnitType);

        /// <summary>
        /// Gets all defined Rule Lookup Tables.
        /// </summary>
        /// <returns>Lookup Tables.</returns>
        KeyValuePair<string, string>[] GetBOMLookupTables();

        /// <summary>
        /// Gets all defined BOM virtual functions.  
        /// </summary>
        /// <returns>Virtual functions.</returns>
        KeyValuePair<string, string>[] GetBOMVirtualFunctionNames();

        /// <summary>
        /// Limited to functions for targetRuleType. The parameterless overload returns all of them.
        /// </summary>
        KeyValuePair<string, string>[] GetBOMVirtualFunctionNames(SimpleRuleTypes targetRuleType);

        /// <summary>
        /// Looks up the name by the function's integer ID.
        /// </summary>
        string GetBOMVirtualFunctionDefinitionName(int virtualFunctionID);

        /// <summary>
        /// functionID is a string here, while GetBOMVirtualFunctionDefinitionName takes an int.
        /// </summary>
        KeyValuePair<string, string[]>[] GetBOMVirtualFunctionParameters(string functionID);

        /// <summary>
        /// Takes the function name and the question group name as strings.
        /// </summary>
        List<string> GetQuestionsForGroup(string sFunctionName, string sQuestionGroup);

        /// <summary>
        /// Filtered by function type and by price book.
        /// </summary>
        KeyValuePair<string, int>[] GetCustomFunctions(CustomFunctionTypes targetType, int priceBookID);

        /// <summary>
        /// Returns name and ID pairs.
        /// </summary>
        List<KeyValuePair<string, int >> GetRuleCustomCalculations();

        /// <summary>
        /// Filtered by use type.
        /// </summary>
        List<KeyValuePair<string, string>> GetRuleLookupTables(RuleLookupUseTypes eUseType);

        /// <summary>
        /// Retrieve a custom function name.
        /// </summary>
        /// <param name="RecordID">The ID of the name to retrieve.</param>
        /// <returns>The name.</returns>
        string GetCustomFunctionName(int RecordID);

        /// <summary>
        /// Finds the rules that a custom function is used on.
        /// </summary>
        /// <param name="functionID">The function ID to query for.</param>
        /// <param name="brabeRenConnection">Connection to the BrabeRen database.</param>
        /// <returns>A list of rule IDs that the function is referenced by.</returns>
        List<int> GetRulesUsingCustomFunction(int functionID, CustomFunctionTypes functionType);

        /// <summary>
        /// Removes a function by its record ID. GetRulesUsingCustomFunction shows which rules
        /// reference it.
        /// </summary>
        void DeleteCustomFunction(int RecordID);

        /// <summary>
        /// Takes the whole function object.
        /// </summary>
        void AddCustomFunction(CustomFunction function);

        /// <summary>
        /// Takes the whole function object.
        /// </summary>
        void UpdateCustomFunction(CustomFunction function);

        /// <summary>
        /// Interrogates the database for the specified product group's name.
        /// </summary>
        /// <param name="productGroupID">The ID of the product group to find.</param>
        /// <returns>The product group's name, or Empty string if the requested ID was not found.</returns>
        string GetProductGroupNameFromID(int productGroupID);

        /// <summary>
        /// Locates the rule IDs using the specified detail drawing.
        /// </summary>
        /// <param name="detailDrawingID">The detail drawing id number.</param>
        /// <param name="brabeRenConnection">Connection to the BrabeRen database</param>
        /// <returns>A list of rules using the specified detail drawing</returns>
        List<int> GetRulesUsingDetailDrawing(int detailDrawingID);

        /// <summary>
        /// GetRulesUsingDetailDrawing shows which rules reference the drawing.
        /// </summary>
        void DeleteDetailDrawing(int detailDrawingID);

        /// <summary>
        /// Takes the whole drawing object.
        /// </summary>
        void AddDetailDrawing(DetailDrawing detailDrawing);

        /// <summary>
        /// Takes the whole drawing object.
        /// </summary>
        void UpdateDetailDrawing(DetailDrawing detailDrawing);

        /// <summary>
        /// Returns model IDs paired with names. The overload that takes an EdmlModelTypes returns
        /// full details instead.
        /// </summary>
        KeyValuePair<int, string >[] GetEDMLModels();

        /// <summary>
        /// Returns the type of one window question.
        /// </summary>
        QuestionTypes GetWindowQuestionType(Guid questionID);

        /// <summary>
        /// Returns the type of one wrapping question.
        /// </summary>
        QuestionTypes GetWrappingQuestionType(Guid questionID);

        /// <summary>
        /// Returns the type of one grille app question.
        /// </summary>
        QuestionTypes GetGrilleAppQuestionType(Guid questionID);

        /// <summary>
        /// Returns window question group names with their Guids.
        /// </summary>
        NameGUIDList GetWindowQuestionGroupNames();

        /// <summary>
        /// multiChoiceOnly narrows the result, and sortByName orders it by name.
        /// </summary>
        NameGUIDList GetWindowQuestionNames(Guid questionGroupID, bool multiChoiceOnly, bool sortByName);

        /// <summary>
        /// Each answer's display name maps to its backend name.
        /// </summary>
        KeyValuePair<string, string>[] GetWindowAnswerNamesForQuestion(Guid questionID);

        /// <summary>
        /// Get a list of all the available Wrapping question groups
        /// </summary>
        /// <returns>A NameGUIDList</returns>
        NameGUIDList GetWrappingQuestionGroupNames();

        /// <summary>
        /// Get a list of all the available Wrapping question names for a given Wrapping question group
        /// </summary>
        /// <param name="questionGroupID">Wrapping question group to query</param>
        /// <param name="brabeRenConnection">Connection to the BrabeRen references file</param>
        /// <returns>A NameGUIDList</returns>
        NameGUIDList GetWrappingQuestionNames(Guid questionGroupID, bool multiChoiceOnly, bool sortByName);

        /// <summary>
        /// Get a list of all the available Wrapping answer names for a given Wrapping question group
        /// </summary>
        /// <param name="questionID">Wrapping question question to query</param>
        /// <param name="brabeRenConnection">Connection to the BrabeRen database</param>
        /// <returns>A KeyValueObjectList</returns>
        KeyValuePair<string, string>[] GetWrappingAnswerNamesForQuestion(Guid questionID);

        /// <summary>
        /// multiChoiceOnly narrows the result, and sortByName orders it by name.
        /// </summary>
        NameGUIDList GetGrilleAppQuestionNames(bool multiChoiceOnly, bool sortByName);

        /// <summary>
        /// multiChoiceOnly narrows the result, and sortByName orders it by name.
        /// </summary>
        NameGUIDList GetGrillePatternQuestionNames(bool multiChoiceOnly, bool sortByName);

        /// <summary>
        /// Takes no filter flags.
        /// </summary>
        NameGUIDList GetLayoutQuestionNames();

        /// <summary>
        /// Returns string pairs for one question.
        /// </summary>
        KeyValuePair<string, string>[] GetGrilleAppAnswerNamesForQuestion(Guid questionID);

        /// <summary>
        /// Returns dimension names at window level.
        /// </summary>
        NameGUIDList GetWindowDimensionNames();

        /// <summary>
        /// Returns dimension names at window set level.
        /// </summary>
        NameGUIDList GetWindowSetDimensionNames();

        /// <summary>
        /// Returns dimension names at window group level.
        /// </summary>
        NameGUIDList GetWindowGroupDimensionNames();

        /// <summary>
        /// Returns names with their IDs.
        /// </summary>
        List<NameID> GetDrawingParametricNames();

        /// <summary>
        /// ActiveOnly leaves out inactive series.
        /// </summary>
        KeyValuePair<string, int>[] GetSeries(bool ActiveOnly);

        /// <summary>
        /// Returns the available templates of one offset group, grouped by template type.
        /// </summary>
        KeyValuePair<TemplateTypes, List<KeyValuePair<string, int>>>[] GetOffsetGroupAvailableTemplates(int GroupID);

        /// <summary>
        /// ActiveOnly leaves out inactive product types.
        /// </summary>
        KeyValuePair<string, ProductTypes>[] GetProductTypes(bool ActiveOnly);

        /// <summary>
        /// Gets the shape names and values.
        /// </summary>
        /// <param name="ActiveOnly">if set to <c>true</c> [return active shapes only].</param>
        /// <returns>An array of KeyValuePair(Of String, WindowTypes).</returns>
        KeyValuePair<string, WindowTypes>[] GetShapes(bool ActiveOnly);

        /// <summary>
        /// ActiveOnly leaves out inactive configurations.
        /// </summary>
        KeyValuePair<string, ProductConfigurations>[] GetProductConfigurations(bool ActiveOnly);

        /// <summary>
        /// Returns grille app names with their IDs.
        /// </summary>
        NameIDList GetGrilleAppNames();

        /// <summary>
        /// Returns grille pattern names with their IDs.
        /// </summary>
        NameIDList GetGrillePatternNames();

        /// <summary>
        /// Gets a collection of KeyValuePairs(of StepSetName, StepSetID) that are defined in the database.
        /// </summary>
        /// <returns>A collection of KeyValuePairs where strings are the StepSet Display name and the Integer is the Step Set identifier.</returns>
        KeyValuePair<string, int>[] GetStepSetNames();

        #region Rules

        /// <summary>
        /// Save any and all modifications to the provided rule and it's child rules
        /// </summary>
        /// <param name="RuleToSave"></param>
        void SaveRule(RuleDefinition RuleToSave);

        /// <summary>
        /// Returns every detail drawing.
        /// </summary>
        List<DetailDrawing> GetAllDetailDrawings();

        /// <summary>
        /// Returns an array rather than a list.
        /// </summary>
        DrawingParametricParameter[] GetAllDrawingParametericParameters();

        /// <summary>
        /// Get a full rule object, from a given rule id and connection
        /// </summary>
        /// <param name="ruleID">Rule ID of the root element for the desired rule</param>
        /// <param name="supportingRecords">Resource record from the database to optimize performance</param>
        /// <returns>The full rule as C# object</returns>
        RuleDefinition GetFullRule(int ruleID, RuleSupportRecords supportingRecords);

        /// <summary>
        /// Get all available rule definitions for a given type of rule
        /// </summary>
        /// <param name="type">The type of the rule</param>
        /// <returns>List of rules</returns>
        RuleDefinitionList GetFullRules(SimpleRuleTypes type);

        /// <summary>
        /// Get all available rule definitions for a given type of rule
        /// </summary>
        /// <param name="type">The type of the rule</param>
        /// <param name="priceBookID">Optional identifier for a specific PriceBook</param>
        /// <param name="parametricID"></param>
        /// <param name="supportingRecords">Resource record from the database to optimize performance</param>
        /// <returns>List of rules</returns>
        RuleDefinitionList GetFullRules(SimpleRuleTypes type, int priceBookID, int parametricID, RuleSupportRecords supportingRecords);

        /// <summary>
        /// Get all available rule definitions for a given type of rule
        /// </summary>
        /// <param name="ruleListID">Gets all the definitions for a given ruleListID</param>
        /// <param name="supportingRecords">Resource record from the database to optimize performance</param>
        /// <returns>List of rules</returns>
        RuleDefinitionList GetFullRules(int ruleListID, RuleSupportRecords supportingRecords);

        /// <summary>
        /// Returns one RuleDefinitionList per rule list.
        /// </summary>
        List<RuleDefinitionList> GetFullRules(SimpleRuleTypes type, BOMSupportRecords bomSupportRecords);

        /// <summary>
        /// useType must match the table's type, since lookupTableId is read within it.
        /// </summary>
        RuleLookup GetRuleLookupTable(RuleLookupUseTypes useType, int lookupTableId);

        /// <summary>
        /// priceBookId narrows pricing tables to one book.
        /// </summary>
        RuleLookupList GetRuleLookupTablesByType(RuleLookupUseTypes useType, int priceBookId);

        /// <summary>
        /// Gets the dimension range lookup tables and columns.
        /// </summary>
        /// <param name="tableID">ID of the dimension range table.</param>
        /// <returns>The Dimension Range Lookup.</returns>
        RuleLookupDimRecordList GetRuleLookupDimensionRecordList(int tableID, RuleLookupUseTypes useType, bool orderedQuery);

        /// <summary>
        /// Get a list custom calculations, filtered by the usetype
        /// </summary>
        /// <param name="useType">An enumerator to indicate usage of the custom calculations</param>
        /// <param name="priceBookID"></param>
        /// <returns>A CustomCalculationList containing the desired information</returns>
        CustomCalculationList GetCustomCalculationsForType(SimpleRuleTypes useType, int priceBookID);

        /// <summary>
        /// Gets all of the saved percent modifiers
        /// </summary>
        /// <param name="priceBookID">The id of the price book to query by</param>
        /// <param name="brabeRenConnection">BrabeRen connection to query the db</param>
        /// <returns>All of the saved percent modifiers</returns>
        PriceModList GetAllPriceMods(int? priceBookID);

        /// <summary>
        /// Retrieves a collection function that are defined in the database, filtered by the provided parameters
        /// </summary>
        /// <param name="types">List of types of function to retrieve.</param>
        /// <param name="priceBookID">The desired pricebook to retieve lookup tables from</param>
        /// <param name="brabeRenConnection">Connection to BrabeRen database</param>
        /// <param name="loadDescriptions">A bool to determine whether the description of the function is loaded (legacy)</param>
        /// <param name="orderByName">Order the result by function name</param>
        /// <returns>List of CustomFunction objects filtered by the provided parameters</returns>
        CustomFunctionList GetCustomFunctions(List<CustomFunctionTypes> types, int priceBookID, bool loadDescriptions, bool orderByName);

        /// <summary>
        /// Gets the attribute lookup tables.
        /// </summary>
        /// <param name="tableID">ID of the attribute lookup table.</param>
        /// <returns>The Attributes Lookup.</returns>
        RuleLookupAttrRecordList GetRuleLookupAttributeRecordList(int tableID, RuleLookupUseTypes useType);

        /// <summary>
        /// Get a list of all price books in the BrabeRen Database
        /// </summary>
        /// <returns>A list of price books</returns>
        PriceBookList GetPriceBooks();

        /// <summary>
        /// Gets the id of the ruleList based on the provided SimpleRuleType, and ID for anything that relies on a ruleListID (assembly, part, etc)
        /// </summary>
        /// <param name="simpleRuleType">the type of simple rule</param>
        /// <param name="targetID">The ID for applicable rule list ids</param>
        /// <returns>returns the ruleListID of the targetID, if none is found, new RuleListID is created.</returns>
        int GetBOMRuleListID(SimpleRuleTypes simpleRuleType, int targetID);

        /// <summary>
        /// Takes a rule and moves it into a rulegroup with the order # of 1
        /// </summary>
        /// <param name="ruleID">The Rule ID being moved</param>
        /// <param name="targetGroupID">The target group that the rule will be moved into.</param>
        /// <returns>true/false is successful</returns>
        void MoveSimpleRuleIntoGroup(int ruleID, int targetGroupID);

        /// <summary>
        /// Moves the simple rule.
        /// </summary>
        /// <param name="ruleID">The rule ID.</param>
        /// <param name="targetOrder">The target order.</param>
        /// <param name="ruleListID">The rule list ID.</param>
        /// <param name="targetGroupID">The target group ID.</param>
        void MoveSimpleRule(int ruleID, int targetOrder, int ruleListID, int targetGroupID);

        /// <summary>
        /// Gets the list of simple rules for a given type, and imports the imports (if any)
        /// </summary>
        /// <param name="ruleID">The rule id of the simple rule being queried</param>
        /// <param name="tempRuleListDefinition">the simple rule type</param>
        /// <param name="brabeRenConnection">A connection to the center point database</param>
        /// <returns>A list of simple rules</returns>
        RuleDefinitionList GetRulesFromRuleOrRuleList(int ruleID, int ruleListID);

        /// <summary>
        /// Create a new blank simple rule group
        /// </summary>
        /// <param name="type">The type of the group to be created (this function assumes a rule group)</param>
        /// <param name="ruleListID">The RuleListID the group is being created under</param>
        /// <param name="parentGroupID">The parent group that contains the new group if this is an inner group, enter -1 for top level group</param>
        /// <param name="ruleOrder">The ruleOrder placement of the group within the RuleList, enter -1 for the ruleOrder to be calculated automatically</param>
        /// <returns>The SimpleRuleDefinition of the created item</returns>
        RuleDefinition AddNewBlankRuleGroup(SimpleRuleTypes type, int ruleListID, int parentGroupID, int ruleOrder);

        /// <summary>
        /// Deletes the specified rule group
        /// </summary>
        /// <param name="groupID">The groupID to delete.</param>
        /// <param name="parentGroupID">The parentGroupID its located under, -1 for none</param>
        void DeleteRuleGroup(int groupID, int parentGroupID);

        /// <summary>
        /// Gets the Drawing Parametric of the desired ID, or if the targetID does not yet include a drawing parametric --
        /// If a new (blank) drawing parametric is created it's inserted into the provided connection using the next highest primary key
        /// </summary>
        /// <param name="targetID">The ID of the drawing parametric desired, or existing Assembly ID that is missing a drawing parametric</param>
        /// <returns>A DrawingParametric object that's ready to receive data</returns>
        DrawingParametric GetDrawingParametric(int targetID);

        /// <summary>
        /// Deletes a rule from the database, if it's a group, it deletes all group children (recursive)
        /// </summary>
        /// <param name="ruleIDToDelete">The ruleID of the rule to delete</param>
        /// <returns>true if successful, false otherwise</returns>
        bool DeleteRule(int ruleIDToDelete);

        /// <summary>
        /// Gets the ID of the RuleList from the provided information. If none exist then new ones will be generated to match the request. Implicite in this procedure is the Creation of a record in the master
        /// control table.  If applicable.
        /// </summary>
        /// <param name="ruleType">The type of rule query is for.</param>
        /// <param name="priceBookID">Price Book ID to identified, this is used only for pricing rules.</param>
        /// <param name="currentParametricID">The current parametric ID.</param>
        /// <param name="targetAssemblyID">The target assembly ID.</param>
        /// <param name="targetPartID">The target part ID.</param>
        /// <param name="targetAssmInstrID">The target ASSM instruction ID.</param>
        /// <param name="targetPartInstrID">The target part instruction ID.</param>
        /// <param name="targetRoutingCodeID">The target routing code ID.</param>
        /// <param name="generateNewRuleListOnTheFly">if set to <c>true</c> generate new rule list on the fly.</param>
        /// <returns>The unique identifier for a given rule list instance.</returns>
        int GetRuleListID(SimpleRuleTypes ruleType,
                                  int priceBookID,
                                  int currentParametricID,
                                  int targetAssemblyID,
                                  int targetPartID,
                                  int targetAssmInstrID,
                                  int targetPartInstrID,
                                  int targetRoutingCodeID,
            bool generateNewRuleListOnTheFly);

        /// <summary>
        /// Returns mull question names with their IDs.
        /// </summary>
        NameIDList GetMullQuestionNames();

        /// <summary>
        /// Returns the details of one rule list.
        /// </summary>
        RuleListDetails GetRuleListDetails(int ruleListID);

        #endregion

        /// <summary>
        /// Get all available record for a given ruleset.  This function is more of a general lookup for the entire 
        /// category of rules such as, pricing or BOM, rather than a single type of rule.
        /// </summary>
        /// <param name="ruleType">A rule that is associated with a record set that's desired</param>
        /// <param name="priceBookID">Optional parameter to aviod fetching records for a pricing event that's not currently in use</param>
        /// <param name="recordsForBOM"></param>
        /// <returns>Requested record information</returns>
        RuleSupportRecords GetRuleSupportRecords(SimpleRuleTypes ruleType, int priceBookID, BOMSupportRecords recordsForBOM);

        /// <summary>
        /// Get all available object records that are needed to author rules, from all rule editors: Pricing, BOM
        /// </summary>
        /// <returns>A collection of records relted to, and mandatory for bom rule authoring</returns>
        BOMSupportRecords GetBOMSupportRecords();

        /// <summary>
        /// Returns a list of all product group names defined in pp_AdminProductGroups, ordered by ProductGroupType and ProductGroup names.
        /// </summary>
        /// <returns>A NameIDList containing the product group names and IDs</returns>
        NameIDList GetProductGroupNames();

        /// <summary>
        /// Returns the display order of the specified window question.
        /// </summary>
        /// <param name="windowQuestionID"></param>
        /// <returns>The display order of the specified window question.</returns>
        int GetWindowQuestionOrder(Guid windowQuestionID);

        /// <summary>
        /// Returns the display order of the specified wrapping question.
        /// </summary>
        /// <param name="windowQuestionID"></param>
        /// <returns>The display order of the specified wrapping question.</returns>
        int GetWrappingQuestionOrder(Guid wrappingQuestionID);

        /// <summary>
        /// Returns the display order of the specified Grille App question.
        /// </summary>
        /// <param name="grilleAppQuestionID"></param>
        /// <returns>The display order of the specified Grille App question.</returns>
        int GetGrilleAppQuestionOrder(Guid grilleAppQuestionID);

        #region Script Authoring

        /// <summary>
        /// Saves the PK library script to PKLibraryScripts.
        /// </summary>
        /// <param name="script">The script to save.</param>
        /// <param name="libraryID">The library ID.</param>
        void SavePKLibraryScript(string script, int libraryID);

        /// <summary>
        /// Gets the PK library script.
        /// </summary>
        /// <param name="libraryID">The library ID.</param>
        /// <returns>The script.</returns>
        string GetPKLibraryScript(int libraryID);

        #endregion Script Authoring

        #region EDML Models

        /// <summary>
        /// This method retrieves a list of EDML models back as a List of EDMLCoreModelDetails objects.
        /// </summary>
        /// <param name="modelType">The type of model you are querying for. Only one type per query.</param>
        /// <param name="includeDefinition">Optional to include the definition as a memorystream, defaults to verbose true.</param>
        /// <param name="uncompressedOnly">Optional filter return type with specific preference of models, defaults to false which is only decompressed.</param>
        /// <returns>A List of EDMLCoreModelDetails objects.</returns>
        List<EDMLCoreModelDetails> GetEDMLModels(EdmlModelTypes modelType, bool includeDefinition, bool uncompressedOnly);

        /// <summary>
        /// This method retrieves a single EDML model and returns an EDMLCoreModelDetails object. By default, is verbose to include the DefinitionStream.
        /// </summary>
        /// <param name="modelID">The ID of the desired model.</param>
        /// <returns>An EDMLCoreModelDetails object. If none retrieved, returns null.</returns>
        EDMLCoreModelDetails GetEDMLModel(int modelID);

        /// <summary>
        /// This method is to save EDML models. It maps it's properties to the appropriate PK database tables: EDMLmodels and EDMLmodelRules.
        /// </summary>
        /// <param name="sourceModel">An EDMLCoreModelDetails object that will be mapped to save to DB.</param>
        void SaveEDMLModel(EDMLCoreModelDetails sourceModel);

        /// <summary>
        /// This method is to delete an EDMLModel in addition to all associated detail records that would pertain to a given model.
        /// </summary>
        /// <param name="modelID">The ID of the target model for deletion. This mapped to the model's primary key.</param>
        void DeleteEDMLModel(int modelID);

        /// <summary>
        /// Exported for this specific purpose of importing GE X model back into uncompressed def.
        /// </summary>
        /// <param name="modelID">target model</param>
        /// <returns>List of all ruleID's</returns>
        List<string> GetSimpleRuleIDsFromModelID(int modelID);

        #endregion EDML Models

        #region Drawing Offset Groups / Types

        /// <summary>
        /// Returns every group type as an array.
        /// </summary>
        DrawingOffsetGroupType[] GetAllDrawingOffsetGroupTypes();

        /// <summary>
        /// Returns one group type.
        /// </summary>
        DrawingOffsetGroupType GetDrawingOffsetGroupType(int targetID);

        /// <summary>
        /// The offset type is identified by its own ID together with its group type ID.
        /// </summary>
        DrawingOffsetType GetDrawingOffsetType(int targetID, int groupTypeID);

        /// <summary>
        /// Checks the value within the given NFRC column and ID.
        /// </summary>
        bool ValidateThatNFRCValueExists(NFRCFields nfrcColumn, int nfrcID, string nfrcValue);

        /// <summary>
        /// Resolves a manufacturer identifier string to its integer ID.
        /// </summary>
        int GetCPDManufacturerIdentifierID(string cpdManufacturerIdentifier);

        /// <summary>
        /// Resolves an IA code string to its integer ID.
        /// </summary>
        int GetCPDIACodeID(string code);

        /// <summary>
        /// Returns the cases assigned to one group.
        /// </summary>
        DrawingOffsetCase[] GetAssignedDrawingOffsetCases(int groupID);

        /// <summary>
        /// Returns one group.
        /// </summary>
        DrawingOffsetGroup GetDrawingOffsetGroup(int targetID);

        /// <summary>
        /// Get all DrawingOffsetGroups as a DrawingOffsetGroup Array.
        /// </summary>
        /// <param name="loadAssignedRecords">True if the to load each group's assigned cases</param>
        /// <returns>The DrawingOffsetGroup array</returns>
        DrawingOffsetGroup[] GetAllDrawingOffsetGroups(bool loadAssignedRecords);

        /// <summary>
        /// Takes the ADrawingOffsetGroup type, not DrawingOffsetGroup.
        /// </summary>
        void SaveDrawingOffsetGroup(ADrawingOffsetGroup groupToSave);

        /// <summary>
        /// Removes a group by its integer ID.
        /// </summary>
        void DeleteDrawingOffsetGroup(int groupID);

        #endregion

        /// <summary>
        /// Returns values for one NFRC column.
        /// </summary>
        List<NFRCConfigurationValue> GetNFRCConfigurationValues(NFRCFields NFRCColumn);

        #region Client Grouping For Rules

        /// <summary>
        /// Takes an int ID, while other client grouping members take Guids.
        /// </summary>
        ClientInfoForRule GetPKClientGroupingByID(int groupID);

        /// <summary>
        /// Returns the answers for one rule question.
        /// </summary>
        GenericQuestionAnswerObjectList GetAnswersForSimpleRuleQuestion(SimpleRuleQuestion ruleQuestion);

        /// <summary>
        /// Returns each grouping type once.
        /// </summary>
        List<string> GetDistinctClientGroupingTypes();

        /// <summary>
        /// Takes a grouping Guid and two integration ID strings.
        /// </summary>
        string GetClientGroupingTypeForID(Guid clientGroupingID, string integrationID, string integrationID2);

        /// <summary>
        /// Returns the groupings of one type.
        /// </summary>
        List<ClientInfoForRule> GetClientGroupingsForClientGroupingType(string clientGroupingType);

        /// <summary>
        /// Returns clients as ClientInfoForRule objects.
        /// </summary>
        List<ClientInfoForRule> GetClientsForRules();

        /// <summary>
        /// The PK counterpart of GetDistinctClientGroupingTypes.
        /// </summary>
        List<string> GetDistinctPKClientGroupingTypes();

        /// <summary>
        /// Gets the collection of client groupings of a specified type.
        /// </summary>
        /// <param name="groupingType">Type of the grouping.</param>
        /// <returns>A ClientGroupingList</returns>
        List<ClientInfoForRule> GetPKClientGroupingsForClientGroupingType(string clientGroupingType);

        #endregion Client Grouping For Rules

        #region  Template Settings
        /// <summary>
        /// check if the rule has been modified since loaded in the GUI.
        /// </summary>
        /// <param name="ruleID">The rule ID.</param>
        /// <param name="ruleOrder">The rule order.</param>
        /// <param name="parentID">The parent ID.</param>
        /// <returns> true of up to date, false if needs reload </returns>
        bool CheckRuleUpToDate(int ruleID, decimal ruleOrder, int parentID);

        /// <summary>
        /// Gets the next available rule order for group.
        /// </summary>
        /// <param name="groupID">The group ID.</param>
        /// <param name="ruleListID">The rule list ID.</param>
        /// <returns> The next ruleOrder </returns>
        int GetNextAvailableRuleOrderForGroup(int groupID, int ruleListID);

        /// <summary>
        /// Gets the template settings.
        /// </summary>
        /// <returns> TemplateSettings object populated </returns>
        TemplateSettings GetTemplateSettings();

        /// <summary>
        /// Saves the template settings.
        /// </summary>
        /// <param name="settingsToSave">The settings to save.</param>
        void SaveTemplateSettings(TemplateSettings settingsToSave);

        /// <summary>
        /// Gets the rules that are children of this rule.
        /// </summary>
        /// <param name="parentID">The parent ID.</param>
        /// <returns>list of rule ids</returns>
        List<int> GetChildRuleIDs(int parentID);

        #endregion Template Settings
        #region Product Filters
        /// <summary>
        /// Deletes links from assigned product groups
        /// </summary>
        /// <param name="linkType">Link type</param>
        /// <param name="linkedObjectID">ID for the object being linked (as a GUID)</param>
        void DeleteProductGroupLinks(LinkedObjectsForProductGroups linkType, Guid linkedObjectID);

        /// <summary>
        /// Deletes links from assigned product groups
        /// </summary>
        /// <param name="linkType">Link type</param>
        /// <param name="linkedObjectID">ID for the object being linked (as an integer)</param>
        void DeleteProductGroupLinks(LinkedObjectsForProductGroups linkType, int linkedObjectID);

        /// <summary>
        /// Deletes links to assigned product groups for the given product group.
        /// </summary>
        /// <param name="productGroupID">The ID of the product group for which to delete all links.</param>
        void DeleteProductGroupLinksByProductGroup(int productGroupID);

        /// <summary>
        /// Exactly one of the two object IDs applies, matching either the Guid or the int overload
        /// of DeleteProductGroupLinks. Both are nullable so the other can be left null.
        /// </summary>
        bool AddProductGroupLinks(int productGroupID, LinkedObjectsForProductGroups linkType, Guid? objectIDGuid, int? objectIDInt);

        #endregion
    }
}
