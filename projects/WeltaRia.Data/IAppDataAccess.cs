using System;
using System.Collections.Generic;
using TormeVex;
using TormeVex.Brands;
using TormeVex.CentralizedProductFiltering;
using TormeVex.NameValue;
using TormeVex.Preferences;

namespace WeltaRia.Data
{
    /// <summary>
    /// Delegate signature for evaluating action codes
    /// </summary>
    /// <param name="evalutatorState">State information used by the evaluator</param>
    /// <param name="windowset">Current windowset</param>
    /// <param name="window">Current window</param>
    /// <param name="actionCode">Action code to evaluate</param>
    public delegate bool IsActionCodeActiveHandler(object evalutatorState, IProductDefinition windowset, IProductDefinition window, string actionCode);
    /// <summary>
    /// Delegate signature for evaluating test codes
    /// </summary>
    /// <param name="evalutatorState">State information used by the evaluator</param>
    /// <param name="windowset">Current windowset</param>
    /// <param name="window">Current window</param>
    /// <param name="testCode">Test code to evaluate</param>
    public delegate bool IsTestCodeActiveHandler(object evalutatorState, IProductDefinition windowset, IProductDefinition window, string testCode);

    /// <summary>
    /// Defines an interface for interacting with the Paradigm database for an application.
    /// </summary>
    public partial interface IAppDataAccess : IDataAccess
    {
        /// <summary>
        /// Gets security XML for the current user.
        /// </summary>
        string UserSecurityXML
        {
            // Read-only here; implementers decide how the XML for the current user is produced.
            get;

        }

        /// <summary>
        /// Gets the <see cref="ConfigNameValue">data class</see> containing configuration data for the database.
        /// </summary>
        ConfigNameValue ConfigNameValues
        {
            // Read-only; the interface gives callers no way to replace the configuration object.
            get;
        }

        /// <summary>
        /// Gets the <see cref="ParadigmPlusAppConfig">configuration data</see> for the data access component.
        /// </summary>
        ParadigmPlusAppConfig ParadigmPlusAppConfig
        {
            // The same type is passed to Clone, so a cloned session can be built from a different
            // configuration than this one.
            get;
        }

        /// <summary>
        /// Gets the <see cref="ParadigmPerformanceList">Performance data</see> for the data access component.
        /// </summary>
        ParadigmPerformanceList ParadigmPerformanceList
        {
            // Read-only accessor; the interface does not say whether the list is loaded eagerly or
            // on first access.
            get;
        }

        /// <summary>
        /// Runs the "GetAllWindowsetsInTree" stored procedure and retrieves the results.
        /// </summary>
        /// <returns>
        /// A <see cref="NameIDList">list</see> of all windowsets and their IDs.
        /// </returns>
        NameIDList GetAllWindowsetsInTree();

        /// <summary>
        /// Gets a preference group containing specially-named preferences for use with BIW's PK Testing code.
        /// </summary>
        /// <returns>A <see cref="PreferenceGroup" /> object.</returns>
        PreferenceGroup GetAttributesForPKTesting();

        /// <summary>Retrieves the list of brand IDs that are referenced by something.</summary>
        /// <remarks>
        /// Each brand that is not returned from this method is a candidate for deletion.
        /// </remarks>
        List<int> GetReferencedBrandIDs();

        /// <summary>
        /// Loads the brand configuration file.
        /// </summary>
        /// <remarks>
        /// This method exists to force a reload from the Tardyon.config file created by an app's initial load operations during Driver's brand load sequence.
        /// 
        /// Without this the Configurator's "Preferences/Company functions" page would have an existing brand_config Tardyon property especially if toggling back and forth between already-converted less-configured client sites and ones that are already converted and configured.
        /// </remarks>
        void LoadBrandConfigurationFile();

        /// <summary>
        /// Creates a copy of a data access object and associates it with an application configuration object.
        /// </summary>
        /// <param name="appConfig">Object that holds application configuration data, which allows the clone session to connect to the database, among other things.</param>
        /// <returns>Object that represents the cloned data access session.</returns>
        /// <remarks>
        /// The downsides to the clone object currently include not being able to support Tardyon, trans-club, inventory, or analytics queries.
        /// 
        /// The benefits to cloning a data access object are that each cloned object maintains separate state such as transactions, and the ability to execute queries without disrupting the original object's transaction (e.g., unintentionally committing a transaction that was supposed to be rolled back due to an error, maintaining security context, etc.).
        /// </remarks>
        IAppDataAccess Clone(ParadigmPlusAppConfig appConfig);

        /// <summary>
        /// Generates a cache of all PK objects needed for the requested exclusions.
        /// </summary>
        /// <param name="cache">A previously prepared PKDataCache object of objects, that will be populated by this method</param>
        /// <param name="exclusions">A list of PK objects to exclude from caching.</param>
        /// <param name="dllList">List of DLLs to cache and their specific version, using at least the minimum build number</param>
        /// <param name="alreadyCached">List of template IDs that are already in the cache, and can be excluded from reloading</param>
        /// <remarks>
        /// A typical (correct) order of operation would be: 
        /// Create an empty PKDataCache object, store reference to it in DataAccess (which does set its own reference to the empty object), and then call this method (which populates the cache object, which the PKDataMethods object results would use to pull data from the preslected cache objects.
        /// </remarks>
        void GeneratePKCache(PKDataCache cache, List<PKDLLTypes> exclusions, PKDLLInfoByVersionList dllList, List<int> alreadyCached);

        /// <summary>
        /// Gets the distinct values for the grille app and grille pattern question type from the PatternQuestions table
        /// and returns them to the two list arguments passed in (AllGrilleAppQuestions and AllGrillePatternQuestions)
        /// key = ID in the PatternQuestions table (either GrilleAppQuestionID or GrillePatternQuestionID)
        /// value = DisplayText in the PatternQuestions table
        /// </summary>
        /// <param name="AllGrilleAppQuestions">list, value = DisplayText for GrilleAppQuestion in PatternQuestions table</param>
        /// <param name="AllGrillePatternQuestions">list, value = DisplayText for GrillePatternQuestion in PatternQuestions table</param>
        void GetAllGrilleAppAndGrillePatternQuestionDisplayNames(List<string> AllGrilleAppQuestions, List<string> AllGrillePatternQuestions);

        /// <summary>
        /// Loads the Configurator Setting keyed by the provided name if such a setting is present, null if not present.
        /// </summary>
        /// <param name="Key">Configurator Setting name</param>
        string LoadConfiguratorSettingsValue(string Key);

        /// <summary>
        /// Retrieves all preferences from the preferences table and puts them into dictionaries based on whether or not they are preferences for dimensions or non-dimensions.
        /// </summary>
        /// <param name="DimensionPreferences">dictionary of <b>Key</b> preference name and <b>Value</b> clsPreference object.</param>
        /// <param name="NonDimensionPreferences">dictionary of <b>Key</b> preference name and <b>Value</b> clsPreference object.</param>
        void GetPreferenceLookupDictionary(out IDictionary<string, clsPreferences> DimensionPreferences, out IDictionary<string, clsPreferences> NonDimensionPreferences);

        /// <summary>
        /// Sets the preferences.
        /// </summary>
        /// <param name="NewPreferences">New set of preferences.</param>
        void SetPreferences(clsPreferencesList NewPreferences);

        /// <summary>
        /// Get windowset image
        /// </summary>
        /// <param name="WSID">ID of the windowset</param>
        /// <returns>Returns byte array</returns>
        byte[] GetWindowSetImage(int WSID);

        /// <summary>
        /// Determines if WindowSets are at the root of the QuickCode tree.
        /// </summary>
        /// <returns>True means WindowSets are at the root of the tree.  False means WindowGroups are at the root of the tree.</returns>
        bool IsWindowSetsQuickcodesAtRoot();

        /// <summary>
        /// Clears the property bag, removing all name/value pairs stored off the DataAccess object.
        /// </summary>
        void ClearPropertyBag();

        /// <summary>
        /// Retrieves the nomenclature tree for the brand and treeTypeID and passes it to our in memory LINQ query for pruning.
        /// </summary>
        /// <param name="tree">A TreeNodeList that was previously loaded by a call to <see cref="PKDataMethods.GetTreeByTypeAndBrand"/>.</param>
        /// <param name="skipIDs">A list of IDs that are to be removed from the tree.</param>
        /// <returns>True if the supplied tree was pruned and returned with the skipID entries filtered from the tree, false otherwise. The tree is passed by reference so it is pruned in place.</returns>
        bool PruneNomenclatureProductSearchTree(TreeNodeList tree, HashSet<int> skipIDs);

        /// <summary>
        /// Gets a collection of assessment TQ products
        /// </summary>
        /// <returns>An AssessmentTQProduct list for the search criteria, null if nothing is found</returns>
        List<AssessmentTQProduct> GetAssessmentNomenclatureProducts();

        /// <summary>
        /// Returns information about an nomenclature product for use on client Assessment pages
        /// </summary>
        /// <param name="NomenclatureID">The ID of the nomenclature product</param>
        /// <returns>Information for the nomenclature product or null if the nomenclature ID is not valid</returns>
        AssessmentTQProduct GetAssessmentNomenclatureInfo(int NomenclatureID);

        /// <summary>
        /// Gets the touch quote information
        /// </summary>
        /// <param name="productId">ProductID whose information has to be retrieved</param>
        /// <returns><see cref="AssessmentTQProduct"/> that was created for the product itself</returns>
        AssessmentTQProduct GetTouchQuoteInfo(int productId);

        /// <summary>
        /// Returns the list of possible mapping rules for the specified NomenclatureVersion
        /// </summary>
        /// <param name="versionID">Nomenclature VersionID of the desired mapping rules</param>
        /// <returns>List of possible nomenclature mapping rules</returns>
        NomenclatureMappingRuleList GetAllNomenclatureMappingRules(int versionID);

        /// <summary>
        /// Returns the list of possible mapping rules per Nomenclature Question Answer Pair for the specified NomenclatureVersion
        /// </summary>
        /// <param name="versionID">Nomenclature VersionID of the desired mapping rules</param>
        /// <returns>List of possible nomenclature mapping rules per nomenclature answer pair</returns>
        Dictionary<QAPair, NomenclatureMappingRuleList> GetAllNomenclatureMappingRulesPerNomenclatureAnswer(int versionID);

        /// <summary>
        /// Runs the criteria against the specified version ID and returns a search result list
        /// </summary>
        /// <param name="versionID">Version ID to substitute in any curly brace replacements in the text</param>
        /// <param name="questionCriteria">Question Criteria in the AllQAPairs section</param>
        /// <returns>Search Result List from the nomenclature version ID and question criteria</returns>
        NomenclatureSearchResultList RunNomenclatureSearch(int versionID, QAPairList questionCriteria);

        /// <summary>
        /// Runs the criteria against the specified version ID and returns a search result count
        /// </summary>
        /// <param name="versionID">Version ID to substitute in any curly brace replacements in the text</param>
        /// <param name="questionCriteria">Question Criteria in the AllQAPairs section</param>
        /// <returns>Count of nomenclature matches</returns>
        int RunNomenclatureSearchCount(int versionID, QAPairList questionCriteria);

        /// <summary>
        /// Returns the nomenclature versionID for the specified NomenclatureVersion structure.  If one cannot be found that matches exactly, a -1 is returned.
        /// </summary>
        /// <param name="nomenclatureVersion">The specified nomenclature version</param>
        /// <returns>If exactly found, the version ID of the specified nomenclature version.  Otherwise -1</returns>
        int GetNomenclatureVersionID(NomenclatureVersion nomenclatureVersion);

        /// <summary>
        /// Gets the backend names of all nomenclatures that map to the provided WSID.
        /// </summary>
        /// <param name="wsid">Provided WSID</param>
        /// <returns>List of nomenclature backend names mapping to the provided WSID.</returns>
        List<string> GetNomenclatureBackendNamesForWindowSet(int wsid);

        /// <summary>
        /// Gets a value indicating whether the provided nomenclature version Id is mapped to the provided WSID or a profile ID assigned to said WSID.
        /// </summary>
        /// <param name="versionID">Provided nomenclature version ID.</param>
        /// <param name="wsid">Provided WSID.</param>
        /// <returns>True if it is or False if it is not.</returns>
        bool DoesNomenclatureVersionsToWindowSetsContainWSID(int versionID, int wsid);

        /// <summary>
        /// Gets all effective nomenclature versions from the Database.
        /// </summary>
        /// <returns>Nomenclature Version List of all effective versions</returns>
        NomenclatureVersionList GetEffectiveNomenclatureVersions();

        /// <summary>
        /// Gets the ID of the default step set for the framework, if any.
        /// </summary>
        /// <returns>The default step set ID or null if none is defined.</returns>
        int? GetDefaultStepSetID();

        /// <summary>
        /// Gets the available step sets
        /// </summary>
        /// <returns>A NameIdList with id=step set id, name=step set name</returns>
        NameIDList GetStepSetNames();

        /// <summary>
        /// Gets information about a step set, including the visible questions, preview image, and generic answers
        /// </summary>
        /// <param name="stepSetID">ID of the step set</param>
        /// <returns>AvailableStepSet</returns>
        AvailableStepSetInformation GetStepSetInformation(int stepSetID);

        /// <summary>
        /// Gets the effective nomenclature version that matches the rules against the specified Nomenclature WSID.  If none are found that match, an empty NomenclatureVersion structure is returned.
        /// </summary>
        /// <param name="nomenclatureWSID">The specified nomenclature WSID</param>
        /// <returns>If found, the effective nomenclature version that matches the specified nomenclature WSID. If none are found, an empty NomenclatureVersion structure is returned.</returns>
        NomenclatureVersion GetEffectiveNomenclatureVersion(int nomenclatureWSID);

        /// <summary>
        /// Gets all of the TreeNodeQAInformation for the specified Nomenclature Version variableVersion
        /// </summary>
        /// <param name="backendName">The nomenclature version backendName</param>
        /// <returns>Nomenclature TreeNodeQA Information</returns>
        Dictionary<int, NomenclatureTreeNodeAnswerGroups> GetTreeNodesToAnswerIDsForVersion(string backendName);

        /// <summary>
        /// Gets a value that determines whether the specified nomenclature version is used in any mapping to a window set or profile
        /// </summary>
        /// <param name="nomenclatureVersion">The specified nomenclature version</param>
        /// <returns>True if the brand contains the nomenclature version mapped to a windowset or profile</returns>
        bool BrandContainsMappingToNomenclatureVersion(NomenclatureVersion nomenclatureVersion);

        /// <summary>
        /// Gets the nomenclature to windowset mappings
        /// </summary>
        /// <param name="nomenclatureVersion">The specified nomenclature version</param>
        /// <returns>A list of windowset to nomenclature mappings for the specified version</returns>
        List<GpsWindowSetMapping> GetGuidedProductSelectionMappingsForVersion(NomenclatureVersion nomenclatureVersion);

        /// <summary>
        /// Gets the transformation PKInfo for the Current Brand
        /// </summary>
        /// <param name="cpDatabaseLocation">The local database file, or the server connection string, that holds it.</param>
        /// <returns>The transformation PKInfoInfo as a nested list for the Current Brand</returns>
        TransformationPKInfoList GetTransformationPKInfo(string cpDatabaseLocation);

        /// <summary>
        /// Gets the ProductFilterRuleVersion for the selected brand
        /// </summary>
        /// <returns>The ProductFilterRuleVersion for the selected brand</returns>
        int GetCentralizedProductFilterRuleVersion();

        /// <summary>
        /// Gets the IDs of windowsets to filter from various WindowgroupList and WindowsetList
        /// </summary>
        /// <returns>A hash set of the filtered IDs</returns>
        HashSet<int> GetFilteredWindowSetIDs();

        /// <summary>
        /// Gets the discount information based on the selected brand currently loaded.
        /// </summary>
        /// <returns>A DiscountInfoList object</returns>
        DiscountInfoList GetAvailableDiscounts();

        /// <summary>
        /// Loads ParadigmTranslator data.
        /// </summary>
        void LoadTranslationsData();

        /// <summary>Gets the question extra field rows for a given question String ID and question extra field source.</summary>
        KeyValuePair<string, string>[] GetQuestionExtraFields(Guid questionID, QuestionExtraFieldType questionType);

        /// <summary>Gets the question extra field rows for a given question Integer ID and question extra field source.</summary>
        KeyValuePair<string, string>[] GetQuestionExtraFields(int questionIntID, QuestionExtraFieldType questionType);

        /// <summary>
        /// Retrieves all of the unique values from a specific field.
        /// </summary>
        /// <param name="FieldName"> QuestionExtraField to retrieve distinct values for</param>
        /// <returns>List of strings from perferences colum DISTINCT</returns>
        List<string> GetExtraFieldValues(string FieldName);

        /// <summary>
        /// Gets the version of the publish data
        /// </summary>
        /// <returns>Int value of the publish version</returns>
        int GetPublishVersion();

        /// <summary>
        /// LoadsTheMarketingText for Windows an Interior Grills.
        /// </summary>
        /// <param name="nodeID">The integer ID of the current window.</param>
        /// <param name="nodeType">Type of the node to determine which marketing text to pull 	back.</param>
        /// <returns>List of strings that can be displayed for the node's marketing text.</returns>
        List<string> LoadMarketingTextForNode(int nodeID, InTreeTypes nodeType);
        /// <summary>
        /// Gets the product catagories from the database.
        /// </summary>
        /// <param name="catalogLevelProductCategoryID">product catalog level ID.</param>        
        /// <returns>List of catalogs and catalog categories.</returns>
        InTreeList GetProductCategories(int catalogLevelProductCategoryID);

        /// <summary>
        /// Sets the handler for evaluating whether an action code is active
        /// </summary>
        /// <param name="evalutatorState">State object used by the evaluator to determine if an action is active</param>
        /// <param name="testCodeHandler">Handler for solving if a test is active or not</param>
        /// <param name="actionCodeHandler">Handler for solving if an action is active or not</param>
        void SetABTestCodeEvaluator(Object evalutatorState, IsTestCodeActiveHandler testCodeHandler, IsActionCodeActiveHandler actionCodeHandler);

        /// <summary>
        /// Gets the link to teh series image
        /// </summary>
        /// <param name="iWindowsetID">id of Windowset from PK_Templates</param>
        /// <param name="iSeriesID">id of the Series from PK_Templates</param>
        /// <returns>Name of image and path to download it</returns>
        string GetSeriesImage(int iWindowsetID, out int iSeriesID);

        /// <summary>
        /// Retrieve a family of user selected series from PK_Series
        /// </summary>
        /// <param name="seriesFamilyID">ID of the series family</param>
        /// <returns>A list of information gather from PK_Series</returns>
        Template GetSeriesFamily(int seriesFamilyID);

        /// <summary>
        /// Get grouped objects of series by SeriesFamilyID
        /// </summary>
        /// <returns>Grouped objects of series by SeriesFamilyID</returns>
        IEnumerable<Template> GetAllSeriesFamilies();

        /// <summary>
        /// Get Retail Prouct Category Mappings
        /// </summary>
        /// <returns>Dictionary of Retail Product Category Mappings keyed by window ID</returns>
        Dictionary<int, List<RetailProductCategoryMapping>> GetRetailProductCategoryMappings();

        /// <summary>
        /// Gets the results of calling the ListTouchQuoteProducts sproc
        /// </summary>
        /// <returns>
        /// A list of <see cref="AssessmentTQProduct"/> objects
        /// </returns>
        List<AssessmentTQProduct> GetTouchQuoteProducts();


        /// <summary>
        /// Gets the set of WSIDs associated with the given product id
        /// </summary>
        /// <param name="productID">ID of the product</param>
        /// <returns>A collection of WSIDs associated with the given product</returns>
        HashSet<int> GetTouchQuoteProductWindowsetFiltering(int productID);

        /// <summary>
        /// Get the touch quote product ID for the given WSID.
        /// </summary>
        /// <param name="wsid">ID of the windowset</param>
        /// <returns>A Nullable reference to the touch quote productID.</returns>
        int? GetTouchQuoteProductIdFromWSID(int wsid);

        /// <summary>
        /// Gets the import mapping Configurator preference as a string
        /// </summary>
        /// <returns>The mapping from the DB as a string.</returns>
        string GetImportMapping();

        /// <summary>
        /// Gets the product list metadata for the current brand.
        /// </summary>
        /// <returns>A list, maybe empty, of <see cref="ProductListInfo"/> objects.</returns>
        List<ProductListInfo> GetProductLists();

        /// <summary>
        /// Load the product list tiles and their questions from the database.
        /// </summary>
        /// <param name="productListID">Identifier of the product list to query.</param>
        /// <param name="productListTileBackendName">Named result set applicable to this caller</param>
        /// <param name="tiles">OUT-parameter containing a list, maybe empty, of <see cref="ProductListTile"/> objects.</param>
        /// <param name="questions">OUT-parameter containing a list, maybe empty, of <see cref="ProductListQuestion"/> objects.</param>
        void LoadProductList(int productListID, string productListTileBackendName, out List<ProductListTile> tiles, out List<ProductListQuestion> questions);

        /// <summary>
        /// Retrieves the row IDs from the ProductListTiles table having the specified product list ID and which
        /// have keyword text matching the supplied query text.
        /// </summary>
        /// <param name="productListId">The product list ID.</param>
        /// <param name="textToMatch">User-provided text to use for matching ProductListTiles rows from the specified product list.</param>
        /// <returns>Row IDs for all rows in ProductListTiles that match the supplied query text. Could be empty but not null.</returns>
        /// <remarks>
        /// This exists to support the Keyword Search feature and KeywordText column in the ProductListTiles table.
        /// When Keyword Search is enabled, client apps will not render any tiles in the product list UI that are not returned from this method.
        /// </remarks>
        HashSet<int> GetProductListTilesMatchingKeywordText(int productListId, string textToMatch);

        /// <summary>The PK library object of the brand.</summary>
        object GetLibrary();
        ZALDETIA.User.clsUser UserObject { get; }
        string WorkingPath { get; set; }
        string OperatingPath { get; set; }
        string AppDomainPrivatePath { get; set; }
        object PKDataCache { set; }
        PricingVersions PricingVersion { get; set; }
        string AppPath { get; set; }
        string AppMDBPath { get; set; }
        string AppImagesPath { get; set; }
        string ConfiguratorPath { get; set; }
        string PKPath { get; set; }
        string PKMDBPath { get; set; }
        bool InSunRoomConfigurator { get; set; }
        string ConfiguratorImagesPath { get; set; }
    }
}
