/*
 * Holds the settings for line item options extraction and fills them from an XML config file. A
 * constructor first gives every field a default, with most include and lookup flags taking the
 * InClientContext argument. Unless told to skip, it then reads LineItemOptions.config from the
 * override directory or from this assembly's directory. ProcessConfigXML walks every node of the
 * document, and ProcessNode maps each element attribute, by exact name, to one setting; a later
 * occurrence overwrites an earlier one, except QuoteStatus, which accumulates. After the walk,
 * ProcessConfigXML derives the values that depend on several settings. Properties with private
 * setters can change only inside this class, through the constructor or the config.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Xml;

namespace WeltaRia.LineItemOptions
{
    /// <summary>
    /// Each instance holds its own settings. Callers that pass skipInitializationFromFile as true
    /// get only the constructor defaults until they call ProcessConfigXML themselves.
    /// </summary>
    public class LineItemOptionsConfig
    {
        /// <summary>
        /// Copied into m_iLIMSearchLimit by the constructor. A LIMSearchLimit attribute replaces
        /// it; that attribute is parsed by Convert.ToInt32, which throws on non-numeric text.
        /// </summary>
        private const int LIM_SEARCH_LIMIT = 500; //how many days back from today to search for LIMs with UpdateDate > 01/01/1900                

        /// <summary>
        /// Starts with a backslash because Initialize appends it directly to a directory path that
        /// has no trailing separator, such as the one cut from the assembly location.
        /// </summary>
        private const string CONFIG_FILE = "\\LineItemOptions.config";  // config file name

        #region member variables

        /// <summary>
        /// Raw InvisibleQuestions text. It is split into m_lstInvisibleQuestions only after the
        /// whole tree has been read, so the delimiter attribute may come before or after it.
        /// </summary>
        private string m_sInvisibleQuestions;
        /// <summary>
        /// Trimmed, upper-cased and de-duplicated question names. The parser appends to this list
        /// rather than replacing it.
        /// </summary>
        private List<string> m_lstInvisibleQuestions;
        /// <summary>
        /// Characters used to split m_sInvisibleQuestions. Each character of the string is a
        /// separator on its own; the string as a whole is not one separator.
        /// </summary>
        private string m_sInvisibleQuestionDelimiter;
        /// <summary>
        /// Directory to read the config file from; null means the directory of this assembly.
        /// </summary>
        private string m_sOverridePath;
        /// <summary>
        /// The three connection strings stay null unless the config or a caller sets them. The
        /// master one also decides whether m_bUseBOMSpecificTables may stay true.
        /// </summary>
        private string m_sBrabeRenDBConnectionString;
        private string m_sParadigmMasterDBConnectionString;
        private string m_sParadigmPlusDBConnectionString;
        /// <summary>
        /// Starts as InClientContext, like most of the include and lookup flags below.
        /// </summary>
        private bool m_bAddLineItemOptions;
        private bool m_bAddBOMLineItemOptions;
        /// <summary>
        /// Both ends of the time window stay DateTime.MinValue when the config has no StartTime or
        /// EndTime. ProcessConfigXML may move the end one day later.
        /// </summary>
        private DateTime m_dtStartTime;
        private DateTime m_dtEndTime;
        private int m_iLIMSearchLimit;
        /// <summary>
        /// Gets one entry for each QuoteStatus attribute found anywhere in the tree. Duplicates are
        /// not removed.
        /// </summary>
        private List<int> m_lstQuoteStatuses;
        private bool m_bUseUnitConfigHashing;
        private bool m_bIncludeGlassGrilleData;
        private bool m_bIncludeGrilleApplicationData;
        private bool m_bIncludeGrillePatternData;
        private bool m_bIncludeGlassQuestionsData;
        private bool m_bIncludeGlassData;
        private bool m_bIncludeQuestionsData;
        private bool m_bIncludeWindowSetDimensionsData;
        private bool m_bIncludeWindowDimensionsData;
        private bool m_bIncludeOtherWindowData;
        private bool m_bIncludeUnitRelationshipsData;
        private bool m_bIncludeMullsData;
        private bool m_bLookupMullNameInDB;                                 // Whether or not to query backend LineItemMulls table to get a friendlier Mull Name
        private bool m_bLookupDimensionDisplayNameInDB;                     // Whether or not to query backend LineItemPDisplayNames table to get a friendlier Dimension Display Name
        private bool m_bIncludeWindowGroupingQuestionsData;
        private bool m_bIncludeWindowSequenceIDData;
        private bool m_bUseStringValueAnswerName;
        private bool m_bUseBOMNameForCommonBOMGroupName;
        private bool m_bAllowMultipleCommonBOMForLineItems;
        private bool m_bSkipUpdatingLIMAsExtracted;
        private bool m_bIncludeBOMRoutingData;
        private bool m_bIncludeBOMOtherAssemblyData;
        private bool m_bIncludeBOMOtherPartsData;
        private bool m_bUsePartNameForPartsGroup;
        private bool m_bGetGlassNumberFromAssemblyName;
        private bool m_bIncludeEmptyBOMInstructionValues;
        /// <summary>
        /// Defaults to space-hyphen-space. No attribute in ProcessNode maps to it, so only the
        /// property setter changes it.
        /// </summary>
        private string m_sBOMGroupNameDelimiter;
        /// <summary>
        /// Stays true after ProcessConfigXML only when a master DB connection string is set.
        /// </summary>
        private bool m_bUseBOMSpecificTables;
        private bool m_bIncludeSubUnitData;
        private bool m_bTreatGlassSubUnitsAsRegularUnits;                   // Matches up with the typical behavior in the Cental Point fucntions
        private bool m_bSkipSeqIDsOnSubUnits;                               // This field will determine whether or not sublites attempt to get their seqid data (which can slow processing down)
        /// <summary>
        /// Both integer lists are replaced whole by their attribute, parsed by the comma-separated
        /// AddToList overload.
        /// </summary>
        private List<int> m_lstBrandsToSkip;
        /// <summary>
        /// When m_bTreatGlassSubUnitsAsRegularUnits is true after parsing, ProcessConfigXML makes
        /// sure this list contains 1.
        /// </summary>
        private List<int> m_lstSubUnitTypesTreatedAsGlassNumbers;
        private bool m_bIncludeTemplatesData;
        private bool m_bPopulateBackendName;
        private bool m_bIncludeMullQA;
        private bool m_bAllowUpdatesToExistingExtractedInformation;

        /// <summary>
        /// Image export settings. The path starts null, method and margin start at 0, and status
        /// and resolution have non-zero defaults.
        /// </summary>
        private string m_sExportLineItemImagesFilePath;
        private int m_iExportLineItemImagesMethod;
        private int m_iExportLineItemImagesMargin;
        private int m_iExportLineItemImagesStatus;
        private int m_iExportLineItemImagesResolutionWidth;
        private int m_iExportLineItemImagesResolutionHeight;
        private bool m_bExportLineItemImagesHideText;
        private bool m_bExportLineItemImagesHideDimensions;
        #endregion member variables

        //we should always use the harcoded (in the config file) startdate as the the start time filter

        public LineItemOptionsConfig(bool skipInitializationFromFile)
            : this(null, skipInitializationFromFile)
        {
        }

        /// <summary>
        /// Uses server-context defaults and reads the config from the assembly directory. A missing
        /// file makes construction throw.
        /// </summary>
        public LineItemOptionsConfig()
            : this(null, false)
        {
        }

        /// <summary>
        /// Constructor. Takes in directory where config file is located
        /// </summary>
        /// <param name="OverridePath"></param>
        public LineItemOptionsConfig(string OverridePath, bool skipInitializationFromFile)
            : this(OverridePath, skipInitializationFromFile, false)
        {
        }

        /// <summary>
        /// Every field gets its default before Initialize runs, so any attribute the file leaves
        /// out keeps the value set here. InClientContext true turns on the whole group of include
        /// and lookup flags, plus question visibility and ID translation. The remaining defaults do
        /// not depend on context.
        /// </summary>
        public LineItemOptionsConfig(string OverridePath, bool skipInitializationFromFile, bool InClientContext)
        {
            // Must be stored before Initialize, which reads it to find the file.
            m_sOverridePath = OverridePath;

            //Initializations
            m_sInvisibleQuestionDelimiter = string.Empty;
            m_sInvisibleQuestions = string.Empty;
            m_lstInvisibleQuestions = new List<string>();
            m_bAddLineItemOptions = InClientContext;               // gets set to true by default in the client context
            m_bAddBOMLineItemOptions = false;
            m_iLIMSearchLimit = LIM_SEARCH_LIMIT;
            m_lstQuoteStatuses = new List<int>();
            m_bUseUnitConfigHashing = false;
            m_bIncludeGlassGrilleData = InClientContext;
            m_bIncludeGrilleApplicationData = InClientContext;
            m_bIncludeGrillePatternData = InClientContext;
            m_bIncludeGlassQuestionsData = InClientContext;
            m_bIncludeGlassData = InClientContext;
            m_bIncludeQuestionsData = InClientContext;
            m_bIncludeWindowSetDimensionsData = InClientContext;
            m_bIncludeUnitRelationshipsData = InClientContext;
            m_bIncludeMullsData = InClientContext;
            IncludeMullsWithNoLine = InClientContext;
            m_bIncludeWindowGroupingQuestionsData = InClientContext;
            m_bIncludeWindowSequenceIDData = InClientContext;
            m_bIncludeWindowDimensionsData = InClientContext;
            m_bIncludeOtherWindowData = InClientContext;
            m_bIncludeSubUnitData = InClientContext;
            m_bIncludeTemplatesData = InClientContext;
            m_bIncludeMullQA = InClientContext;
            m_bLookupMullNameInDB = InClientContext;
            m_bLookupDimensionDisplayNameInDB = InClientContext;
            m_bPopulateBackendName = InClientContext;
            TranslatePKAttributeIDsToNames = InClientContext;
            IncludeQuestionVisibility = InClientContext;
            m_bUseStringValueAnswerName = false;
            m_bAllowMultipleCommonBOMForLineItems = false;
            m_bUseBOMNameForCommonBOMGroupName = false;
            m_bSkipUpdatingLIMAsExtracted = false;
            // These flags default to true, and their parsers restore true when the attribute is
            // not a valid boolean, so only an explicit false turns them off.
            m_bIncludeBOMRoutingData = true;
            m_bIncludeBOMOtherAssemblyData = true;
            m_bIncludeBOMOtherPartsData = true;
            m_bUsePartNameForPartsGroup = true;
            m_bGetGlassNumberFromAssemblyName = true;
            m_bIncludeEmptyBOMInstructionValues = false;
            m_sBOMGroupNameDelimiter = " - ";
            m_bUseBOMSpecificTables = false;
            // With this default, ProcessConfigXML adds sub unit type 1 to the glass number list
            // unless the config sets false.
            m_bTreatGlassSubUnitsAsRegularUnits = true;
            m_bSkipSeqIDsOnSubUnits = true;
            m_lstBrandsToSkip = new List<int>();
            m_lstSubUnitTypesTreatedAsGlassNumbers = new List<int>();
            m_bAllowUpdatesToExistingExtractedInformation = false;
            m_iExportLineItemImagesMethod = 0;
            m_iExportLineItemImagesMargin = 0;
            // The status default is kept unless ExportLineItemImagesStatus is given.
            // Convert.ToInt32 makes a non-numeric value throw instead of falling back.
            m_iExportLineItemImagesStatus = 4;
            m_iExportLineItemImagesResolutionWidth = 400;
            m_iExportLineItemImagesResolutionHeight = 400;
            m_bExportLineItemImagesHideText = false;
            m_bExportLineItemImagesHideDimensions = false;

            //production schedule defaults
            SkipProcessingOldLines = false;
            // Stays zero unless the config gives a valid integer. A non-numeric PriorDaysToProcess
            // is ignored rather than throwing.
            PriorDaysToProcess = 0;
            PurgeOldRecordsInDays = 0; //don't purge ever by default, mostly useful for testing

            //email defaults
            EmailSendOnError = false;
            // The email text settings start as empty strings rather than null.
            EmailToSemiColonSeparated = "";
            EmailFrom = "";
            EmailServer = "";
            EmailUser = "";
            EmailPassword = "";
            EmailPort = 0;
            EmailUseSSL = false;
            // Replaced only by a non-empty EmailSubject attribute, so an empty attribute keeps
            // this text.
            EmailSubject = "An LIOE error occurred during processing";

            //process by ServerGo setting
            GetGlassNumberFromInstruction = false;
            AdditionalLogging = false;

            // A CommandTimeOut attribute replaces this default; it is parsed by Convert.ToInt32
            // and throws on non-numeric text.
            CommandTimeOut = 90;

            //# of errors to allow before aborting execution
            AbortAfterXErrors = 100;

            //Load file
            if (!skipInitializationFromFile)
            {
                // Runs last so file values override the defaults above. Skipping it leaves only
                // the defaults; a caller can then pass its own XmlNode to ProcessConfigXML, which
                // also applies the derived settings.
                Initialize();
            }
        }

        /// <summary>
        /// Builds the file path, reads the whole file as text, loads it into an XmlDocument and
        /// hands the root element to ProcessConfigXML. File and XML errors are not caught here, so
        /// they surface from the constructor.
        /// </summary>
        private void Initialize()
        {
            string strXML;
            string strPath;
            if (m_sOverridePath == null)
            {
                // Location is the full path of the assembly file, and cutting at the last
                // backslash keeps its directory. For example, C:\App\Lib.dll becomes C:\App, and
                // the file read is C:\App\LineItemOptions.config.
                strPath = typeof(LineItemOptionsConfig).Assembly.Location;
                strPath = strPath.Substring(0, (strPath.LastIndexOf(@"\")));
            }
            else
            {
                // An override is used as given and is expected to be a directory path; CONFIG_FILE
                // supplies the separator.
                strPath = m_sOverridePath;
            }

            StreamReader objReader = new StreamReader(strPath + CONFIG_FILE);
            strXML = objReader.ReadToEnd();
            objReader.Close();

            XmlDocument objDoc = new XmlDocument();
            // LoadXml throws XmlException on malformed text, so a bad file stops construction
            // before any attribute is applied.
            objDoc.LoadXml(strXML);
            this.ProcessConfigXML(objDoc.DocumentElement);
        }

        /// <summary>
        /// Public so callers can apply a node they loaded themselves. It applies every attribute in
        /// the tree first and only then derives the values that depend on several settings, so
        /// attribute order in the file does not affect those.
        /// </summary>
        public void ProcessConfigXML(XmlNode TopLevelNode)
        {
            this.ProcessTree(TopLevelNode);

            // CompareTo returns 1 when the start is later than the end, which means the window
            // crosses midnight, so the end moves one day forward. For example, StartTime 22:00 and
            // EndTime 06:00, both placed on today by CalculateDateTime, give a window from 22:00
            // today to 06:00 tomorrow. Equal values, including both left unset, change nothing.
            if (m_dtStartTime.CompareTo(m_dtEndTime) == 1)
            {
                m_dtEndTime = m_dtEndTime.AddDays(1);
            }

            // Set Invisible question list
            if (!string.IsNullOrEmpty(m_sInvisibleQuestions))
            {
                // Splitting after the walk means the delimiter is known whatever order the
                // attributes came in. Entries are upper-cased and appended to whatever the list
                // already holds.
                AddToList(m_sInvisibleQuestions, m_sInvisibleQuestionDelimiter, true, ref m_lstInvisibleQuestions);
            }

            // Ensure that Master DB Connection String is available when this special config is turned on
            if (m_bUseBOMSpecificTables)
            {
                // Stays true only when the master connection string is non-empty; otherwise the
                // flag is cleared even though the config asked for it.
                m_bUseBOMSpecificTables = !string.IsNullOrEmpty(m_sParadigmMasterDBConnectionString) ? true : false;
            }

            // The Contains check keeps a configured list such as 1,4 from getting 1 twice.
            if ((m_bTreatGlassSubUnitsAsRegularUnits) && !(m_lstSubUnitTypesTreatedAsGlassNumbers.Contains(1)))
            {
                m_lstSubUnitTypesTreatedAsGlassNumbers.Add(1);
            }

            // The instruction source takes precedence: when GetGlassNumberFromInstruction is true,
            // the assembly-name flag is forced false whatever its own attribute said.
            if (GetGlassNumberFromInstruction)
            {
                m_bGetGlassNumberFromAssemblyName = false;
            }
        }

        /// <summary>
        /// Sets config values based on saved settings in the XmlNode.
        /// Traverses children of the provided node.
        /// </summary>
        private void ProcessTree(XmlNode node)
        {
            if (node != null)
            {
                // Check if current node is an Element
                ProcessNode(node);
            }

            // Recursively call <ProcessTree> for children of the current node
            if (node.HasChildNodes)
            {
                // The walk is depth-first and pre-order: a node's own attributes are applied
                // before its children's, and children go in document order. For a setting that
                // appears more than once, the last occurrence in the file wins. For example,
                // LIMSearchLimit="100" on the root and "30" on a child leaves 30.
                node = node.FirstChild;

                // Every child is visited whatever its element name, so settings can sit on any
                // element in the file.
                while (node != null)
                {
                    ProcessTree(node);
                    node = node.NextSibling;
                }
            }
        }

        /// <summary>
        /// Sets config values based on saved settings in the XmlNode.
        /// Does not traverse children of the provided node.
        /// </summary>
        private void ProcessNode(XmlNode node)
        {
            // Temporaries for the TryParse cases that keep the previous value when the text does
            // not parse.
            int intTmp;
            bool bolTmp;

            // Only elements carry attributes to apply. Text, comment and other node types are
            // skipped here, though ProcessTree still descends into them.
            if (XmlNodeType.Element == node.NodeType)
            {
                // Loop through attributes
                foreach (XmlAttribute objAttribute in node.Attributes)
                {
                    // Matching uses the exact, case-sensitive attribute name, and unknown names
                    // fall through and are ignored. Parsing differs by case. Convert.ToBoolean and
                    // Convert.ToInt32 throw on bad text and stop the load. Boolean.TryParse writes
                    // false into its field on failure. The cases that parse into a temporary leave
                    // the old value untouched.
                    switch (objAttribute.Name)
                    {
                        case "InvisibleQuestionDelimiter": m_sInvisibleQuestionDelimiter = objAttribute.Value; break;
                        case "InvisibleQuestions": m_sInvisibleQuestions = objAttribute.Value; break;
                        case "BrabeRenDBConnectionString": m_sBrabeRenDBConnectionString = objAttribute.Value; break;
                        case "BraberenPath": BraberenPath = objAttribute.Value; break;
                        case "ParadigmMasterDBConnectionString": m_sParadigmMasterDBConnectionString = objAttribute.Value; break;
                        case "ParadigmPlusDBConnectionString": m_sParadigmPlusDBConnectionString = objAttribute.Value; break;
                        // Convert.ToBoolean accepts True or False in any letter case, with
                        // surrounding spaces. Anything else, such as 1 or yes, throws
                        // FormatException.
                        case "AddLineItemOptions": m_bAddLineItemOptions = Convert.ToBoolean(objAttribute.Value); break;
                        case "AddBOMLineItemOptions": m_bAddBOMLineItemOptions = Convert.ToBoolean(objAttribute.Value); break;
                        // Both times go through CalculateDateTime, so a bare time of day lands on
                        // today, while a value in one of the exact month/day/year formats keeps
                        // its own date.
                        case "StartTime": m_dtStartTime = CalculateDateTime(objAttribute.Value); break;
                        case "EndTime": m_dtEndTime = CalculateDateTime(objAttribute.Value); break;
                        case "LIMSearchLimit": m_iLIMSearchLimit = Convert.ToInt32(objAttribute.Value); break;
                        case "IncludeGlassGrilleData": m_bIncludeGlassGrilleData = Convert.ToBoolean(objAttribute.Value); break;
                        case "IncludeGrilleApplicationData": m_bIncludeGrilleApplicationData = Convert.ToBoolean(objAttribute.Value); break;
                        case "IncludeGrillePatternData": m_bIncludeGrillePatternData = Convert.ToBoolean(objAttribute.Value); break;
                        case "IncludeGlassQuestionsData": m_bIncludeGlassQuestionsData = Convert.ToBoolean(objAttribute.Value); break;
                        case "IncludeGlassData": m_bIncludeGlassData = Convert.ToBoolean(objAttribute.Value); break;
                        case "IncludeQuestionsData": m_bIncludeQuestionsData = Convert.ToBoolean(objAttribute.Value); break;
                        case "IncludeWindowSetDimensionsData": m_bIncludeWindowSetDimensionsData = Convert.ToBoolean(objAttribute.Value); break;
                        case "IncludeWindowDimensionsData": m_bIncludeWindowDimensionsData = Convert.ToBoolean(objAttribute.Value); break;
                        case "IncludeOtherWindowData": m_bIncludeOtherWindowData = Convert.ToBoolean(objAttribute.Value); break;
                        case "IncludeUnitRelationshipsData": m_bIncludeUnitRelationshipsData = Convert.ToBoolean(objAttribute.Value); break;
                        case "IncludeMullsData": m_bIncludeMullsData = Convert.ToBoolean(objAttribute.Value); break;
                        case "IncludeMullsWithNoLine": IncludeMullsWithNoLine = Convert.ToBoolean(objAttribute.Value); break;
                        case "IncludeWindowGroupingQuestionsData": m_bIncludeWindowGroupingQuestionsData = Convert.ToBoolean(objAttribute.Value); break;
                        // Adds rather than assigns, so every QuoteStatus attribute in the tree
                        // adds one entry.
                        case "QuoteStatus": m_lstQuoteStatuses.Add((Convert.ToInt32(objAttribute.Value))); break;
                        case "IncludeWindowSequenceIDData": m_bIncludeWindowSequenceIDData = Convert.ToBoolean(objAttribute.Value); break;
                        case "UseUnitConfigHashing": m_bUseUnitConfigHashing = Convert.ToBoolean(objAttribute.Value); break;
                        case "UseStringValueAnswerName": m_bUseStringValueAnswerName = Convert.ToBoolean(objAttribute.Value); break;
                        // A failed TryParse still sets its out field to false, so an unreadable
                        // value here turns the setting off.
                        case "AllowMultipleCommonBOMForLineItems": Boolean.TryParse(objAttribute.Value, out m_bAllowMultipleCommonBOMForLineItems); break;
                        case "UseBOMNameForCommonBOMGroupName": Boolean.TryParse(objAttribute.Value, out m_bUseBOMNameForCommonBOMGroupName); break;
                        case "SkipUpdatingLIMAsExtracted": Boolean.TryParse(objAttribute.Value, out m_bSkipUpdatingLIMAsExtracted); break;
                        // For these flags whose default is true, a failed parse is undone by
                        // setting true again, so only a valid false disables them.
                        case "IncludeBOMOtherAssemblyData": if (!Boolean.TryParse(objAttribute.Value, out m_bIncludeBOMOtherAssemblyData)) { m_bIncludeBOMOtherAssemblyData = true; };  break;
                        case "IncludeBOMRoutingData": if (!Boolean.TryParse(objAttribute.Value, out m_bIncludeBOMRoutingData)) { m_bIncludeBOMRoutingData = true; } break;
                        case "IncludeBOMOtherPartsData": if (!Boolean.TryParse(objAttribute.Value, out m_bIncludeBOMOtherPartsData)) { m_bIncludeBOMOtherPartsData = true; } break;
                        case "UsePartNameForPartsGroup": if (!Boolean.TryParse(objAttribute.Value, out m_bUsePartNameForPartsGroup)) { m_bUsePartNameForPartsGroup = true; } break;
                        case "GetGlassNumberFromAssemblyName": if (!Boolean.TryParse(objAttribute.Value, out m_bGetGlassNumberFromAssemblyName)) { m_bGetGlassNumberFromAssemblyName = true; } break;
                        case "IncludeEmptyBOMInstructionValues": Boolean.TryParse(objAttribute.Value, out m_bIncludeEmptyBOMInstructionValues); break;
                        // The value read here can still be cleared by ProcessConfigXML when no
                        // master connection string is configured.
                        case "UseBOMSpecificTables": Boolean.TryParse(objAttribute.Value, out m_bUseBOMSpecificTables); break;
                        case "IncludeSubUnitData": Boolean.TryParse(objAttribute.Value, out m_bIncludeSubUnitData); break;
                        // Uses the same restore-to-true rule. After the walk, a true value here
                        // also puts type 1 into the glass number list.
                        case "TreatGlassSubUnitsAsRegularUnits": if (!Boolean.TryParse(objAttribute.Value, out m_bTreatGlassSubUnitsAsRegularUnits)) { m_bTreatGlassSubUnitsAsRegularUnits = true; } break;
                        case "SkipSeqIDsOnSubUnits": if (!Boolean.TryParse(objAttribute.Value, out m_bSkipSeqIDsOnSubUnits)) { m_bSkipSeqIDsOnSubUnits = true; } break;
                        // Replaces the whole list with the comma-separated parse, so a later
                        // BrandsToSkip attribute discards an earlier one instead of merging with
                        // it.
                        case "BrandsToSkip": m_lstBrandsToSkip = AddToList(objAttribute.Value); break;
                        case "LookupMullNameInDB": Boolean.TryParse(objAttribute.Value, out m_bLookupMullNameInDB); break;
                        case "LookupDimensionDisplayNameInDB": Boolean.TryParse(objAttribute.Value, out m_bLookupDimensionDisplayNameInDB); break;
                        // Replaces the list the same way; ProcessConfigXML may then add type 1 to
                        // the new list.
                        case "SubUnitTypesTreatedAsGlassNumbers": m_lstSubUnitTypesTreatedAsGlassNumbers = AddToList(objAttribute.Value); break;
                        case "IncludeTemplatesData": Boolean.TryParse(objAttribute.Value, out m_bIncludeTemplatesData); break;
                        case "IncludeQuestionVisibility": IncludeQuestionVisibility = Convert.ToBoolean(objAttribute.Value); break;
                        case "IncludeQuestionCommonLogicValue": IncludeQuestionCommonLogicValue = Convert.ToBoolean(objAttribute.Value); break;
                        case "IncludeAllInvisibleQuestions": IncludeAllInvisibleQuestions = Convert.ToBoolean(objAttribute.Value); break;
                        case "PopulateBackendName": PopulateBackendName = Convert.ToBoolean(objAttribute.Value); break;
                        case "IncludeMullQA": IncludeMullQA = Convert.ToBoolean(objAttribute.Value); break;
                        case "AllowUpdatesToExistingExtractedInformation": AllowUpdatesToExistingExtractedInformation = Convert.ToBoolean(objAttribute.Value); break;
                        case "PropagateExceptionsForServerProcessing": PropagateExceptionsForServerProcessing = Convert.ToBoolean(objAttribute.Value); break;
                        case "CommandTimeOut": CommandTimeOut = Convert.ToInt32(objAttribute.Value); break;
                        case "AbortAfterXErrors": AbortAfterXErrors = Convert.ToInt32(objAttribute.Value); break;
                        case "ExportLineItemImagesFilePath": ExportLineItemImagesFilePath = objAttribute.Value; break;
                        case "ExportLineItemImagesMargin": ExportLineItemImagesMargin = Convert.ToInt32(objAttribute.Value); break;
                        case "ExportLineItemImagesMethod": ExportLineItemImagesMethod = Convert.ToInt32(objAttribute.Value); break;
                        case "ExportLineItemImagesResolutionWidth": ExportLineItemImagesResolutionWidth = Convert.ToInt32(objAttribute.Value); break;
                        case "ExportLineItemImagesResolutionHeight": ExportLineItemImagesResolutionHeight = Convert.ToInt32(objAttribute.Value); break;
                        case "ExportLineItemImagesStatus": ExportLineItemImagesStatus = Convert.ToInt32(objAttribute.Value); break;
                        case "ExportLineItemImagesHideDimensions": ExportLineItemImagesHideDimensions = Convert.ToBoolean(objAttribute.Value); break;
                        case "ExportLineItemImagesHideText": ExportLineItemImagesHideText = Convert.ToBoolean(objAttribute.Value); break;
                        case "SkipProcessingOldLines": SkipProcessingOldLines = Convert.ToBoolean(objAttribute.Value); break;
                        case "TranslatePKAttributeIDsToNames": TranslatePKAttributeIDsToNames = Convert.ToBoolean(objAttribute.Value); break;
                        // int.TryParse into a temporary keeps the previous value, zero by default,
                        // when the text is not an integer.
                        case "PriorDaysToProcess": if (int.TryParse(objAttribute.Value, out intTmp)) { PriorDaysToProcess = intTmp; } break;
                        case "PurgeOldRecordsInDays": if (int.TryParse(objAttribute.Value, out intTmp)) { PurgeOldRecordsInDays = intTmp; } break;
                        case "EmailSendOnError": if (Boolean.TryParse(objAttribute.Value, out bolTmp)) { EmailSendOnError = bolTmp; } break;
                        case "EmailToSemiColonSeparated": EmailToSemiColonSeparated = objAttribute.Value; break;
                        case "EmailFrom": EmailFrom = objAttribute.Value; break;
                        case "EmailServer": EmailServer = objAttribute.Value; break;
                        case "EmailUser": EmailUser = objAttribute.Value; break;
                        case "EmailPassword": EmailPassword = objAttribute.Value; break;
                        case "EmailPort": if (int.TryParse(objAttribute.Value, out intTmp)) { EmailPort = intTmp; } break;
                        case "EmailUseSSL": if (Boolean.TryParse(objAttribute.Value, out bolTmp)) { EmailUseSSL = bolTmp; } break;
                        // An empty attribute keeps the constructor's subject text.
                        case "EmailSubject": if (objAttribute.Value.Length > 0) { EmailSubject = objAttribute.Value; } break;
                        // Parsed with Convert.ToBoolean, so bad text throws. ProcessConfigXML
                        // applies its effect on GetGlassNumberFromAssemblyName after the walk.
                        case "GetGlassNumberFromInstruction": GetGlassNumberFromInstruction = Convert.ToBoolean(objAttribute.Value); break;
                        case "AdditionalLogging": if (Boolean.TryParse(objAttribute.Value, out bolTmp)) { AdditionalLogging = bolTmp; } break;
                    }
                }
            }
        }

        /// <summary>
        /// Builds the DateTime for StartTime and EndTime. A value matching one of the exact formats
        /// keeps its full date and time. Anything else is parsed loosely, and only its hour and
        /// minute are kept, placed on today's date. Text that does not parse at all gives today at
        /// midnight.
        /// </summary>
        private DateTime CalculateDateTime(string ConfigValue)
        {
            DateTime retDate;
            // The month/day/year patterns use / or - separators, allow one or two digit month and
            // day, and may carry an HH:mm time. Invariant culture makes matching independent of
            // the machine's regional settings.
            string[] arrFormats = { "MM/dd/yyyy", "M/d/yyyy", "M/dd/yyyy", "MM/d/yyyy", "MM-dd-yyyy", "M-d-yyyy", 
                                      "M-dd-yyyy", "MM-d-yyyy", "MM/dd/yyyy HH:mm", "M/d/yyyy HH:mm", "M/dd/yyyy HH:mm", "MM/d/yyyy HH:mm",
                                      "MM-dd-yyyy HH:mm", "M-d-yyyy HH:mm", "M-dd-yyyy HH:mm", "MM-d-yyyy HH:mm"};
            if (!DateTime.TryParseExact(ConfigValue, arrFormats, CultureInfo.InvariantCulture, DateTimeStyles.None, out retDate))
            {
                DateTime tempDate;
                try
                {
                    // DateTime.Parse uses the current culture, and a time-only value such as 19:30
                    // parses to today at that time.
                    tempDate = DateTime.Parse(ConfigValue);
                }
                catch
                {
                    tempDate = DateTime.Today; //use default date behavior if they don't parse
                }

                // Only the hour and minute survive; seconds and the parsed date are dropped. For
                // example, 19:30:45 gives today at 19:30. Unparseable text gives today at 00:00,
                // because DateTime.Today has zero hour and minute.
                retDate = DateTime.Today;
                retDate = retDate.AddHours(tempDate.Hour);
                retDate = retDate.AddMinutes(tempDate.Minute);
            }
            return retDate;
        }

        /// <summary>
        /// Parses a comma-separated list of non-negative integers into a new list. Each piece is
        /// trimmed and parsed. Empty, non-integer and negative pieces are skipped, and repeats are
        /// kept once, in first-seen order. For example, " 3,5, x,-2,3" gives [3, 5], and null or
        /// empty input gives an empty list.
        /// </summary>
        private List<int> AddToList(string configValue)
        {
            const char Delimiter = ',';
            List<int> lstTmp = new List<int>();
            int intTmp = -1;

            if (!string.IsNullOrEmpty(configValue))
            {
                foreach (string strVal in configValue.Split(Delimiter))
                {
                    // -1 marks a rejected piece. Because the check below needs a value above -1, a
                    // literal -1 or any other negative is dropped too.
                    if (!int.TryParse(strVal.Trim(), out intTmp)) { intTmp = -1; }

                    if (intTmp > -1 && !lstTmp.Contains(intTmp))
                    {
                        lstTmp.Add(intTmp);
                    }
                }
            }
            return lstTmp;
        }

        /// <summary>
        /// Splits text into trimmed, optionally upper-cased entries and appends the new ones to an
        /// existing list, skipping blanks and entries already present. Every character of delimiter
        /// is a separator. An empty delimiter, the constructor default, makes String.Split break on
        /// white space. For example, "abc; Def;;abc" with ";" and upper-casing appends ABC and DEF.
        /// </summary>
        private void AddToList(string configValue, string delimiter, bool convertToUpper, ref List<string> listAddedTo)
        {
            if (!string.IsNullOrEmpty(configValue))
            {
                string strTmp;
                foreach (string strVal in configValue.Split(delimiter.ToCharArray()))
                {
                    strTmp = strVal.Trim();
                    // Upper-casing before the Contains check makes de-duplication ignore letter
                    // case, so abc and ABC count as one entry.
                    if (convertToUpper) { strTmp = strTmp.ToUpper(); }

                    if (strTmp.Length > 0 && !listAddedTo.Contains(strTmp))
                    {
                        listAddedTo.Add(strTmp);
                    }
                }
            }
        }

        #region PROPERTIES

        public int CommandTimeOut { get; set; }

        /// <summary>
        /// On by default only in the client context; the IncludeQuestionVisibility attribute
        /// replaces it.
        /// </summary>
        public bool IncludeQuestionVisibility { get; set; }

        /// <summary>
        /// This flag and IncludeAllInvisibleQuestions are not set by the constructor, so both start
        /// false in every context.
        /// </summary>
        public bool IncludeQuestionCommonLogicValue { get; set; }

        public bool IncludeAllInvisibleQuestions { get; set; }

        /// <summary>
        /// Setting this replaces the list that ProcessConfigXML appends parsed questions to. A list
        /// assigned before that call keeps its entries and gains the parsed ones.
        /// </summary>
        public List<string> InvisibleQuestions
        {
            get { return m_lstInvisibleQuestions; }
            set { m_lstInvisibleQuestions = value; }
        }

        /// <summary>
        /// Changing the delimiter after ProcessConfigXML has run does not rebuild the list already
        /// made.
        /// </summary>
        public string InvisibleQuestionDelimiter
        {
            get { return m_sInvisibleQuestionDelimiter; }
            set { m_sInvisibleQuestionDelimiter = value; }
        }

        /// <summary>
        /// Null unless a BraberenPath attribute is given; the constructor does not set it.
        /// </summary>
        public string BraberenPath { get; set; }

        public string BrabeRenDBConnectionString
        {
            get { return m_sBrabeRenDBConnectionString; }
            set { m_sBrabeRenDBConnectionString = value; }
        }

        /// <summary>
        /// Read by ProcessConfigXML to decide whether UseBOMSpecificTables may stay on. Setting it
        /// afterwards does not turn that flag back on.
        /// </summary>
        public string ParadigmMasterDBConnectionString
        {
            get { return m_sParadigmMasterDBConnectionString; }
            set { m_sParadigmMasterDBConnectionString = value; }
        }

        public string ParadigmPlusDBConnectionString
        {
            get { return m_sParadigmPlusDBConnectionString; }
            set { m_sParadigmPlusDBConnectionString = value; }
        }

        public bool AddLineItemOptions
        {
            get { return m_bAddLineItemOptions; }
            set { m_bAddLineItemOptions = value; }
        }

        /// <summary>
        /// The property name uses Bom, while the config attribute is AddBOMLineItemOptions.
        /// </summary>
        public bool AddBomLineItemOptions
        {
            get { return m_bAddBOMLineItemOptions; }
            set { m_bAddBOMLineItemOptions = value; }
        }

        public bool IncludeGlassGrilleData
        {
            get { return m_bIncludeGlassGrilleData; }
            set { m_bIncludeGlassGrilleData = value; }
        }

        /// <summary>
        /// ProcessConfigXML has already moved this a day later if it fell before StartTime. Setting
        /// it directly skips that adjustment.
        /// </summary>
        public DateTime EndTime
        {
            get { return m_dtEndTime; }
            set { m_dtEndTime = value; }
        }

        public DateTime StartTime
        {
            get { return m_dtStartTime; }
            set { m_dtStartTime = value; }
        }

        /// <summary>
        /// Starts at LIM_SEARCH_LIMIT.
        /// </summary>
        public int LIMSearchLimit
        {
            get { return m_iLIMSearchLimit; }
            set { m_iLIMSearchLimit = value; }
        }

        /// <summary>
        /// Empty unless the config has QuoteStatus attributes. The setter replaces the list, and a
        /// later ProcessConfigXML call adds to the new one.
        /// </summary>
        public List<int> QuoteStatuses
        {
            get { return m_lstQuoteStatuses; }
            set { m_lstQuoteStatuses = value; }
        }

        public bool UseUnitConfigHashing
        {
            get { return m_bUseUnitConfigHashing; }
            set { m_bUseUnitConfigHashing = value; }
        }

        public bool IncludeGrilleApplicationData
        {
            get { return m_bIncludeGrilleApplicationData; }
            set { m_bIncludeGrilleApplicationData = value; }
        }

        public bool IncludeGrillePatternData
        {
            get { return m_bIncludeGrillePatternData; }
            set { m_bIncludeGrillePatternData = value; }
        }

        public bool IncludeGlassQuestionsData
        {
            get { return m_bIncludeGlassQuestionsData; }
            set { m_bIncludeGlassQuestionsData = value; }
        }

        public bool IncludeGlassData
        {
            get { return m_bIncludeGlassData; }
            set { m_bIncludeGlassData = value; }
        }

        public bool IncludeQuestionsData
        {
            get { return m_bIncludeQuestionsData; }
            set { m_bIncludeQuestionsData = value; }
        }

        public bool IncludeWindowSetDimensionsData
        {
            get { return m_bIncludeWindowSetDimensionsData; }
            set { m_bIncludeWindowSetDimensionsData = value; }
        }

        public bool IncludeWindowDimensionsData
        {
            get { return m_bIncludeWindowDimensionsData; }
            set { m_bIncludeWindowDimensionsData = value; }
        }

        public bool IncludeOtherWindowData
        {
            get { return m_bIncludeOtherWindowData; }
            set { m_bIncludeOtherWindowData = value; }
        }

        public bool IncludeUnitRelationshipsData
        {
            get { return m_bIncludeUnitRelationshipsData; }
            set { m_bIncludeUnitRelationshipsData = value; }
        }

        public bool IncludeMullsData
        {
            get { return m_bIncludeMullsData; }
            set { m_bIncludeMullsData = value; }
        }

        /// <summary>
        /// Auto-property that defaults to InClientContext, like the mull flags.
        /// </summary>
        public bool IncludeMullsWithNoLine { get; set; }

        public bool LookupMullNameInDB
        {
            get { return m_bLookupMullNameInDB; }
            set { m_bLookupMullNameInDB = value; }
        }

        public bool LookupDimensionDisplayNameInDB
        {
            get { return m_bLookupDimensionDisplayNameInDB; }
            set { m_bLookupDimensionDisplayNameInDB = value; }
        }

        public bool IncludeWindowGroupingQuestionsData
        {
            get { return m_bIncludeWindowGroupingQuestionsData; }
            set { m_bIncludeWindowGroupingQuestionsData = value; }
        }

        public bool IncludeWindowSequenceIDData
        {
            get { return m_bIncludeWindowSequenceIDData; }
            set { m_bIncludeWindowSequenceIDData = value; }
        }

        public bool UseStringValueAnswerName
        {
            get { return m_bUseStringValueAnswerName; }
            set { m_bUseStringValueAnswerName = value; }
        }

        public bool AllowMultipleCommonBOMForLineItems
        {
            get { return m_bAllowMultipleCommonBOMForLineItems; }
            set { m_bAllowMultipleCommonBOMForLineItems = value; }
        }

        public bool UseBOMNameForCommonBOMGroupName
        {
            get { return m_bUseBOMNameForCommonBOMGroupName; }
            set { m_bUseBOMNameForCommonBOMGroupName = value; }
        }

        public bool SkipUpdatingLIMAsExtracted
        {
            get { return m_bSkipUpdatingLIMAsExtracted; }
            set { m_bSkipUpdatingLIMAsExtracted = value; }
        }

        public bool IncludeBOMOtherAssemblyData
        {
            get { return m_bIncludeBOMOtherAssemblyData; }
            set { m_bIncludeBOMOtherAssemblyData = value; }
        }

        public bool IncludeBOMRoutingData
        {
            get { return m_bIncludeBOMRoutingData; }
            set { m_bIncludeBOMRoutingData = value; }
        }

        public bool IncludeBOMOtherPartsData
        {
            get { return m_bIncludeBOMOtherPartsData; }
            set { m_bIncludeBOMOtherPartsData = value; }
        }

        public bool IncludeEmptyBOMInstructionValues
        {
            get { return m_bIncludeEmptyBOMInstructionValues; }
            set { m_bIncludeEmptyBOMInstructionValues = value; }
        }

        public bool UsePartNameForPartsGroup
        {
            get { return m_bUsePartNameForPartsGroup; }
            set { m_bUsePartNameForPartsGroup = value; }
        }

        /// <summary>
        /// ProcessConfigXML forces this false when GetGlassNumberFromInstruction is true, though
        /// the setter can change it again afterwards.
        /// </summary>
        public bool GetGlassNumberFromAssemblyName
        {
            get { return m_bGetGlassNumberFromAssemblyName; }
            set { m_bGetGlassNumberFromAssemblyName = value; }
        }

        /// <summary>
        /// Settable only here; no config attribute maps to it.
        /// </summary>
        public string BOMGroupNameDelimiter
        {
            get { return m_sBOMGroupNameDelimiter; }
            set { m_sBOMGroupNameDelimiter = value; }
        }

        /// <summary>
        /// The setter bypasses the master connection string check that ProcessConfigXML performs.
        /// </summary>
        public bool UseBOMSpecificTables
        {
            get { return m_bUseBOMSpecificTables; }
            set { m_bUseBOMSpecificTables = value; }
        }

        public bool IncludeSubUnitData
        {
            get { return m_bIncludeSubUnitData; }
            set { m_bIncludeSubUnitData = value; }
        }

        public bool IncludeTemplatesData
        {
            get { return m_bIncludeTemplatesData; }
            set { m_bIncludeTemplatesData = value; }
        }

        /// <summary>
        /// Its effect on SubUnitTypesTreatedAsGlassNumbers is applied only inside ProcessConfigXML;
        /// setting it later does not add or remove type 1.
        /// </summary>
        public bool TreatGlassSubUnitsAsRegularUnits
        {
            get { return m_bTreatGlassSubUnitsAsRegularUnits; }
            set { m_bTreatGlassSubUnitsAsRegularUnits = value; }
        }

        public bool SkipSeqIDsOnSubUnits
        {
            get { return m_bSkipSeqIDsOnSubUnits; }
            set { m_bSkipSeqIDsOnSubUnits = value; }
        }

        /// <summary>
        /// Empty unless BrandsToSkip is configured; only non-negative integers reach it through the
        /// config.
        /// </summary>
        public List<int> BrandsToSkip
        {
            get { return m_lstBrandsToSkip; }
            set { m_lstBrandsToSkip = value; }
        }

        /// <summary>
        /// Holds the configured types, plus type 1 when glass sub units are treated as regular
        /// units at load time.
        /// </summary>
        public List<int> SubUnitTypesTreatedAsGlassNumbers
        {
            get { return m_lstSubUnitTypesTreatedAsGlassNumbers; }
            set { m_lstSubUnitTypesTreatedAsGlassNumbers = value; }
        }

        public bool PopulateBackendName
        {
            get { return m_bPopulateBackendName; }
            set { m_bPopulateBackendName = value; }
        }

        public bool IncludeMullQA
        {
            get { return m_bIncludeMullQA; }
            set { m_bIncludeMullQA = value; }
        }

        public bool AllowUpdatesToExistingExtractedInformation
        {
            get { return m_bAllowUpdatesToExistingExtractedInformation; }
            set { m_bAllowUpdatesToExistingExtractedInformation = value; }
        }

        /// <summary>
        /// Normally when called from a server control process, we want
        /// to simply work through the errors and report the results to the logs.
        /// but there are some circumstances (e.g. a custom control process that 
        /// needs to evaluate the results quickly and continue, 
        /// when we need to throw the error up so the calling class can respond)
        /// </summary>
        public bool PropagateExceptionsForServerProcessing { get; set; }

        /// <summary>
        /// how many errors to record before giving up 
        /// and timing out (could be a problem connecting to 
        /// a database or a corrupt database).
        /// </summary>
        public int AbortAfterXErrors { get; set; }

        ///<summary>
        ///Where to place the line item images
        ///Full path to the line item image folder
        ///</summary>
        public string ExportLineItemImagesFilePath
        {
            // Null unless the config or a caller sets it.
            get { return m_sExportLineItemImagesFilePath; }
            set { m_sExportLineItemImagesFilePath = value; }
        }

        //what image outputs to create for a line item (line configed to show, rough, or compact)
        public int ExportLineItemImagesMethod
        {
            // An integer code that the config parses with Convert.ToInt32; the constructor starts
            // it at 0.
            get { return m_iExportLineItemImagesMethod; }
            set { m_iExportLineItemImagesMethod = value; }
        }

        //what image margins to create for a line item.
        //margins can be Small=5% top,left,bottom,right; Large=10% top,left,bottom,right; or None=0% top,left,bottom,right;
        public int ExportLineItemImagesMargin
        {
            get { return m_iExportLineItemImagesMargin; }
            set { m_iExportLineItemImagesMargin = value; }
        }

        //what status of line output to create an export image for, 
        //we can output for only "Saved" lines or output for 
        //"All Statuses" including saving, costings, ordered, during manufacture, etc.
        public int ExportLineItemImagesStatus
        {
            // Starts at 4; non-numeric config text throws rather than keeping that default.
            get { return m_iExportLineItemImagesStatus; }
            set { m_iExportLineItemImagesStatus = value; }
        }

        //what the final image resolution will be, default is 400x400 pixels
        public int ExportLineItemImagesResolutionWidth
        {
            get { return m_iExportLineItemImagesResolutionWidth; }
            set { m_iExportLineItemImagesResolutionWidth = value; }
        }

        //what the final image resolution will be, default is 400x400 pixels
        public int ExportLineItemImagesResolutionHeight
        {
            get { return m_iExportLineItemImagesResolutionHeight; }
            set { m_iExportLineItemImagesResolutionHeight = value; }
        }

        ///<summary>
        ///Whether to hide the text in the output image
        ///</summary>
        public bool ExportLineItemImagesHideText
        {
            get { return m_bExportLineItemImagesHideText; }
            set { m_bExportLineItemImagesHideText = value; }
        }

        ///<summary>
        ///Whether to hide the dimension strings in the output image
        ///</summary>
        public bool ExportLineItemImagesHideDimensions
        {
            get { return m_bExportLineItemImagesHideDimensions; }
            set { m_bExportLineItemImagesHideDimensions = value; }
        }


        #region production schedule properties and defaults

        /// <summary>
        /// Private setter: only the constructor and the config can set this and the other
        /// production schedule values.
        /// </summary>
        public bool SkipProcessingOldLines { get; private set; }

        public bool TranslatePKAttributeIDsToNames { get; private set; }

        /// <summary>
        /// Keeps its value when the attribute is not an integer, unlike the settings parsed with
        /// Convert.
        /// </summary>
        public int PriorDaysToProcess { get; private set; }

        public int PurgeOldRecordsInDays { get; private set; }

        #endregion production schedule properties and defaults

        #region email properties and defaults

        /// <summary>
        /// The email settings have private setters, so outside code can read but not change them.
        /// Only the ones parsed with TryParse survive bad text without throwing.
        /// </summary>
        public bool EmailSendOnError { get; private set; }
        public string EmailToSemiColonSeparated { get; private set; }
        public string EmailFrom { get; private set; }
        public string EmailServer { get; private set; }
        public string EmailUser { get; private set; }
        public string EmailPassword { get; private set; }
        /// <summary>
        /// Stays zero unless EmailPort parses as an integer.
        /// </summary>
        public int EmailPort { get; private set; }
        public bool EmailUseSSL { get; private set; }
        public string EmailSubject { get; private set; }

        #endregion email properties and defaults

        /// <summary>
        /// Set only by the config. When true after loading, GetGlassNumberFromAssemblyName has been
        /// forced false.
        /// </summary>
        public bool GetGlassNumberFromInstruction { get; private set; }

        /// <summary>
        /// Set only by the config; it starts false and changes only on valid boolean text.
        /// </summary>
        public bool AdditionalLogging { get; private set; }

        #endregion PROPERTIES
    }
}
