/*
 * Builds the configurator's settings by laying decrypted XML configuration files over built-in
 * defaults. ClearConfigSettings sets the defaults. Initialize then picks a folder, decrypts the
 * ordered split files and parses the XML. It hands each element to ProcessTree and ProcessNode,
 * which map attribute names onto fields, and treats the TipToTipTypes,
 * DataAccessCacheTimeToLiveSettings and CustomXML sections on their own. Layers run in a fixed
 * order (base files, secondary files, the brand, then each reference brand), and each later layer
 * overwrites only the attributes it carries. Copy and the copy constructors duplicate a finished
 * configuration but share the brand list, SQLite buffer settings and custom XML with the source.
 * User rights and comment fields are set once at construction and are kept across later reloads.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Xml;

using TormeVex;
using TormeVex.Brands;
using TormeVex.ConfiguratorAndEditor;
using ZALDETIA.Controls.RenderControl.Primes;
using TormeVex.Security;
using ZALDETIA.User;
using WeltaRia.AppConfiguration.Resources;
using System.Drawing;
using System.IO;
using System.Reflection;

namespace WeltaRia
{
    /// <summary>
    /// Holds every configurator setting as read from the encrypted configuration files. Most
    /// properties are read-only to callers and are set only from defaults, from the file layers or
    /// by Copy. Layers are applied in order and each one overwrites only the attributes it
    /// contains.
    /// </summary>
    public class ParadigmPlusAppConfig
    {
		private const int MAX_SPLITS_FOR_CONFIG_FILES = 10;

		// Default product tree image width and height values
		private const int DEFAULT_PRODUCT_TREE_IMAGE_SIZE = 135;
		/// <summary>
		/// The inclusive lower bound for five image sizes. Two of them, ProductTreeImageSize and
		/// StepProductImageSize, reset to 135 when out of range. The other three, AnswerImageSize,
		/// StepAnswerImageSize and StepAnswerImageSmallSize, are clamped by ProcessNode instead. A
		/// value of exactly 16 passes both kinds of check unchanged.
		/// </summary>
		private const int MIN_PRODUCT_TREE_IMAGE_SIZE = 16;
		/// <summary>
		/// The inclusive upper bound for the same five sizes. Both kinds of check accept 256 as it
		/// is. A file value of 257 becomes 256 for the three clamped sizes but 135 for the two
		/// sizes whose setters reset.
		/// </summary>
		private const int MAX_PRODUCT_TREE_IMAGE_SIZE = 256;

        /// <summary>
        /// Filled from either of two attribute names, SqlServerConnectionString or
        /// SqlSeverConnectionString, which ProcessNode treats as the same setting. When both
        /// appear, the one processed last in document order wins. ClearConfigSettings resets it to
        /// an empty string, not to null.
        /// </summary>
        private string sSqlSeverConnectionString;
        /// <summary>
        /// Filled from BraberenConnectionString or FENMEROConnectionString, whichever is processed
        /// last. The SchedulerConnectionString, ItemMasterConnectionString and
        /// FENMEROConnectionString properties all return this same field. Their Obsolete attributes
        /// carry the error flag, so code that reads them does not compile.
        /// </summary>
        private string sBraberenConnectionString;
        /// <summary>
        /// The value read through CommandTimeOut. It starts at 600. A file value of 0 is replaced
        /// by 600, and text that does not parse keeps whatever value the field already had, rather
        /// than aborting the load.
        /// </summary>
        private int m_iCommandTimeOut;
        private bool bShowAlignedWithMull;
        private bool bShowHorizontalFactoryMull;
        private string sWrapButtonName;
        /// <summary>
        /// Starts at 0. The NumberHighLimit attribute is read with Convert.ToInt32, so any integer,
        /// negative included, is stored, and text that does not parse throws and ends the load.
        /// </summary>
        private int iNumberHighLimit;
        private string sLogoName;
        private string sBannerName;
        private bool bCalculateCost;
        private string sCalculateCostAssembly;
        private string sCalculateCostClass;
        private bool bUseMultiLevelBom;
        private bool bShowSpecialOrderUnit;
        private bool bShowFieldMull;
        private bool bAllowGrilleBarTruncation;
        private bool bStainedGlassConfigurator;
        private bool bViewBOM;
        private string sApplicationName;
        private string sFactoryMullName;
        private string sCommonMullName;
        private string sAlignedWithMullName;
        private string sCompanyNameSpace;
        private bool bHideMullsOnStackingScreen;
        private bool bExpandProductTree;
        private bool bHideFactoryMull;
        private bool bTipToTip;
        private bool bShowWrapForm;
        private bool bGeneratePerformanceCounters;
        private bool bRecalculateDiscounts;
        private bool bShowMoreButton;
        private bool bQtyVisible;
        private bool bRunStainedGlassOnly;
        private bool bFullCodebaseErrors;
        private int iRunStainedGlassOnlyUnit;
        private bool bTipToTipChangeFrame;
        private int iSideBySideMaxHeight;
        private bool bImportUnit;
        private bool bUOMConversionForDropDowns;
        private bool bCalculateDPRatings;
        private bool bLockMullType;
        private bool bShowCommonMull;
        private bool m_SwapFlankersOnFacingChange;
        /// <summary>
        /// The stored flag behind UseGraphicDec. It also gates CombineAllDimensionsWithQuestions
        /// and ShowWrappingQuestionsWithAllUnits, whose getters return false whenever this flag is
        /// false, whatever their own stored values are.
        /// </summary>
        private bool m_bUseGraphicDec;
        private bool m_bUseGraphicDecQuestionTreeControl;
        private bool m_bUsePKGeneratedLineID;
        private bool m_bHideWindowsetNumberOnSelectionForm;
        /// <summary>
        /// Guards LoadTipToTipDefaults so the enum defaults go into the list only once. It must be
        /// cleared only together with replacing alTipToTipTypesWrapperList. Clearing it on a list
        /// that already holds the defaults would add every TipToTipTypes member a second time.
        /// </summary>
        private bool m_bLoadedTipToTipDefaults;
        /// <summary>
        /// Written at the start of every Initialize call, whether or not a file is then found. -1
        /// means no brand. 0 takes the main folder route. Any other value is looked up in Brands to
        /// find a subfolder.
        /// </summary>
        private int m_iLoadedBrandID;
        /// <summary>
        /// Null until the first reference brand is added. LoadConfigurationFile applies the IDs in
        /// list order after the brand itself, so for an attribute set by several reference brands
        /// the last ID wins. Copy gives each instance its own list.
        /// </summary>
        private List<int> m_oReferenceBrandIDs;
        private bool m_bHideStackingRules;
        private string m_sCustomDimensionNameWidth;
        private string m_sCustomDimensionNameHeight;
        private string m_sCommentDefaultValue;
        private string m_sCommentRoomFieldTitle;
        private int m_iCommentRoomFieldLength;
        private bool m_HideCommentRoomField;
        private string m_sConfiguratorViewWarningMessage;
        private int m_iAnswerImageSize;
        /// <summary>
        /// Shared by reference between a source and its copies, so replacing a brand inside it is
        /// seen by both. It must be assigned before Initialize runs with a brand ID above 0,
        /// because that path calls Find on it.
        /// </summary>
        private BrandList m_alBrandList;
        private bool bDisableChangeButton;
        private bool m_bUseTokenFiltering;
        private bool m_bSetParentWindowsetOnLoad;
        private bool bMeasurementTypeMovedUp;
        private bool m_bRunSecondPassForMullingGroups;
        private bool m_bGenerateNewDescriptionForSpecialOrderUpdates;
        private bool m_bMatchIDsWhenSynchingLineItems;
        private bool m_UseProductGroupDates;
        private bool m_ViewSizingCalculations;
        private bool m_bAllowRotationInRenderControl;
        private string m_sCustomItemButtonName;
        private string m_sPriceBreakdownReport;
        private string sPostProcessAssembly;
        private string sPostProcessClass;
        private string sPostProcessAssemblyLocation;
        private bool m_bDisableChangeButtonForBookedOrOrderedQuotes;
        private bool bTrace;
        /// <summary>
        /// Set from the TraceLevel attribute by casting the parsed integer. The stored value
        /// therefore need not be a named TraceLevels member. It starts at Low after each reset.
        /// </summary>
        private TraceLevels eTraceLevel;
        private bool bTraceShowCaller;
        private bool bTraceShowStack;
        private bool bAllNamesCapitalized;
        private bool bUseUnderscore;
        /// <summary>
        /// Starts at 0.03125, which is 1/32. The file value is parsed with the invariant culture,
        /// and no range check is applied to it.
        /// </summary>
        private float fCamingDistanceFromBox;
        private bool bShowSpaceGap;
        private string sDefaultSpaceGap;
        private bool bCloseEnds;
        private bool bConstructionLine;
        private string sBoxOrChannelTerm;
        private bool bCanAddClusters;
        private bool bCamingIDLayer;
        private bool bGlassGapFixed;
        /// <summary>
        /// Starts at 0.04. It is read from the GlassGap attribute with the invariant culture,
        /// separately from bGlassGapFixed, which has its own attribute.
        /// </summary>
        private float fGlassGap;
        private bool bRemoteSaveDatabase;
        private bool bAllowLocalChanges;
        private bool bRemoveSpacerCornerCut;
        private bool bDrawSolderPoints;
        private bool bExportPolylineAsLineArcs;
        /// <summary>
        /// Defaults to 2 and is exposed only through the obsolete FractionType property. The
        /// FractionType attribute is still read with Int32.Parse, so bad text in it ends the load.
        /// </summary>
        private int iFractionType;
        private bool bSplitHMullsBasedOnVMulls;
        private bool m_bEnableVectorDrawLib;
        private bool bTestDataAccess;
        private bool bLookAtWrapSeperatlyForBOM;
        /// <summary>
        /// Holds one wrapper per TipToTipTypes member. Its order changes as renames move entries to
        /// the end. ClearConfigSettings replaces it with a new list, and Copy gives each instance
        /// its own clone.
        /// </summary>
        private TipToTipTypesWrapperList alTipToTipTypesWrapperList;
        private bool m_AllowResizingOfStackedUnits;
        private bool m_bPKSetsSpecialOrderPrice;
        private DecDefaultViewDataOptions m_eDecDefaultViewDataOption;
        private bool m_bPKSetsDealerShippingCharge;
        private bool m_bPKSetsDealerHandlingCharge;
        private bool m_bPKSetsDealerMiscCharge;
        private bool m_bEnableTranslator;
        private bool m_ShowPartsButton;
        private bool m_bKeepSpecialOrderEstimates;
        private bool m_bAlwaysShowRODimensions;
        private bool m_bHideSpecialOrderOnLimitationsForm;
        private bool m_bLetPKSetCommentRoomField;
        /// <summary>
        /// Taken from the USERPROFILE environment variable on every reset. No file attribute sets
        /// it, so only the public setter and Copy change it after a reset.
        /// </summary>
        private string m_sTerminalServerDatabaseDirectory;
        private bool bUseSharedAppFolderForTerminalServices;
        private bool m_TreeLayout;
        private bool m_bAllowSpecialOrderLineBOMEdit;
        private string m_sInteriorGrilleName;
        private string m_sExteriorGrilleName;
        private string m_sBetweenGlassGrilleName;
        private bool m_bSameSeriesChangeOK;
        private bool m_bEnablePricingComparison;
        private bool m_bUseExtendedMullDatabaseStructure;
        private string m_sMullTypeQuestionName;
        private string m_sMullOptionQuestionName;
        private string m_sMullWidthQuestionName;
        private string m_sMullHeightQuestionName;
        private string m_sMullCustomWidthQuestionName;
        private string m_sMullCustomHeightQuestionName;
        private string m_sMullMirrorQuestionName;
        private bool m_bUnlockVertMullsWhenStacked;
        private bool m_bStopTypesOverrideSpecialOrder;
        private bool m_bShowWindowGroupDimensions;
        private bool m_bAllowCustomSpecialOrderDrawings;
        private bool m_bHideImportExportButton;
        private bool m_bSkipExtraFieldsOnParentLine;
        private bool m_bApplyPrefsToLostAnswersOnUpdate;
        private bool m_bDoNotSyncMWGsWithMullsAndWithoutMulls;
        private bool m_bCompressTreeOnCustomItems;
        private bool m_bEmptyWindowGroupsAreCustomProcess;
        private string m_sEditEmptyLineError;
        private string m_sPKCustomSetupChargeName;
        private bool m_bDisableSpecialOrderCheckboxOnOrder;
        /// <summary>
        /// Regular expression text handed out through AllowedCharactersRegEx. A file can replace it
        /// with any text, and nothing in this class compiles it or checks it.
        /// </summary>
        private string m_sAllowedCharactersRegEx;
        private int iInfoLinkPopUpHeight;
        private int iInfoLinkPopUpWidth;
        private bool m_bHideMullUnitButton;
        private bool m_bEnableMarketingText;
        private bool m_bAlternateValuesEnabled;
        private bool m_bShowAlternateUOMAsFractional;
        /// <summary>
        /// Read from NoUnAnsweredIndication with a case-insensitive Enum.Parse. Text that matches
        /// no member leaves the previous value in place.
        /// </summary>
        private NoUnAnsweredIndications m_eNoUnAnsweredIndication;
        private bool m_bSpecialOrderStatusIDSetByPK;
        private bool m_bEnableGrilleCopyMirror;
        /// <summary>
        /// The folder passed to every reload, because reloads never receive it again. An empty
        /// value means the folder of this assembly is searched on every route.
        /// </summary>
        private string m_sSavedOverridePath;
        private bool m_bCombineAllDimensionsWithQuestions;
        private bool m_bShowWrappingQuestionsWithAllUnits;
        private string m_sInvalidCustomerPriceMessageForAnswers;
        private string m_sLoadingCustomerPriceMessageForAnswers;
        private bool m_bCallSizeGridAvailable;
        private bool m_bDisallowAcceptingConfigurationIfPricingIsInvalid;
        /// <summary>
        /// Written through the ProductTreeImageSize setter, which keeps it within 16..256 or sets
        /// it to 135. Copy is the exception: it copies the source field directly, and that value
        /// has already passed the same check.
        /// </summary>
        private int m_iProductTreeImageSize;

		/// <summary>
		/// Set from the attribute of the same name with bool.Parse, so text other than true or
		/// false ends the load. Defaults to false after each reset.
		/// </summary>
		public bool AutoBuildAssessmentConfiguration { get; private set; }

		/// <summary>
		/// Loads with no override folder. Settings are then read from the folder of this assembly.
		/// </summary>
		public ParadigmPlusAppConfig(string sUserXML)
            : this(sUserXML, string.Empty)
        {

        }

        /// <summary>
        /// Builds the settings for no brand. First the defaults are set, then the base encrypted
        /// files are applied, then the secondary files, so the secondary values win. A brand is
        /// loaded later through LoadConfigurationFile.
        /// </summary>
        public ParadigmPlusAppConfig(string sUserXML, string sOverridePath)
        {
            // ClearConfigSettings must run before Initialize, because Initialize only overwrites
            // what the files contain and relies on the defaults for everything else.
            ClearConfigSettings();
            // These fields and the comment fields below are left alone by ClearConfigSettings, so
            // they survive the reset that LoadConfigurationFile does. The user rights applied at
            // construction therefore stay in force after a reload.
            bImportUnit = false;
            // Reset here so that the check in Initialize, which only switches performance counters
            // on when they are off, sees false unless a configuration file has already set the
            // counters to true before the user rights are read.
            bGeneratePerformanceCounters = false;
            bViewBOM = false;

            // The Comment/Room field values. They have public setters, so callers can change them
            // after construction, and because no reset touches them, a caller's value lasts across
            // LoadConfigurationFile.
            m_sCommentDefaultValue = "Not Assigned";
            m_sCommentRoomFieldTitle = "Comment/Room";
            m_iCommentRoomFieldLength = 0;

            // CalculateDPRatings and LockMullType have public setters and no file attribute. After
            // construction, only callers and Copy change them, and a reload keeps their values.
            bCalculateDPRatings = false;
            bLockMullType = false;

            // No file attribute reads this flag, so it is set only here, by a caller, or by Copy.
            // A reload keeps its value because ClearConfigSettings leaves it out.
            this.CanViewQAScriptHistory = false;
            // Kept because reloads pass only this path, and no user XML, to Initialize.
            this.m_sSavedOverridePath = sOverridePath;

            // This first pass also records the loaded brand as -1, marking that no brand has been
            // loaded.
            this.Initialize(sUserXML,sOverridePath,-1);
            // The second pass reads "*.config2.enc" and overlays it on the first.
            this.Initialize(sUserXML, sOverridePath, -1, true);
        }

        /// <summary>
        /// Creates a copy of the given configuration
        /// </summary>
        /// <param name="original"></param>
        public ParadigmPlusAppConfig(ParadigmPlusAppConfig original)
        {
            // Defaults go first, so the tip-to-tip list exists and every field holds a defined
            // value before Copy overwrites it. The list is then replaced by the clone that Copy
            // makes.
            this.ClearConfigSettings();
            Copy(original);
        }

        /// <summary>
        /// Duplicates a configuration and overlays one more reference brand on top of it. The
        /// overlay happens only when the source has a brand loaded.
        /// </summary>
        public ParadigmPlusAppConfig(ParadigmPlusAppConfig original, int referenceBrandID)
        {
            // Same reason as in the plain copy constructor: the defaults give every field a
            // defined starting value before the source's values are copied in.
            ClearConfigSettings();
            // If the source has a brand loaded, this reads the reference brand's files at once.
            // The constructor can therefore throw for any reason Initialize can, such as malformed
            // XML or an attribute value that does not parse.
            CopyAndAddReferenceBrand(original, referenceBrandID);
        }

        /// <summary>
        /// Sets every setting to its built-in default. It does not touch the user rights, the
        /// comment fields or CanViewQAScriptHistory, which keep their values across a reset. It
        /// also starts a new tip-to-tip list, so earlier renames are dropped.
        /// </summary>
        private void ClearConfigSettings()
        {
            // Every value set here is what a setting keeps when no loaded layer carries its
            // attribute. A new setting needs a line here, in Copy and in ProcessNode, or it will
            // keep a stale value after a reload or not be copied.
            HideCustomItemButton = false;
            bConstructionLine = false;
            bTrace = false;
            eTraceLevel = TraceLevels.Low;
            bTraceShowCaller = false;
            bTraceShowStack = false;
            // The post-process names start as null, not empty, so these properties return null
            // until a file names them. The cost-calculation assembly and class, by contrast, start
            // as empty strings.
            sPostProcessAssembly = null;
            sPostProcessAssemblyLocation = null;
            sPostProcessClass = null;
            DrawMullWindowGroupsWhenProcessingWindowGroupings = false;
            CalculatePKLimitationsOnceWhenConvertWindowGroup = false;
            CheckPKLibrariesForPKCachingJIT = false;
            AllowSyncingByCallSize = false;
            CloneBeforeHashing = false;
            SerializeDimensionAnswerList = false;
            this.m_bEnableGrilleCopyMirror = false;
            PreserveMinorLineNumbers = false;
            // Set twice in this method, with the same value both times.
            ForceDiffersForTouchQuote = true;

            m_sBetweenGlassGrilleName = "Internal Grille";
            m_sInteriorGrilleName = "Grille";
            m_sExteriorGrilleName = "Air Space Grille";
            GrillesOnGlassSubunits = false;
            ApplyGlobalChangesToInvisibleQandA = false;
            m_bSameSeriesChangeOK = false;
            // Both connection strings start empty. A configuration whose layers never carry them
            // hands out empty strings, not null.
            sSqlSeverConnectionString = "";
            sBraberenConnectionString = "";
            this.LogPKCacheUsage = PKCacheLogLevels.None;
            this.LogPKCacheLoadingErrors = false;
            // This is the same 600 that ProcessNode puts in when a file gives a CommandTimeOut of
            // 0, so 0 in a file and a missing attribute end up with the same timeout.
            m_iCommandTimeOut = 600;

            // Starts on the Unit tab. The DefaultTab attribute accepts either a number or an exact
            // member name, and text that is neither keeps this value.
            DefaultTab = GraphicDecDefaultTabOptions.Unit;
            ShowCustomerPricing = false;
            CustomerPricingTabName = "Customer Pricing";
            CustomerPricingMinValue = 0;
            // float.MaxValue here means no upper limit unless a file sets one.
            CustomerPricingMaxValue = float.MaxValue;
            InvalidCustomerPriceMessage = string.Empty;

            m_bUsePKGeneratedLineID = false;
            // This flag and bShowHorizontalFactoryMull start true, so a file must give false
            // explicitly to turn them off. A missing attribute leaves them on.
            bShowAlignedWithMull = true;
            bShowHorizontalFactoryMull = true;
            sWrapButtonName = "";
            MullGroupDisplayText = "Mull Group";
            AlwaysMaximizeConfigurator = false;
            AlwaysUseUXConfigurator = false;
            AlwaysUseStepConfigurator = false;
            iNumberHighLimit = 0;
            // The info-link pop-up starts at 500 by 500. The file values go through Int32.Parse,
            // so text that does not parse ends the load, and any integer, zero or negative
            // included, is stored.
            iInfoLinkPopUpHeight = 500;
            iInfoLinkPopUpWidth = 500;
            InfoLinkDefaultToolTipMessage = string.Empty;
            InfoLinkDefaultToolTipMessageQuestion = string.Empty;
            InfoLinkDefaultToolTipMessageQuestionGroup = string.Empty;
            sLogoName = "";
            sBannerName = "";
            bCalculateCost = false;
            sCalculateCostAssembly = "";
            sCalculateCostClass = "";

            sCompanyNameSpace = "";
            bUseMultiLevelBom = false;
            bShowSpecialOrderUnit = false;
            bShowFieldMull = false;
            bAllowGrilleBarTruncation = false;
            bStainedGlassConfigurator = false;

            // The name returned by ApplicationName unless a file supplies one. Any text is
            // accepted, including an empty string.
            sApplicationName = "ParadigmPlus";
            sFactoryMullName = "FactoryMull";
            sCommonMullName = "CommonMull";
            FieldMullName = "Field Mull";

            bHideMullsOnStackingScreen = false;
            bExpandProductTree = false;
            bHideFactoryMull = false;
            bShowCommonMull = false;
            bTipToTip = false;
            bShowWrapForm = true;
            bRecalculateDiscounts = false;
            bShowMoreButton = false;
            bQtyVisible = false;
            bRunStainedGlassOnly = false;
            bFullCodebaseErrors = false;
            bUOMConversionForDropDowns = false;
            bSplitHMullsBasedOnVMulls = false;
            // 64 lies inside 16..256, so this default is never clamped. The clamp is applied only
            // in ProcessNode, to values read from a file.
            m_iAnswerImageSize = 64;
            // The step answer image defaults of 115 and 70 are also within 16..256. These are
            // plain auto-properties, so only ProcessNode clamps values assigned to them.
            StepAnswerImageSize = 115;
            StepAnswerImageSmallSize = 70;
            m_bHideWindowsetNumberOnSelectionForm = false;
            m_bHideStackingRules = false;

            // This shade is used unless AlternateRowColor is set.
            AlternateRowColor = Color.FromArgb(225, 255, 255);

            HideMullUnit = false;
            AllowDrawingPreviewGrilleType = false;
            AllowDrawingPreviewGrillePattern = false;
            AllowDrawingPreviewGrillePatternQuestions = false;
            AllowDrawingPreviewWindowFacing = false;
            AllowDrawingPreviewDimensions = false;
            AllowDrawingPreviewMullType = false;
            AllowDrawingPreviewMullValues = false;
            AllowDrawingPreviewMullOption = false;

            // Drawing colour defaults. File values for the colour attributes go through
            // ConvertColorFromString and accept either a colour name or three comma-separated
            // numbers.
            DrawingHighlightColor = Color.Black;
            NonConfiguratorDrawingHighlightColor = Color.Red;
            // A byte, so both this default of 75 and any file value stay within 0..255. A file
            // value outside that range makes byte.Parse throw and ends the load.
            DrawingUnhighlightOpacity = 75;
            DrawingWindowFillOption = WindowFillOptions.WhiteWithShading;
            DrawingWindowFillOuterColor = Color.LightBlue;
            DrawingWindowFillInnerColor = Color.White;
            DrawingBackgroundColor = Color.White;
            DrawingWindowFillWithHotColor = false;
            DrawingLineColorInsteadOfWhite = Color.Black;

            RetailProductCategoryQuestionName = string.Empty;
            UseRetailProductCategory = false;
            UseAnswerStringForTouchQuoteDisplay = false;
            // The default behind the obsolete FractionType property. It is kept in sync across
            // Copy like any active setting.
            iFractionType = 2;
            DisplayCurrentPKVersionInConfigurator = false;
            m_bRunSecondPassForMullingGroups = false;
            ForceDiffersForTouchQuote = true;
            // NotSet until a file gives CalculateStartYsVersion. That attribute is read with a
            // case-sensitive Enum.Parse, so an unknown name throws and ends the load, while a
            // number is accepted even when no member has it.
            CalculateStartYsVersion = CalculateStartYsVersions.NotSet;
            AddSideBySide = false;
            m_bUseGraphicDec = false;
            m_bUseGraphicDecQuestionTreeControl = false;
            AutoAdvanceToAnyProperty = false;
            // DisplayUnansweredAnswer starts true while ApplyUnansweredInsteadOfDefaultAnswer
            // starts false. Both are read with bool.Parse, so a bad value ends the load.
            DisplayUnansweredAnswer = true;
            ApplyUnansweredInsteadOfDefaultAnswer = false;

            m_SwapFlankersOnFacingChange = true;

            m_sCustomDimensionNameWidth = "custom";
            m_sCustomDimensionNameHeight = "custom";
            m_HideCommentRoomField = false;

            m_sConfiguratorViewWarningMessage = string.Empty;

            m_bDisableChangeButtonForBookedOrOrderedQuotes = true;

            m_bUseTokenFiltering = false;

            m_bSetParentWindowsetOnLoad = false;

            bDisableChangeButton = false;

            // Starts at 30. The PKSQLTimeoutDuration attribute replaces it through
            // Convert.ToInt32, so 0 or a negative number is stored as given, unlike
            // CommandTimeOut, which maps 0 back to its default.
            this.PKSQLTimeoutDuration = 30;

            bMeasurementTypeMovedUp = false;
            m_bGenerateNewDescriptionForSpecialOrderUpdates = true;
            m_bMatchIDsWhenSynchingLineItems = false;
            m_UseProductGroupDates = false;
            m_ViewSizingCalculations = false;
            // The three sizing names start as null rather than empty and stay null unless a file
            // gives them. Callers that read them must handle null.
            this.SizingQuestionName = null;
            this.SizingGrowAsNeededAnswerName = null;
            this.SizingKeepSizeAnswerName = null;
            m_bAllowRotationInRenderControl = true;
            this.EnableSizeLimitationsPrediction = false;

            // This is an index and starts at 0.
            iRunStainedGlassOnlyUnit = 0;        // By default we currently use the first unit
            // The attribute of the same name is parsed with the invariant culture, so a file
            // writes this value as 0.03125 on every machine, whatever the local decimal separator.
            fCamingDistanceFromBox = 0.03125f;
            bShowSpaceGap = true;
            sDefaultSpaceGap = "0";           // if default value is non numeric like n/a for the question name
            // we have to pass a loose fit to fit around glass
            bCloseEnds = true;
            bCamingIDLayer = true;
            sBoxOrChannelTerm = "Channel";
            bCanAddClusters = true;
            bGlassGapFixed = false;
            this.bDrawSolderPoints = false;
            this.bExportPolylineAsLineArcs = true;
            // Used unless a GlassGap attribute is given. bGlassGapFixed, two lines up, starts
            // false and is set independently.
            fGlassGap = 0.04f;
            sAlignedWithMullName = "Aligned With";
            // The underscore form that ProcessNode also produces when a file still gives the
            // ampersand spelling, so both spellings end up stored the same way.
            m_sCustomItemButtonName = "C_ustom";
            m_bEnablePricingComparison = false;

            bAllNamesCapitalized = false;
            bUseUnderscore = false;
            bRemoveSpacerCornerCut = false;

            this.bRemoteSaveDatabase = true;
            this.bAllowLocalChanges = true;
            this.m_bEnableVectorDrawLib = true;

            bTestDataAccess = false;
            bLookAtWrapSeperatlyForBOM = true;
            bTipToTipChangeFrame = false;

            // -1 is what SideBySideMaxHeight returns when no file sets it. ProcessNode stores any
            // integer for this setting, including -1.
            iSideBySideMaxHeight = -1;

            m_AllowResizingOfStackedUnits = false;

            m_sPriceBreakdownReport = "";
            this.m_bPKSetsSpecialOrderPrice = false;
            this.m_eDecDefaultViewDataOption = DecDefaultViewDataOptions.OnlyIfThereIsDecData;
            m_bPKSetsDealerShippingCharge = false;
            m_bPKSetsDealerHandlingCharge = false;
            m_bPKSetsDealerMiscCharge = false;

            this.m_bEnableTranslator = false;

            LoadAllBrandsIntoProductTree = false;
            ProductSelectionBrandQuestionName = string.Empty;
            EachBrandUsesSeparateNodeInProductTree = false;
            // Product tree images are shown by default, and SelectNumberWideFromProductTreeImages
            // also starts true. Both are read with bool.Parse when a file gives them.
            DisplayImagesForProductTreeNodes = true;
            SelectNumberWideFromProductTreeImages = true;
            FilterQuickCodesByBrand = false;
            FilterQuickCodesByProductTree = false;

            ProductSearchOrSelectionQuestionName = null;
            SelectByBrandAnswerName = null;
            SelectByBrandAnswerImageFile = null;

            // Up to 50 nomenclature search results unless MaxNomenclatureSearchResults is given.
            // That attribute goes through int.Parse, so bad text ends the load.
            this.MaxNomenclatureSearchResults = 50;
            this.ProductSearchSectionName = null;
            // All five background-pricing skip flags start true. A file has to give false for each
            // one that should not be skipped, and each is read with bool.Parse.
            this.SkipDescriptionsForBackgroundPricing = true;
            this.SkipUnitConfigForBackgroundPricing = true;
            this.SkipSaveDrawingsForBackgroundPricing = true;
            this.SkipExtraDataXMLForBackgroundPricing = true;
            this.SkipLimitationsForBackgroundPricing = true;

            m_ShowPartsButton = false;
            m_bKeepSpecialOrderEstimates = false;
            m_bAlwaysShowRODimensions = false;
            m_bHideSpecialOrderOnLimitationsForm = false;
            m_bLetPKSetCommentRoomField = false;

            // Can be null when the environment variable is not set.
            m_sTerminalServerDatabaseDirectory = Environment.GetEnvironmentVariable("USERPROFILE");
            // The shared app folder flag, the shared database option and the minimum PK version
            // have no file attribute. Only callers and Copy change them, and each reset puts them
            // back to false, None and -1.
            bUseSharedAppFolderForTerminalServices = false;
            this.SharedDatabasesForTerminalServices = SharedDatabasesForTerminalServices.None;
            this.TerminalServicesSharedPKDatabaseMinimumPKVersion = -1;

            m_TreeLayout = false;
            m_bAllowSpecialOrderLineBOMEdit = false;

            // The capacity is the number of DLL types, because the list holds each type at most
            // once.
            PKCacheExclusion = new List<PKDLLTypes>(Enum.GetValues(typeof(PKDLLTypes)).Length);
            // Advantage is excluded from caching by default. PKCacheExclusionList removes that
            // default; PKCacheExclusion adds to it.
            this.PKCacheExclusion.Add(PKDLLTypes.Advantage);
            // NGENCompliantPKLoading and EnableDataAccessCache both start true. Each has an
            // attribute read with bool.Parse.
            this.NGENCompliantPKLoading = true;
            m_bUnlockVertMullsWhenStacked = false;
            m_bStopTypesOverrideSpecialOrder = false;
            this.EnableDataAccessCache = true;

            m_bSkipExtraFieldsOnParentLine = false;

            m_bApplyPrefsToLostAnswersOnUpdate = false;

            m_bDoNotSyncMWGsWithMullsAndWithoutMulls = false;

            m_bUseExtendedMullDatabaseStructure = false;
            // Default question names for the mull setup. Each has an attribute of the same name
            // that stores any text given, empty included.
            m_sMullTypeQuestionName = "Type";
            m_sMullOptionQuestionName = "Option";
            m_sMullWidthQuestionName = "Width";
            m_sMullHeightQuestionName = "Height";
            m_sMullCustomWidthQuestionName = "Custom Width";
            m_sMullCustomHeightQuestionName = "Custom Height";
            m_sMullMirrorQuestionName = "Mirror";

            m_bShowWindowGroupDimensions = false;
            this.AllowAddForKeepSizeWG = false;

            m_bAllowCustomSpecialOrderDrawings = false;

            m_bHideImportExportButton = false;

            m_bCompressTreeOnCustomItems = false;

            m_bEmptyWindowGroupsAreCustomProcess = false;

            // The default message behind EditEmptyLineError. A file or a caller can replace it,
            // and a reset restores this text.
            m_sEditEmptyLineError = "This item is not configurable.";
            m_sPKCustomSetupChargeName = string.Empty;

            m_bDisableSpecialOrderCheckboxOnOrder = false;

            // The character class spans printable ASCII from "!" to "}", plus space.
            m_sAllowedCharactersRegEx = "[!-} ]"; //Use alpha numeric plus upper ASCII and remove control characters

            this.GrillePatternBackgroundIndication = true;
            this.UsePerformanceTabInGraphicDEC = false;
            this.UsePreferencesTab = true;
            SkipPricingBeforeGenerateBOM = false;
            SkipFinalizationPKScriptsAfterGenerateBOM = false;
            this.m_eNoUnAnsweredIndication = NoUnAnsweredIndications.Default;

            m_bAlternateValuesEnabled = false;
            m_sAlternateUOM = string.Empty;
            m_bShowAlternateUOMAsFractional = false;
            // 0.015625 is 1/64, the same value as the field initializer, so a reset leaves the
            // tolerance unchanged for an instance that never loaded one.
            m_fAlternateUOMFractionalTolerance = 0.015625f;
            m_bSpecialOrderStatusIDSetByPK = true;

            UseDisplayNameForGrillePatternQuestionChanges = false;
            UseGrayBackgroundForLockedFields = false;
            CombineAllDimensionsWithQuestions = false;
            AllowMultiwideInRoomConfigurator = false;
            ShowWrappingQuestionsWithAllUnits = false;
            this.WindowGrilleAppsAndGrillePatternsContainGenericObjects = true;
            // The list must be new and the flag cleared before LoadTipToTipDefaults runs, or the
            // defaults would not be added to it.
            this.alTipToTipTypesWrapperList = new TipToTipTypesWrapperList();
            m_bLoadedTipToTipDefaults = false;
            LoadTipToTipDefaults();

            CustomerPricingLabelText = "Customer Price:";
            // Default of 3. MaxWindowsetsForMullCheck is read with TryParse into a local, so a
            // file value that does not parse keeps this 3 in place.
            MaxWindowsetsForMullCheck = 3;
            this.TimeBusinessLogicOnlyForPerformanceData = false;
            this.CanFinishAndNewWhenEditingLine = true;
            PartsAnswerImageDisplayName = string.Empty;
            // Default texts for answers whose customer price is invalid or still loading. Each can
            // be replaced by an attribute of the same name.
            InvalidCustomerPriceMessageForAnswers = "(TBD)";
            LoadingCustomerPriceMessageForAnswers = "...";
            ShowCustomerPriceDifferenceOnAnswers = false;
            // These repeat the field initializers, so a reset restores them after a file has
            // renamed them.
            m_sFlankerCallWidthDimensionDisplayName = "Flanker Width Call Size";
            m_sInteriorCallWidthDimensionDisplayName = "Interior Width Call Size";
            UtilizeMD5DrawingHashCodes = false;
            ParadigmMasterConnectionString = string.Empty;
            m_bCallSizeGridAvailable = false;
            // The same LowerLeft as the field initializer. The attribute only changes it when the
            // text exactly matches a member name.
            m_eCallSizeGridEgressIndicatorLocation = CallSizeGridEgressIndicatorLocations.LowerLeft;
            ResolveADPStockUnitMatching = false;
            ShowPromotionalCustomerPricing = false;
            PKSetsStockUnitHash = false;
            DisplayPKUpdateUnansweredErrors = false;

            NomenclatureBrandQuestionName = string.Empty;
            ShowConflictNotificationMessages = true;
            this.PredictConflictNotificationMessages = false;

            m_bDisallowAcceptingConfigurationIfPricingIsInvalid = false;

            ApplyPreferencesBeforeCopyQuestions = false;

            // The default title combines three flags with bitwise OR. A file can replace the whole
            // combination but cannot add to it, because the attribute assigns a new value.
            ConfiguratorTitleDisplayOptions = TitleDisplayOptions.QuoteNumber
                | TitleDisplayOptions.QuoteName | TitleDisplayOptions.ClientName;

            SetSpecialOrderCommentsOnLineItemChildLines = false;

            IncludeGrilleQAVisibilityFlag = false;

            // A new instance on every reset. An instance made by Copy shares this object with its
            // source, and that sharing ends as soon as either one runs ClearConfigSettings, for
            // example through LoadConfigurationFile while a brand is loaded.
            this.SQLiteBufferSettings = new SQLiteBufferSettings();

            // Null until a loaded layer carries a DataAccessCacheTimeToLiveSettings section. After
            // that it holds the section's outer XML text.
            this.DataAccessCacheTimeToLiveSetting = null;

            DefaultInfolinkIconURL = "";
            DefaultInfolinkIconDrawLocation = InfolinkIconDrawLocation.Side;
            UseSimplifiedDefaultFocus = false;
            UseRaptorDB = false;
            CacheNFRCDataToFileSystem = false;
            PromptUserAboutUnsavedChangesWhenCancellingConfiguration = false;
            ClearAnswersToBrand = false;
            ClearAnswersButtonText = string.Empty;
            AllowLooks = false;
            GenerateBOMDuringLeadTimeCalculation = false;
            this.CustomXML = null;
            ClearAnswersButtonToolTip = string.Empty;
            // This goes through the range-checked setter, like a value read from a file.
            ProductTreeImageSize = DEFAULT_PRODUCT_TREE_IMAGE_SIZE;
            // Goes through the StepProductImageSize setter. 150 is within 16..256, so it is kept
            // as it is.
            StepProductImageSize = 150;
            m_bEnableMarketingText = false;
            this.LimitNumberProductSearchResults = 0;
            this.ProductSearchImageDisplayType = ProductSearchImageDisplayTypes.Brand;
            // ProductSearchPriceName, VisualizationText, DefaultDrawingName and
            // ProductSelectionHeaderName take their defaults from resource strings, so their text
            // depends on the resources that are loaded.
            this.ProductSearchPriceName = Strings.StartingAtPrice;
            this.VisualizationText = ClassLibraryResource.Strings.VisualizationText;
            AllowCopyAndMull = true;
            AutoBuildAssessmentConfiguration = false;
            ShowVisualizationDrawings = false;
            EnableAnswerImageHover = true;
            // A 500 delay by default. The file value replaces it only when it is an integer of 0
            // or more.
            AnswerImageHoverDelay = 500;

            MullNewUnitRadioText = string.Empty;
            MullNewUnitRadioToolTip = string.Empty;
            CopyAndMullGroupedUnitsRadioText = string.Empty;
            CopyAndMullGroupedUnitsRadioToolTip = string.Empty;
            CopyAndMullSingleUnitRadioText = string.Empty;
            CopyAndMullSingleUnitRadioToolTip = string.Empty;
            IntegralUnitsNote = string.Empty;


            ApplyDefaultsQuestionName = string.Empty;
            EnableGuidedProductSelection = false;
            // Enable3DParametricDrawings defaults to true while EnableGuidedProductSelection
            // defaults to false. Both attributes are read with TryParse into a local, so bad text
            // keeps these values.
            Enable3DParametricDrawings = true;

            DefaultDrawingName = ClassLibraryResource.Strings.Elevation;
            DefaultDrawingDisplayOrder = 0;

            ResolveADPStockUnitMatching = false;
            SaveStockUnitHashCode = false;
            DisableDefaultIcon = false;
            DefaultIconTooltip = string.Empty;
            DefaultIconLegendText = string.Empty;

            CustomRenderBackgroundImage = string.Empty;
            SkipVerticalMullSyncOnSeriesChange = false;
            EnableSelectiveAnswerImageHover = false;
            ProductSelectionHeaderName = Strings.ProductSelectionHeaderName;

            TrackProductSelectionChangesForDec = false;
            StepAutoAdvance = true;
            ShowLockedProductSelections = false;
            UnlockSpecialOrderQuestionOnApprovedLine = false;
        }

        /// <summary>
        /// Copies every setting from another instance. Brands, SQLiteBufferSettings and CustomXML
        /// are copied as references, so both instances share them. The reference brand IDs, the
        /// tip-to-tip list and the cache exclusion list get their own copies, so changes to them do
        /// not affect the source.
        /// </summary>
        public void Copy(ParadigmPlusAppConfig copyFrom)
        {
            // The override path and the tip-to-tip flag are copied first. The flag has to match
            // the list cloned further down, which already holds the defaults whenever the source
            // had loaded them.
            m_sSavedOverridePath = copyFrom.m_sSavedOverridePath;
            m_bLoadedTipToTipDefaults = copyFrom.m_bLoadedTipToTipDefaults;

            // Shared, not copied, so later changes to the brand list are seen by both instances.
            m_alBrandList = copyFrom.m_alBrandList;

            // Copying the loaded brand ID decides what CopyAndAddReferenceBrand and the next
            // LoadConfigurationFile do. When it is -1, the copy skips reference brands until a
            // brand is loaded.
            m_iLoadedBrandID = copyFrom.m_iLoadedBrandID;

            // A null list means no reference brands. Copying the list lets
            // CopyAndAddReferenceBrand add to it without changing the source.
            if (copyFrom.m_oReferenceBrandIDs == null)
            {
                m_oReferenceBrandIDs = null;
            }
            else
            {
                m_oReferenceBrandIDs = new List<int>(copyFrom.m_oReferenceBrandIDs);
            }
            HideCustomItemButton = copyFrom.HideCustomItemButton;

            this.bConstructionLine = copyFrom.bConstructionLine;
            this.bTrace = copyFrom.bTrace;
            this.eTraceLevel = copyFrom.eTraceLevel;
            this.bTraceShowCaller = copyFrom.bTraceShowCaller;
            this.bTraceShowStack = copyFrom.bTraceShowStack;

            this.sPostProcessAssembly = copyFrom.sPostProcessAssembly;
            this.sPostProcessAssemblyLocation = copyFrom.sPostProcessAssemblyLocation;
            this.sPostProcessClass = copyFrom.sPostProcessClass;
            this.DrawMullWindowGroupsWhenProcessingWindowGroupings =
                copyFrom.DrawMullWindowGroupsWhenProcessingWindowGroupings;
            this.CalculatePKLimitationsOnceWhenConvertWindowGroup =
                copyFrom.CalculatePKLimitationsOnceWhenConvertWindowGroup;
            this.CheckPKLibrariesForPKCachingJIT = copyFrom.CheckPKLibrariesForPKCachingJIT;
            this.AllowSyncingByCallSize = copyFrom.AllowSyncingByCallSize;
            this.CloneBeforeHashing = copyFrom.CloneBeforeHashing;
            this.SerializeDimensionAnswerList = copyFrom.SerializeDimensionAnswerList;
            this.m_bEnableGrilleCopyMirror = copyFrom.m_bEnableGrilleCopyMirror;
            this.PreserveMinorLineNumbers = copyFrom.PreserveMinorLineNumbers;
            this.ForceDiffersForTouchQuote = copyFrom.ForceDiffersForTouchQuote;
            // Copied from the field, bypassing the ProductTreeImageSize setter. The source value
            // already lies within 16..256 or is 135.
            this.m_iProductTreeImageSize = copyFrom.m_iProductTreeImageSize;
            this.SaveStockUnitHashCode = copyFrom.SaveStockUnitHashCode;

            // User rights and comment fields are copied even though ClearConfigSettings never
            // touches them, so the copy carries the source's rights rather than the constructor
            // defaults.
            this.bImportUnit = copyFrom.bImportUnit;
            this.bGeneratePerformanceCounters = copyFrom.bGeneratePerformanceCounters;
            this.bViewBOM = copyFrom.bViewBOM;
            this.m_sCommentDefaultValue = copyFrom.m_sCommentDefaultValue;
            this.m_sCommentRoomFieldTitle = copyFrom.m_sCommentRoomFieldTitle;
            this.m_iCommentRoomFieldLength = copyFrom.m_iCommentRoomFieldLength;
            this.bCalculateDPRatings = copyFrom.bCalculateDPRatings;
            this.bLockMullType = copyFrom.bLockMullType;
            this.UseAnswerStringForTouchQuoteDisplay = copyFrom.UseAnswerStringForTouchQuoteDisplay;

            this.m_sBetweenGlassGrilleName = copyFrom.m_sBetweenGlassGrilleName;
            this.m_sInteriorGrilleName = copyFrom.m_sInteriorGrilleName;
            this.m_sExteriorGrilleName = copyFrom.m_sExteriorGrilleName;
            this.GrillesOnGlassSubunits = copyFrom.GrillesOnGlassSubunits;
            this.ApplyGlobalChangesToInvisibleQandA = copyFrom.ApplyGlobalChangesToInvisibleQandA;

            this.m_bSameSeriesChangeOK = copyFrom.m_bSameSeriesChangeOK;

            // A string, so the copy and the source cannot change each other's value through it.
            this.DataAccessCacheTimeToLiveSetting = copyFrom.DataAccessCacheTimeToLiveSetting;



            this.sSqlSeverConnectionString = copyFrom.sSqlSeverConnectionString;
            this.sBraberenConnectionString = copyFrom.sBraberenConnectionString;
            this.EnableSizeLimitationsPrediction = copyFrom.EnableSizeLimitationsPrediction;
            this.LogPKCacheUsage = copyFrom.LogPKCacheUsage;
            this.LogPKCacheLoadingErrors = copyFrom.LogPKCacheLoadingErrors;
            this.m_iCommandTimeOut = copyFrom.m_iCommandTimeOut;

            DefaultTab = copyFrom.DefaultTab;
            ShowCustomerPricing = copyFrom.ShowCustomerPricing;
            CustomerPricingTabName = copyFrom.CustomerPricingTabName;
            CustomerPricingMinValue = copyFrom.CustomerPricingMinValue;
            CustomerPricingMaxValue = copyFrom.CustomerPricingMaxValue;
            InvalidCustomerPriceMessage = copyFrom.InvalidCustomerPriceMessage;

            this.m_bUsePKGeneratedLineID = copyFrom.m_bUsePKGeneratedLineID;
            this.bShowAlignedWithMull = copyFrom.bShowAlignedWithMull;
            this.bShowHorizontalFactoryMull = copyFrom.bShowHorizontalFactoryMull;
            this.sWrapButtonName = copyFrom.sWrapButtonName;
            MullGroupDisplayText = copyFrom.MullGroupDisplayText;
            AlwaysMaximizeConfigurator = copyFrom.AlwaysMaximizeConfigurator;
            AlwaysUseUXConfigurator = copyFrom.AlwaysUseUXConfigurator;
            AlwaysUseStepConfigurator = copyFrom.AlwaysUseStepConfigurator;
            this.iNumberHighLimit = copyFrom.iNumberHighLimit;
            this.iInfoLinkPopUpHeight = copyFrom.iInfoLinkPopUpHeight;
            this.iInfoLinkPopUpWidth = copyFrom.iInfoLinkPopUpWidth;
            this.InfoLinkDefaultToolTipMessage = copyFrom.InfoLinkDefaultToolTipMessage;
            this.InfoLinkDefaultToolTipMessageQuestion = copyFrom.InfoLinkDefaultToolTipMessageQuestion;
            this.InfoLinkDefaultToolTipMessageQuestionGroup = copyFrom.InfoLinkDefaultToolTipMessageQuestionGroup;
            this.sLogoName = copyFrom.sLogoName;
            this.sBannerName = copyFrom.sBannerName;
            this.bCalculateCost = copyFrom.bCalculateCost;
            this.sCalculateCostAssembly = copyFrom.sCalculateCostAssembly;
            this.sCalculateCostClass = copyFrom.sCalculateCostClass;

            this.sCompanyNameSpace = copyFrom.sCompanyNameSpace;

            this.bUseMultiLevelBom = copyFrom.bUseMultiLevelBom;
            this.bShowSpecialOrderUnit = copyFrom.bShowSpecialOrderUnit;
            this.bShowFieldMull = copyFrom.bShowFieldMull;
            this.bAllowGrilleBarTruncation = copyFrom.bAllowGrilleBarTruncation;
            this.bStainedGlassConfigurator = copyFrom.bStainedGlassConfigurator;

            this.sApplicationName = copyFrom.sApplicationName;
            this.sFactoryMullName = copyFrom.sFactoryMullName;
            this.sCommonMullName = copyFrom.sCommonMullName;
            this.FieldMullName = copyFrom.FieldMullName;

            this.bHideMullsOnStackingScreen = copyFrom.bHideMullsOnStackingScreen;
            this.bExpandProductTree = copyFrom.bExpandProductTree;
            this.bHideFactoryMull = copyFrom.bHideFactoryMull;
            this.bShowCommonMull = copyFrom.bShowCommonMull;
            this.bTipToTip = copyFrom.bTipToTip;
            this.bShowWrapForm = copyFrom.bShowWrapForm;
            this.bRecalculateDiscounts = copyFrom.bRecalculateDiscounts;
            this.bShowMoreButton = copyFrom.bShowMoreButton;
            this.bQtyVisible = copyFrom.bQtyVisible;
            this.bRunStainedGlassOnly = copyFrom.bRunStainedGlassOnly;
            this.bFullCodebaseErrors = copyFrom.bFullCodebaseErrors;
            this.bUOMConversionForDropDowns = copyFrom.bUOMConversionForDropDowns;
            this.bSplitHMullsBasedOnVMulls = copyFrom.bSplitHMullsBasedOnVMulls;
            this.m_iAnswerImageSize = copyFrom.m_iAnswerImageSize;
            this.StepAnswerImageSize = copyFrom.StepAnswerImageSize;
            this.StepAnswerImageSmallSize = copyFrom.StepAnswerImageSmallSize;
            // Copied through the private setter, so the range check runs again. A value the source
            // already holds is always within range or 135 and is left unchanged.
            this.StepProductImageSize = copyFrom.StepProductImageSize;
            m_bHideWindowsetNumberOnSelectionForm = copyFrom.m_bHideWindowsetNumberOnSelectionForm;
            m_bHideStackingRules = copyFrom.m_bHideStackingRules;

            // Color is a value type, so each colour is copied and not shared with the source.
            this.AlternateRowColor = copyFrom.AlternateRowColor;
            this.DrawingHighlightColor = copyFrom.DrawingHighlightColor;
            this.NonConfiguratorDrawingHighlightColor = copyFrom.NonConfiguratorDrawingHighlightColor;
            this.DrawingUnhighlightOpacity = copyFrom.DrawingUnhighlightOpacity;
            this.DrawingWindowFillOption = copyFrom.DrawingWindowFillOption;
            this.DrawingWindowFillInnerColor = copyFrom.DrawingWindowFillInnerColor;
            this.DrawingWindowFillOuterColor = copyFrom.DrawingWindowFillOuterColor;
            this.DrawingBackgroundColor = copyFrom.DrawingBackgroundColor;
            this.DrawingWindowFillWithHotColor = copyFrom.DrawingWindowFillWithHotColor;
            this.DrawingLineColorInsteadOfWhite = copyFrom.DrawingLineColorInsteadOfWhite;

            this.RetailProductCategoryQuestionName = copyFrom.RetailProductCategoryQuestionName;
            this.UseRetailProductCategory = copyFrom.UseRetailProductCategory;
            this.iFractionType = copyFrom.iFractionType;
            this.DisplayCurrentPKVersionInConfigurator = copyFrom.DisplayCurrentPKVersionInConfigurator;
            this.m_bRunSecondPassForMullingGroups = copyFrom.m_bRunSecondPassForMullingGroups;
            this.CalculateStartYsVersion = copyFrom.CalculateStartYsVersion;
            this.AddSideBySide = copyFrom.AddSideBySide;
            this.m_bUseGraphicDec = copyFrom.m_bUseGraphicDec;
            this.m_bUseGraphicDecQuestionTreeControl = copyFrom.m_bUseGraphicDecQuestionTreeControl;
            this.AutoAdvanceToAnyProperty = copyFrom.AutoAdvanceToAnyProperty;
            this.DisplayUnansweredAnswer = copyFrom.DisplayUnansweredAnswer;
            this.ApplyUnansweredInsteadOfDefaultAnswer = copyFrom.ApplyUnansweredInsteadOfDefaultAnswer;
            this.m_SwapFlankersOnFacingChange = copyFrom.m_SwapFlankersOnFacingChange;
            this.m_sCustomDimensionNameWidth = copyFrom.m_sCustomDimensionNameWidth;
            this.m_sCustomDimensionNameHeight = copyFrom.m_sCustomDimensionNameHeight;
            this.m_HideCommentRoomField = copyFrom.m_HideCommentRoomField;
            this.m_sConfiguratorViewWarningMessage = copyFrom.m_sConfiguratorViewWarningMessage;
            this.m_bDisableChangeButtonForBookedOrOrderedQuotes = copyFrom.m_bDisableChangeButtonForBookedOrOrderedQuotes;
            this.m_bUseTokenFiltering = copyFrom.m_bUseTokenFiltering;
            this.m_bSetParentWindowsetOnLoad = copyFrom.m_bSetParentWindowsetOnLoad;
            this.bDisableChangeButton = copyFrom.bDisableChangeButton;
            this.bMeasurementTypeMovedUp = copyFrom.bMeasurementTypeMovedUp;
            this.m_bGenerateNewDescriptionForSpecialOrderUpdates = copyFrom.m_bGenerateNewDescriptionForSpecialOrderUpdates;
            this.m_bMatchIDsWhenSynchingLineItems = copyFrom.m_bMatchIDsWhenSynchingLineItems;
            this.m_UseProductGroupDates = copyFrom.m_UseProductGroupDates;
            this.m_ViewSizingCalculations = copyFrom.m_ViewSizingCalculations;
            this.SizingQuestionName = copyFrom.SizingQuestionName;
            this.SizingGrowAsNeededAnswerName = copyFrom.SizingGrowAsNeededAnswerName;
            this.SizingKeepSizeAnswerName = copyFrom.SizingKeepSizeAnswerName;
            this.m_bAllowRotationInRenderControl = copyFrom.m_bAllowRotationInRenderControl;
            this.PKSQLTimeoutDuration = copyFrom.PKSQLTimeoutDuration;
            this.iRunStainedGlassOnlyUnit = copyFrom.iRunStainedGlassOnlyUnit;
            this.fCamingDistanceFromBox = copyFrom.fCamingDistanceFromBox;
            this.bShowSpaceGap = copyFrom.bShowSpaceGap;
            this.sDefaultSpaceGap = copyFrom.sDefaultSpaceGap;
            this.bCloseEnds = copyFrom.bCloseEnds;
            this.bCamingIDLayer = copyFrom.bCamingIDLayer;
            this.sBoxOrChannelTerm = copyFrom.sBoxOrChannelTerm;
            this.bCanAddClusters = copyFrom.bCanAddClusters;
            this.fGlassGap = copyFrom.fGlassGap;
            this.bDrawSolderPoints = copyFrom.bDrawSolderPoints;
            this.bExportPolylineAsLineArcs = copyFrom.bExportPolylineAsLineArcs;
            this.sAlignedWithMullName = copyFrom.sAlignedWithMullName;
            this.m_sCustomItemButtonName = copyFrom.m_sCustomItemButtonName;
            this.m_bEnablePricingComparison = copyFrom.m_bEnablePricingComparison;
            this.bAllNamesCapitalized = copyFrom.bAllNamesCapitalized;
            this.bUseUnderscore = copyFrom.bUseUnderscore;
            this.bRemoveSpacerCornerCut = copyFrom.bRemoveSpacerCornerCut;
            this.bGlassGapFixed = copyFrom.bGlassGapFixed;
            this.bRemoteSaveDatabase = copyFrom.bRemoteSaveDatabase;
            this.bAllowLocalChanges = copyFrom.bAllowLocalChanges;
            this.m_bEnableVectorDrawLib = copyFrom.m_bEnableVectorDrawLib;
            this.bTestDataAccess = copyFrom.bTestDataAccess;
            this.bLookAtWrapSeperatlyForBOM = copyFrom.bLookAtWrapSeperatlyForBOM;
            this.bTipToTipChangeFrame = copyFrom.bTipToTipChangeFrame;
            this.iSideBySideMaxHeight = copyFrom.iSideBySideMaxHeight;

            // Cloned because ProcessTipToTip changes the wrapper names in place. Whether the
            // wrappers themselves are duplicated depends on Clone.
            this.alTipToTipTypesWrapperList = (TipToTipTypesWrapperList)copyFrom.alTipToTipTypesWrapperList.Clone();

            this.m_AllowResizingOfStackedUnits = copyFrom.m_AllowResizingOfStackedUnits;

            this.m_sPriceBreakdownReport = copyFrom.m_sPriceBreakdownReport;
            this.m_bPKSetsSpecialOrderPrice = copyFrom.m_bPKSetsSpecialOrderPrice;
            this.m_eDecDefaultViewDataOption = copyFrom.m_eDecDefaultViewDataOption;
            this.m_bPKSetsDealerShippingCharge = copyFrom.m_bPKSetsDealerShippingCharge;
            this.m_bPKSetsDealerHandlingCharge = copyFrom.m_bPKSetsDealerHandlingCharge;
            this.m_bPKSetsDealerMiscCharge = copyFrom.m_bPKSetsDealerMiscCharge;
            this.m_bEnableTranslator = copyFrom.m_bEnableTranslator;

            this.LoadAllBrandsIntoProductTree = copyFrom.LoadAllBrandsIntoProductTree;
            this.ProductSelectionBrandQuestionName = copyFrom.ProductSelectionBrandQuestionName;
            this.EachBrandUsesSeparateNodeInProductTree = copyFrom.EachBrandUsesSeparateNodeInProductTree;
            this.DisplayImagesForProductTreeNodes = copyFrom.DisplayImagesForProductTreeNodes;
            this.SelectNumberWideFromProductTreeImages = copyFrom.SelectNumberWideFromProductTreeImages;
            this.FilterQuickCodesByBrand = copyFrom.FilterQuickCodesByBrand;
            this.FilterQuickCodesByProductTree = copyFrom.FilterQuickCodesByProductTree;

            this.ProductSearchOrSelectionQuestionName = copyFrom.ProductSearchOrSelectionQuestionName;
            this.SelectByBrandAnswerName = copyFrom.SelectByBrandAnswerName;
            this.SelectByBrandAnswerImageFile = copyFrom.SelectByBrandAnswerImageFile;
            this.MaxNomenclatureSearchResults = copyFrom.MaxNomenclatureSearchResults;
            this.ProductSearchSectionName = copyFrom.ProductSearchSectionName;
            this.SkipDescriptionsForBackgroundPricing = copyFrom.SkipDescriptionsForBackgroundPricing;
            this.SkipUnitConfigForBackgroundPricing = copyFrom.SkipUnitConfigForBackgroundPricing;
            this.SkipSaveDrawingsForBackgroundPricing = copyFrom.SkipSaveDrawingsForBackgroundPricing;
            this.SkipExtraDataXMLForBackgroundPricing = copyFrom.SkipExtraDataXMLForBackgroundPricing;
            this.SkipLimitationsForBackgroundPricing = copyFrom.SkipLimitationsForBackgroundPricing;

            this.m_ShowPartsButton = copyFrom.m_ShowPartsButton;
            this.m_bKeepSpecialOrderEstimates = copyFrom.m_bKeepSpecialOrderEstimates;
            this.m_bAlwaysShowRODimensions = copyFrom.m_bAlwaysShowRODimensions;
            this.m_bHideSpecialOrderOnLimitationsForm = copyFrom.m_bHideSpecialOrderOnLimitationsForm;
            this.m_bLetPKSetCommentRoomField = copyFrom.m_bLetPKSetCommentRoomField;

            this.m_sTerminalServerDatabaseDirectory = copyFrom.m_sTerminalServerDatabaseDirectory;
            this.bUseSharedAppFolderForTerminalServices = copyFrom.bUseSharedAppFolderForTerminalServices;
            this.SharedDatabasesForTerminalServices = copyFrom.SharedDatabasesForTerminalServices;
            this.TerminalServicesSharedPKDatabaseMinimumPKVersion = copyFrom.TerminalServicesSharedPKDatabaseMinimumPKVersion;

            this.m_TreeLayout = copyFrom.m_TreeLayout;
            this.m_bAllowSpecialOrderLineBOMEdit = copyFrom.m_bAllowSpecialOrderLineBOMEdit;

            // A new list with the same entries, so exclusions added to the copy later do not show
            // up in the source.
            this.PKCacheExclusion = new List<PKDLLTypes>(copyFrom.PKCacheExclusion);
            this.NGENCompliantPKLoading = copyFrom.NGENCompliantPKLoading;
            this.m_bUnlockVertMullsWhenStacked = copyFrom.m_bUnlockVertMullsWhenStacked;
            this.m_bStopTypesOverrideSpecialOrder = copyFrom.m_bStopTypesOverrideSpecialOrder;
            this.EnableDataAccessCache = copyFrom.EnableDataAccessCache;

            this.m_bSkipExtraFieldsOnParentLine = copyFrom.m_bSkipExtraFieldsOnParentLine;

            this.m_bApplyPrefsToLostAnswersOnUpdate = copyFrom.m_bApplyPrefsToLostAnswersOnUpdate;

            this.m_bDoNotSyncMWGsWithMullsAndWithoutMulls = copyFrom.m_bDoNotSyncMWGsWithMullsAndWithoutMulls;

            this.m_bUseExtendedMullDatabaseStructure = copyFrom.m_bUseExtendedMullDatabaseStructure;
            this.m_sMullTypeQuestionName = copyFrom.m_sMullTypeQuestionName;
            this.m_sMullOptionQuestionName = copyFrom.m_sMullOptionQuestionName;
            this.m_sMullWidthQuestionName = copyFrom.m_sMullWidthQuestionName;
            this.m_sMullHeightQuestionName = copyFrom.m_sMullHeightQuestionName;
            this.m_sMullCustomWidthQuestionName = copyFrom.m_sMullCustomWidthQuestionName;
            this.m_sMullCustomHeightQuestionName = copyFrom.m_sMullCustomHeightQuestionName;
            this.m_sMullMirrorQuestionName = copyFrom.m_sMullMirrorQuestionName;

            this.m_bShowWindowGroupDimensions = copyFrom.m_bShowWindowGroupDimensions;
            this.AllowAddForKeepSizeWG = copyFrom.AllowAddForKeepSizeWG;

            this.m_bAllowCustomSpecialOrderDrawings = copyFrom.m_bAllowCustomSpecialOrderDrawings;

            this.m_bHideImportExportButton = copyFrom.m_bHideImportExportButton;

            this.m_bCompressTreeOnCustomItems = copyFrom.m_bCompressTreeOnCustomItems;

            this.m_bEmptyWindowGroupsAreCustomProcess = copyFrom.m_bEmptyWindowGroupsAreCustomProcess;

            this.m_sEditEmptyLineError = copyFrom.m_sEditEmptyLineError;
            this.m_sPKCustomSetupChargeName = copyFrom.m_sPKCustomSetupChargeName;

            this.m_bDisableSpecialOrderCheckboxOnOrder = copyFrom.m_bDisableSpecialOrderCheckboxOnOrder;
            this.m_sAllowedCharactersRegEx = copyFrom.m_sAllowedCharactersRegEx;

            this.GrillePatternBackgroundIndication = copyFrom.GrillePatternBackgroundIndication;
            this.m_bSpecialOrderStatusIDSetByPK = copyFrom.m_bSpecialOrderStatusIDSetByPK;
            this.UseDisplayNameForGrillePatternQuestionChanges = copyFrom.UseDisplayNameForGrillePatternQuestionChanges;
            this.UsePerformanceTabInGraphicDEC = copyFrom.UsePerformanceTabInGraphicDEC;
            this.UsePreferencesTab = copyFrom.UsePreferencesTab;
            SkipPricingBeforeGenerateBOM = copyFrom.SkipPricingBeforeGenerateBOM;
            SkipFinalizationPKScriptsAfterGenerateBOM = copyFrom.SkipFinalizationPKScriptsAfterGenerateBOM;
            this.m_eNoUnAnsweredIndication = copyFrom.m_eNoUnAnsweredIndication;

            this.m_bAlternateValuesEnabled = copyFrom.m_bAlternateValuesEnabled;
            this.m_sAlternateUOM = copyFrom.m_sAlternateUOM;
            this.m_bShowAlternateUOMAsFractional = copyFrom.m_bShowAlternateUOMAsFractional;
            this.m_fAlternateUOMFractionalTolerance = copyFrom.m_fAlternateUOMFractionalTolerance;
            this.UseGrayBackgroundForLockedFields = copyFrom.UseGrayBackgroundForLockedFields;
            // The stored flag is copied, not the getter's result. Copying through
            // CombineAllDimensionsWithQuestions would turn a stored true into false whenever the
            // source had UseGraphicDec off, and the copy would lose it even after UseGraphicDec
            // was turned on.
            this.m_bCombineAllDimensionsWithQuestions = copyFrom.m_bCombineAllDimensionsWithQuestions;
            this.AllowMultiwideInRoomConfigurator = copyFrom.AllowMultiwideInRoomConfigurator;
            this.CustomRenderBackgroundImage = copyFrom.CustomRenderBackgroundImage;
            this.ProductSelectionHeaderName = copyFrom.ProductSelectionHeaderName;
            this.TrackProductSelectionChangesForDec = copyFrom.TrackProductSelectionChangesForDec;
            // Copied from the field for the same reason as above, so the stored flag stays as it
            // is whatever the source's UseGraphicDec says.
            this.m_bShowWrappingQuestionsWithAllUnits = copyFrom.m_bShowWrappingQuestionsWithAllUnits;
            this.WindowGrilleAppsAndGrillePatternsContainGenericObjects =
                copyFrom.WindowGrilleAppsAndGrillePatternsContainGenericObjects;
            this.MaxWindowsetsForMullCheck = copyFrom.MaxWindowsetsForMullCheck;
            this.TimeBusinessLogicOnlyForPerformanceData = copyFrom.TimeBusinessLogicOnlyForPerformanceData;
            this.CanFinishAndNewWhenEditingLine = copyFrom.CanFinishAndNewWhenEditingLine;
            this.CustomerPricingLabelText = copyFrom.CustomerPricingLabelText;
            this.PartsAnswerImageDisplayName = copyFrom.PartsAnswerImageDisplayName;
            this.HideMullUnit = copyFrom.HideMullUnit;
            this.InvalidCustomerPriceMessageForAnswers = copyFrom.InvalidCustomerPriceMessageForAnswers;
            this.LoadingCustomerPriceMessageForAnswers = copyFrom.LoadingCustomerPriceMessageForAnswers;
            this.ShowCustomerPriceDifferenceOnAnswers = copyFrom.ShowCustomerPriceDifferenceOnAnswers;
            // Read through the properties, which return the same fields.
            m_sFlankerCallWidthDimensionDisplayName = copyFrom.FlankerCallWidthDimensionDisplayName;
            m_sInteriorCallWidthDimensionDisplayName = copyFrom.InteriorCallWidthDimensionDisplayName;
            // Read through properties that return these fields unchanged, so this is the same as
            // copying the fields.
            this.m_bCallSizeGridAvailable = copyFrom.CallSizeGridAvailable;
            this.m_eCallSizeGridEgressIndicatorLocation = copyFrom.CallSizeGridEgressIndicatorLocation;
            this.ShowPromotionalCustomerPricing = copyFrom.ShowPromotionalCustomerPricing;
            this.ParadigmMasterConnectionString = copyFrom.ParadigmMasterConnectionString;
            this.NomenclatureBrandQuestionName = copyFrom.NomenclatureBrandQuestionName;
            this.ShowConflictNotificationMessages = copyFrom.ShowConflictNotificationMessages;
            this.PredictConflictNotificationMessages = copyFrom.PredictConflictNotificationMessages;
            this.m_bDisallowAcceptingConfigurationIfPricingIsInvalid = copyFrom.DisallowAcceptingConfigurationIfPricingIsInvalid;
            this.ApplyPreferencesBeforeCopyQuestions = copyFrom.ApplyPreferencesBeforeCopyQuestions;
            this.ConfiguratorTitleDisplayOptions = copyFrom.ConfiguratorTitleDisplayOptions;
            this.SetSpecialOrderCommentsOnLineItemChildLines = copyFrom.SetSpecialOrderCommentsOnLineItemChildLines;
            this.IncludeGrilleQAVisibilityFlag = copyFrom.IncludeGrilleQAVisibilityFlag;
            this.AllowDrawingPreviewGrilleType = copyFrom.AllowDrawingPreviewGrilleType;
            this.AllowDrawingPreviewGrillePattern = copyFrom.AllowDrawingPreviewGrillePattern;
            this.AllowDrawingPreviewGrillePatternQuestions = copyFrom.AllowDrawingPreviewGrillePatternQuestions;
            this.AllowDrawingPreviewWindowFacing = copyFrom.AllowDrawingPreviewWindowFacing;
            this.AllowDrawingPreviewDimensions = copyFrom.AllowDrawingPreviewDimensions;
            this.AllowDrawingPreviewMullType = copyFrom.AllowDrawingPreviewMullType;
            this.AllowDrawingPreviewMullValues = copyFrom.AllowDrawingPreviewMullValues;
            this.AllowDrawingPreviewMullOption = copyFrom.AllowDrawingPreviewMullOption;
            this.UseSimplifiedDefaultFocus = copyFrom.UseSimplifiedDefaultFocus;
            this.UseRaptorDB = copyFrom.UseRaptorDB;
            this.CacheNFRCDataToFileSystem = copyFrom.CacheNFRCDataToFileSystem;
            this.PromptUserAboutUnsavedChangesWhenCancellingConfiguration = copyFrom.PromptUserAboutUnsavedChangesWhenCancellingConfiguration;
            // Copied even though no file sets it, so a copy keeps whatever right a caller gave to
            // the source.
            this.CanViewQAScriptHistory = copyFrom.CanViewQAScriptHistory;
            this.ClearAnswersToBrand = copyFrom.ClearAnswersToBrand;
            this.ClearAnswersButtonText = copyFrom.ClearAnswersButtonText;
            this.AllowLooks = copyFrom.AllowLooks;
            this.GenerateBOMDuringLeadTimeCalculation = copyFrom.GenerateBOMDuringLeadTimeCalculation;
            // The copy points at the same XmlElement as the source, so editing that node changes
            // what both see. A later Initialize on either one assigns a new element to that
            // instance only.
            this.CustomXML = copyFrom.CustomXML;
            this.ClearAnswersButtonToolTip = copyFrom.ClearAnswersButtonToolTip;
            this.LimitNumberProductSearchResults = copyFrom.LimitNumberProductSearchResults;
            this.ProductSearchImageDisplayType = copyFrom.ProductSearchImageDisplayType;
            this.ProductSearchPriceName = copyFrom.ProductSearchPriceName;
            this.AllowCopyAndMull = copyFrom.AllowCopyAndMull;
            this.AutoBuildAssessmentConfiguration = copyFrom.AutoBuildAssessmentConfiguration;
            this.VisualizationText = copyFrom.VisualizationText;
            this.EnableAnswerImageHover = copyFrom.EnableAnswerImageHover;
            this.AnswerImageHoverDelay = copyFrom.AnswerImageHoverDelay;

            this.MullNewUnitRadioText = copyFrom.MullNewUnitRadioText;
            this.MullNewUnitRadioToolTip = copyFrom.MullNewUnitRadioToolTip;
            this.CopyAndMullGroupedUnitsRadioText = copyFrom.CopyAndMullGroupedUnitsRadioText;
            this.CopyAndMullGroupedUnitsRadioToolTip = copyFrom.CopyAndMullGroupedUnitsRadioToolTip;
            this.CopyAndMullSingleUnitRadioText = copyFrom.CopyAndMullSingleUnitRadioText;
            this.CopyAndMullSingleUnitRadioToolTip = copyFrom.CopyAndMullSingleUnitRadioToolTip;
            this.IntegralUnitsNote = copyFrom.IntegralUnitsNote;


            this.ApplyDefaultsQuestionName = copyFrom.ApplyDefaultsQuestionName;
            this.m_bEnableMarketingText = copyFrom.m_bEnableMarketingText;

            EnableGuidedProductSelection = copyFrom.EnableGuidedProductSelection;
            Enable3DParametricDrawings = copyFrom.Enable3DParametricDrawings;
            DefaultDrawingName = copyFrom.DefaultDrawingName;
            DefaultDrawingDisplayOrder = copyFrom.DefaultDrawingDisplayOrder;
            ResolveADPStockUnitMatching = copyFrom.ResolveADPStockUnitMatching;
            this.PKSetsStockUnitHash = copyFrom.PKSetsStockUnitHash;
            DisplayPKUpdateUnansweredErrors = copyFrom.DisplayPKUpdateUnansweredErrors;
            // The same instance as the source. Loading a layer into either instance changes both.
            this.SQLiteBufferSettings = copyFrom.SQLiteBufferSettings;
            DisableDefaultIcon = copyFrom.DisableDefaultIcon;
            DefaultIconLegendText = copyFrom.DefaultIconLegendText;
            DefaultIconTooltip = copyFrom.DefaultIconTooltip;
            DefaultInfolinkIconURL = copyFrom.DefaultInfolinkIconURL;
            DefaultInfolinkIconDrawLocation = copyFrom.DefaultInfolinkIconDrawLocation;

            UtilizeMD5DrawingHashCodes = copyFrom.UtilizeMD5DrawingHashCodes;
            SkipVerticalMullSyncOnSeriesChange = copyFrom.SkipVerticalMullSyncOnSeriesChange;
            ShowVisualizationDrawings = copyFrom.ShowVisualizationDrawings;
            EnableSelectiveAnswerImageHover = copyFrom.EnableSelectiveAnswerImageHover;
            StepAutoAdvance = copyFrom.StepAutoAdvance;
            ShowLockedProductSelections = copyFrom.ShowLockedProductSelections;
            UnlockSpecialOrderQuestionOnApprovedLine = copyFrom.UnlockSpecialOrderQuestionOnApprovedLine;
        }

        /// <summary>
        /// Copies the source, then adds a reference brand and overlays its settings. A brand ID
        /// already in the list is added again. The overlay is skipped when the source has no brand
        /// loaded (ID below 0); the ID is still stored and gets applied by the next
        /// LoadConfigurationFile.
        /// </summary>
        public void CopyAndAddReferenceBrand(ParadigmPlusAppConfig copyFrom, int referenceBrandID)
        {
            // Copy gives this instance its own reference list, so the Add below does not change
            // the source's list.
            Copy(copyFrom);
            if (m_oReferenceBrandIDs == null)
            {
                // Starts with room for two IDs. The list grows as more reference brands are added.
                m_oReferenceBrandIDs = new List<int>(2);
            }

            m_oReferenceBrandIDs.Add(referenceBrandID);
            // With a brand loaded, only the new reference brand is applied on top of the copied
            // values. When the source was built by LoadConfigurationFile, this gives the same
            // order a reload would: brand, earlier references, then this one.
            if (m_iLoadedBrandID >= 0)
            {
                // Passing no user XML keeps the rights copied from the source. This call also
                // makes the reference brand the loaded brand ID.
                Initialize(null, m_sSavedOverridePath, referenceBrandID);
            }
        }

        /// <summary>
        /// Rebuilds the settings for a brand. When a brand is already loaded, everything is first
        /// reset to the base and secondary files. Then the brand's files are applied, then each
        /// reference brand in the order it was added. Passing -1 leaves only the base settings.
        /// </summary>
        public void LoadConfigurationFile(int brandID)
        {
            // Skipped when no brand is loaded, because the current values are then already the
            // base settings and need no reset.
            if (m_iLoadedBrandID != -1)
            {
                // Defaults are restored before the base layers are read again, because Initialize
                // only overwrites attributes the files contain. Without the reset, values from the
                // previous brand would carry over to the new one wherever the new brand's files
                // are silent.
                this.ClearConfigSettings();
                this.Initialize(null, this.m_sSavedOverridePath, -1);
                this.Initialize(null, this.m_sSavedOverridePath, -1, true);
            }

            // Example: with a brand loaded and references [7, 9], LoadConfigurationFile(3) resets
            // to the base files, then applies brand 3, then 7, then 9, and LoadedBrandID ends as
            // 9.
            if (brandID != -1)
            {
                // Applies the brand's own files on top of the base. The brand ID is recorded even
                // if the brand has no folder or files, so reference brands are still applied
                // afterwards.
                Initialize(null, m_sSavedOverridePath, brandID);
            }

            // After a brand load the recorded ID is that brand, so reference brands are applied
            // only when a brand was given. With -1 the reset above leaves the ID at -1, and they
            // are skipped.
            if ((m_oReferenceBrandIDs != null) && (m_iLoadedBrandID >= 0))
            {
                // Each reference brand overwrites only the attributes its own files carry. Where
                // several set the same attribute, the one later in the list wins.
                foreach (int iRefBrandID in m_oReferenceBrandIDs)
                {
                    Initialize(null, m_sSavedOverridePath, iRefBrandID);
                }
            }
        }

        #region Properties

        /// <summary>
        /// Accepts any value, null included. It must be set before a brand ID above 0 is loaded,
        /// because Initialize calls Find on it.
        /// </summary>
        public BrandList Brands
        {
            get
            {
                return m_alBrandList;
            }
            set
            {
                m_alBrandList = value;
            }
        }
        /// <summary>
        /// -1 means no brand is loaded. Otherwise it holds the brand passed to the last Initialize
        /// call, which after reference brands are applied is the last reference brand.
        /// </summary>
        public int LoadedBrandID
        {
            get
            {
                return m_iLoadedBrandID;
            }
        }
        public int MaxWindowsetsForMullCheck { get; private set; }
        public string RetailProductCategoryQuestionName { get; private set; }
        public bool UseRetailProductCategory { get; private set; }

        public string ProductSelectionHeaderName { get; private set; }
        public bool TrackProductSelectionChangesForDec { get; private set; }
        /// <summary>
        /// Has a public setter and no file attribute, so only callers, the reset and Copy change
        /// it.
        /// </summary>
        public string CustomRenderBackgroundImage { get; set; }
        public bool UseExtendedMullDatabaseStructure
        {
            get
            {
                return m_bUseExtendedMullDatabaseStructure;
            }
        }
        public bool LogPKCacheLoadingErrors { get; private set; }
        public PKCacheLogLevels LogPKCacheUsage { get; private set; }
        public bool UseAnswerStringForTouchQuoteDisplay { get; private set; }
        public bool UsePKGeneratedLineID
        {
            get
            {
                return m_bUsePKGeneratedLineID;
            }
        }
        public String MullTypeQuestionName
        {
            get
            {
                return m_sMullTypeQuestionName;
            }
        }
        public String MullOptionQuestionName
        {
            get
            {
                return m_sMullOptionQuestionName;
            }
        }
        public String MullWidthQuestionName
        {
            get
            {
                return m_sMullWidthQuestionName;
            }
        }
        public String MullHeightQuestionName
        {
            get
            {
                return m_sMullHeightQuestionName;
            }
        }
        public String MullCustomWidthQuestionName
        {
            get
            {
                return m_sMullCustomWidthQuestionName;
            }
        }
        public String MullCustomHeightQuestionName
        {
            get
            {
                return m_sMullCustomHeightQuestionName;
            }
        }
        public String MullMirrorQuestionName
        {
            get
            {
                return m_sMullMirrorQuestionName;
            }
        }
        public bool HideWindowsetNumberOnSelectionForm
        {
            get
            {
                return m_bHideWindowsetNumberOnSelectionForm;
            }
        }
        public int AnswerImageSize
        {
            get
            {
                return m_iAnswerImageSize;
            }
        }
        /// <summary>
        /// Both step answer sizes are clamped to 16..256 by ProcessNode when read from a file. The
        /// private setters themselves do no checking, so values set elsewhere are not limited.
        /// </summary>
        public int StepAnswerImageSmallSize { get; private set; }
        public int StepAnswerImageSize { get; private set; }

		// Used to store step product image size
		private int _stepProductImageSize = DEFAULT_PRODUCT_TREE_IMAGE_SIZE;
		/// <summary>
		/// Values outside 16..256 reset to 135 and are not clamped.
		/// </summary>
		public int StepProductImageSize
		{
			get
			{
				// return value
				return _stepProductImageSize;
			}
			private set
			{
				// Validate image size
				if (value >= MIN_PRODUCT_TREE_IMAGE_SIZE && value <= MAX_PRODUCT_TREE_IMAGE_SIZE)
				{
					// If within bounds, set variable
					_stepProductImageSize = value;
				}
				else
				{
					// Otherwise, set default value
					_stepProductImageSize = DEFAULT_PRODUCT_TREE_IMAGE_SIZE;
				}
			}
		}

        public bool UseGraphicDec
        {
            get
            {
                return m_bUseGraphicDec;
            }
        }
        public bool UseGraphicDecQuestionTreeControl
        {
            get
            {
                return m_bUseGraphicDecQuestionTreeControl;
            }
        }
        public bool AutoAdvanceToAnyProperty { get; private set; }
        public string DefaultInfolinkIconURL { get; private set; }
        public InfolinkIconDrawLocation DefaultInfolinkIconDrawLocation { get; private set; }
        public bool DisplayUnansweredAnswer { get; private set; }
        public bool ApplyUnansweredInsteadOfDefaultAnswer { get; private set; }
        public bool TreeLayout
        {
            get
            {
                return m_TreeLayout;
            }
        }
        public bool DisableChangeButtonForBookedOrOrderedQuotes { get { return m_bDisableChangeButtonForBookedOrOrderedQuotes; } }

        public bool UseTokenFiltering { get { return m_bUseTokenFiltering; } }

        public bool ShowCommonMull { get { return bShowCommonMull; } }
        public string ConfiguratorViewWarningMessage { get { return m_sConfiguratorViewWarningMessage; } }

        public string CustomDimensionNameWidth { get { return m_sCustomDimensionNameWidth; } }
        public string CustomDimensionNameHeight { get { return m_sCustomDimensionNameHeight; } }
        public bool HideCommentRoomField { get { return m_HideCommentRoomField; } }

        /// <summary>
        /// ClearConfigSettings does not reset this, so a caller's value lasts across
        /// LoadConfigurationFile and is carried into copies.
        /// </summary>
        public string CommentDefaultValue
        {
            get
            {
                return m_sCommentDefaultValue;
            }

            set
            {
                m_sCommentDefaultValue = value;
            }
        }

        public string CommentRoomFieldTitle
        {
            get
            {
                return m_sCommentRoomFieldTitle;
            }

            set
            {
                m_sCommentRoomFieldTitle = value;
            }
        }

        /// <summary>
        /// Starts at 0 and has no file attribute, so only callers and Copy change it.
        /// </summary>
        public int CommentRoomFieldLength
        {
            get
            {
                return m_iCommentRoomFieldLength;
            }

            set
            {
                m_iCommentRoomFieldLength = value;
            }
        }

        public bool DisableChangeButton { get { return bDisableChangeButton; } }

        public bool EnablePricingComparison { get { return m_bEnablePricingComparison; } }

        public string CustomItemButtonName { get { return m_sCustomItemButtonName; } }

        public bool HideCustomItemButton { get; private set; }

        public bool MeasurementTypeMovedUp { get { return bMeasurementTypeMovedUp; } }

        public bool SetParentWindowsetOnLoad { get { return m_bSetParentWindowsetOnLoad; } }

        public bool RunSecondPassForMullingGroups { get { return m_bRunSecondPassForMullingGroups; } }

        /// <summary>
        /// Defaults to true. Turning it off needs an explicit false in a file, read with
        /// bool.Parse.
        /// </summary>
        public bool ForceDiffersForTouchQuote { get; private set; }

        public CalculateStartYsVersions CalculateStartYsVersion { get; private set; }

        public bool AddSideBySide { get; private set; }

        public string CommonMullName { get { return sCommonMullName; } }

        public string PostProcessAssembly { get { return sPostProcessAssembly; } }

        public string PostProcessClass { get { return sPostProcessClass; } }

        public string PostProcessAssemblyLocation { get { return sPostProcessAssemblyLocation; } }

        public bool SplitHMullsBasedOnVMulls { get { return bSplitHMullsBasedOnVMulls; } }

        public string CompanyNamespace { get { return sCompanyNameSpace; } }

        public bool CloneBeforeHashing { get; private set; }

        public bool SerializeDimensionAnswerList { get; private set; }

        [Obsolete("This setting is no longer used by the application and is not " +
            "supported, but cannot be removed since it might be referenced by customer-specific " +
            "PK scripts.")]
        public int FractionType { get { return iFractionType; } }

        public bool DisplayCurrentPKVersionInConfigurator { get; private set; }

        public bool EnableVectorDrawLib { get { return m_bEnableVectorDrawLib; } }

        [Obsolete("This setting is no longer used by the application and is not " +
            "supported, but cannot be removed since it might be referenced by customer-specific " +
            "PK scripts.")]
        public bool UOMConversionForDropDowns { get { return bUOMConversionForDropDowns; } }

        /// <summary>
        /// Assigning a list here does not touch m_bLoadedTipToTipDefaults. If the flag is already
        /// set, LoadTipToTipDefaults will not fill the new list, and renames then act only on
        /// whatever that list already holds.
        /// </summary>
        public TipToTipTypesWrapperList TipToTipTypesWrapper
        {
            get
            {
                return alTipToTipTypesWrapperList;
            }
            set
            {
                alTipToTipTypesWrapperList = value;
            }
        }

        /// <summary>
        /// The public setter is the only way to change this after construction. A reload keeps its
        /// value because ClearConfigSettings leaves it out.
        /// </summary>
        public bool LockMullType
        {
            get
            {
                return bLockMullType;
            }
            set
            {
                bLockMullType = value;
            }
        }

        public bool Trace
        {
            get
            {
                return bTrace;
            }
        }

        public TraceLevels TraceLevel
        {
            get
            {
                return eTraceLevel;
            }
        }

        public bool TraceShowCaller
        {
            get
            {
                return bTraceShowCaller;
            }
        }

        public bool TraceShowStack
        {
            get
            {
                return bTraceShowStack;
            }
        }

        public int SideBySideMaxHeight
        {
            get
            {
                return iSideBySideMaxHeight;
            }
        }

        [Obsolete("This setting is no longer used by the application and is not " +
            "supported, but cannot be removed since it might be referenced by customer-specific " +
            "PK scripts.")]
        public bool TipToTipChangeFrame { get { return bTipToTipChangeFrame; } }

        public bool LookAtWrapSeperatlyForBOM { get { return bLookAtWrapSeperatlyForBOM; } }

        [Obsolete("This setting is no longer used by the application and is not " +
            "supported, but cannot be removed since it might be referenced by customer-specific " +
            "PK scripts.")]
        public bool TestDataAccess { get { return bTestDataAccess; } }

        public bool RemoveSpacerCornerCut { get { return bRemoveSpacerCornerCut; } }

        public bool CloseEnds { get { return bCloseEnds; } }

        [Obsolete("This setting is no longer used by the application and is not " +
            "supported, but cannot be removed since it might be referenced by customer-specific " +
            "PK scripts.")]
        public bool DrawSolderPoints { get { return bDrawSolderPoints; } }

        public bool ConstructionLine { get { return bConstructionLine; } }

        public string BoxOrChannelTerm { get { return sBoxOrChannelTerm; } }

        [Obsolete("This setting is no longer used by the application and is not " +
            "supported, but cannot be removed since it might be referenced by customer-specific " +
            "PK scripts.")]
        public bool RemoteSaveDatabase { get { return bRemoteSaveDatabase; } }

        public bool AllowLocalChanges { get { return bAllowLocalChanges; } }

        public bool ExportPolylineAsLineArcs { get { return bExportPolylineAsLineArcs; } }

        public bool CanAddClusters { get { return bCanAddClusters; } }

        public bool CamingIDLayer { get { return bCamingIDLayer; } }

        public string DefaultSpaceGap { get { return sDefaultSpaceGap; } }

        public bool GlassGapFixed { get { return bGlassGapFixed; } }

        public float GlassGap { get { return fGlassGap; } }

        public float CamingDistanceFromBox { get { return fCamingDistanceFromBox; } }

        public bool ShowSpaceGap { get { return bShowSpaceGap; } }

        public bool UseUnderscore { get { return bUseUnderscore; } }

        public Color AlternateRowColor { get; private set; }
        public Color NonConfiguratorDrawingHighlightColor { get; private set; }
        public Color DrawingHighlightColor { get; private set; }
        /// <summary>
        /// A byte, which limits the file value to 0..255 through byte.Parse.
        /// </summary>
        public byte DrawingUnhighlightOpacity { get; private set; }
        public WindowFillOptions DrawingWindowFillOption { get; private set; }
        public Color DrawingWindowFillOuterColor { get; private set; }
        public Color DrawingWindowFillInnerColor { get; private set; }
        public Color DrawingBackgroundColor { get; private set; }
        public bool DrawingWindowFillWithHotColor { get; private set; }
        public Color DrawingLineColorInsteadOfWhite { get; private set; }

        public bool DrawMullWindowGroupsWhenProcessingWindowGroupings { get; private set; }

        public bool CalculatePKLimitationsOnceWhenConvertWindowGroup { get; private set; }

        public bool CheckPKLibrariesForPKCachingJIT { get; private set; }

        public bool AllNamesCapitalized { get { return bAllNamesCapitalized; } }

        public int RunStainedGlassOnlyUnit { get { return iRunStainedGlassOnlyUnit; } }

        [Obsolete("This setting is no longer used by the application and is not " +
            "supported, but cannot be removed since it might be referenced by customer-specific " +
            "PK scripts.")]
        public bool FullCodebaseErrors { get { return bFullCodebaseErrors; } }

        public bool RunStainedGlassOnly { get { return bRunStainedGlassOnly; } }

        public bool QtyVisible { get { return bQtyVisible; } }

        public bool RecalculateDiscounts { get { return bRecalculateDiscounts; } }

        public bool GeneratePerformanceCounters { get { return bGeneratePerformanceCounters; } }

        public bool ShowWrapForm { get { return bShowWrapForm; } }

        public bool TipToTip { get { return bTipToTip; } }

        public bool HideFactoryMull { get { return bHideFactoryMull; } }

        public bool HideMullsOnStackingScreen { get { return bHideMullsOnStackingScreen; } }

        public string SqlSeverConnectionString { get { return sSqlSeverConnectionString; } }

        public int InfoLinkPopUpHeight { get { return iInfoLinkPopUpHeight; } }

        public int InfoLinkPopUpWidth { get { return iInfoLinkPopUpWidth; } }

        public string InfoLinkDefaultToolTipMessage { get; private set; }

        public string InfoLinkDefaultToolTipMessageQuestion { get; private set; }

        public string InfoLinkDefaultToolTipMessageQuestionGroup { get; private set; }

        public string BraberenConnectionString { get { return sBraberenConnectionString; } }

        /// <summary>
        /// Obsolete with the error flag, so any code that reads this fails to compile. The getter
        /// returns the same string as BraberenConnectionString.
        /// </summary>
        [Obsolete("Use the BraberenConnectionString, as the Braberen database contains the " +
            "Calnovio data", true)]
        public string SchedulerConnectionString { get { return sBraberenConnectionString; } }

        [Obsolete("Use the BraberenConnectionString, as the Braberen database contains the " +
            "Calnovio data", true)]
        public string ItemMasterConnectionString { get { return sBraberenConnectionString; } }

        [Obsolete("Use the BraberenConnectionString, as the Braberen database contains the " +
            "Calnovio data", true)]
        public string FENMEROConnectionString { get { return sBraberenConnectionString; } }

        public int CommandTimeOut { get { return m_iCommandTimeOut; } }

        public bool ShowAlignedWithMull { get { return bShowAlignedWithMull; } }

        public string AlignedWithMullName { get { return sAlignedWithMullName; } }

        [Obsolete("This setting is no longer used by the application and is not " +
            "supported, but cannot be removed since it might be referenced by customer-specific " +
            "PK scripts.")]
        public bool ShowHorizontalFactoryMull { get { return bShowHorizontalFactoryMull; } }

        [Obsolete("This setting is no longer used by the application and is not " +
            "supported, but cannot be removed since it might be referenced by customer-specific " +
            "PK scripts.")]
        public string WrapButtonName { get { return sWrapButtonName; } }

        public string MullGroupDisplayText { get; private set; }

        public bool AlwaysMaximizeConfigurator { get; private set; }

        public bool AlwaysUseUXConfigurator { get; private set; }

        public bool AlwaysUseStepConfigurator { get; private set; }

        public int PKSQLTimeoutDuration { get; private set; }

        public int NumberHighLimit { get { return iNumberHighLimit; } }

        public string LogoName { get { return sLogoName; } }

        public string BannerName { get { return sBannerName; } }

        public bool CalculateCost { get { return bCalculateCost; } }

        public string CalculateCostAssembly { get { return sCalculateCostAssembly; } }

        public string CalculateCostClass { get { return sCalculateCostClass; } }

        public bool UseMultiLevelBom { get { return bUseMultiLevelBom; } }

        public bool SwapFlankersOnFacingChange { get { return m_SwapFlankersOnFacingChange; } }

        public bool ShowSpecialOrderUnit { get { return bShowSpecialOrderUnit; } }

        public bool ShowFieldMull { get { return bShowFieldMull; } }

        public bool AllowGrilleBarTruncation { get { return bAllowGrilleBarTruncation; } }

        public bool StainedGlassConfigurator { get { return bStainedGlassConfigurator; } }

        public bool ViewBOM { get { return bViewBOM; } }

        public bool ImportUnit { get { return bImportUnit; } }

        public string ApplicationName { get { return sApplicationName; } }

        public string FactoryMullName { get { return sFactoryMullName; } }

        public string FieldMullName { get; private set; }

        public bool ExpandProductTree { get { return bExpandProductTree; } }

        public bool AllowResizingOfStackedUnits { get { return m_AllowResizingOfStackedUnits; } }

        public string SizingQuestionName { get; private set; }

        public string SizingGrowAsNeededAnswerName { get; private set; }

        public string SizingKeepSizeAnswerName { get; private set; }

        public bool ShowMoreButton { get { return bShowMoreButton; } }

        /// <summary>
        /// Like LockMullType, this keeps a caller's value across reloads because the reset does not
        /// touch it.
        /// </summary>
        public bool CalculateDPRatings
        {
            get
            {
                return bCalculateDPRatings;
            }
            set
            {
                bCalculateDPRatings = value;
            }
        }

        /// <summary>
        /// Public setter, but a LoadConfigurationFile call made while a brand is loaded resets it
        /// to true before the files are read again. A caller's value is therefore lost on that kind
        /// of reload.
        /// </summary>
        public bool GenerateNewDescriptionForSpecialOrderUpdates
        {
            get
            {
                return m_bGenerateNewDescriptionForSpecialOrderUpdates;
            }
            set
            {
                m_bGenerateNewDescriptionForSpecialOrderUpdates = value;
            }
        }

        public bool UseProductGroupDates
        {
            get
            {
                return m_UseProductGroupDates;
            }
            set
            {
                m_UseProductGroupDates = value;
            }
        }

        public bool AllowRotationInRenderControl
        {
            get
            {
                return m_bAllowRotationInRenderControl;
            }
            set
            {
                m_bAllowRotationInRenderControl = value;
            }
        }

        public bool ViewSizingCalculations
        {
            get
            {
                return m_ViewSizingCalculations;
            }
            set
            {
                m_ViewSizingCalculations = value;
            }
        }

        public bool MatchIDsWhenSynchingLineItems
        {
            get
            {
                return m_bMatchIDsWhenSynchingLineItems;
            }
            set
            {
                m_bMatchIDsWhenSynchingLineItems = value;
            }
        }

        /// <summary>
        /// Obsolete with no message and no error flag, so using it only produces a compiler
        /// warning. The attribute of the same name is still read.
        /// </summary>
        [Obsolete]
        public string PriceBreakdownReport
        {
            get
            {
                return m_sPriceBreakdownReport;
            }
            set
            {
                m_sPriceBreakdownReport = value;
            }
        }

        public bool PKSetsSpecialOrderPrice
        {
            get
            {
                return m_bPKSetsSpecialOrderPrice;
            }
        }

        public bool PKSetsDealerShippingCharge
        {
            get
            {
                return m_bPKSetsDealerShippingCharge;
            }
        }

        public bool PKSetsDealerHandlingCharge
        {
            get
            {
                return m_bPKSetsDealerHandlingCharge;
            }
        }

        public bool PKSetsDealerMiscCharge
        {
            get
            {
                return m_bPKSetsDealerMiscCharge;
            }
        }

        public bool EnableSizeLimitationsPrediction { get; private set; }

        public bool EnableTranslator
        {
            get
            {
                return m_bEnableTranslator;
            }
        }

        public Boolean LoadAllBrandsIntoProductTree { get; private set; }

        public String ProductSelectionBrandQuestionName { get; private set; }

        public string ProductSearchOrSelectionQuestionName { get; private set; }

        public string SelectByBrandAnswerName { get; private set; }

        public string SelectByBrandAnswerImageFile { get; private set; }

        public int MaxNomenclatureSearchResults { get; private set; }

        public string ProductSearchSectionName { get; private set; }

        public bool SkipDescriptionsForBackgroundPricing { get; private set; }

        public bool SkipUnitConfigForBackgroundPricing { get; private set; }

        public bool SkipSaveDrawingsForBackgroundPricing { get; private set; }

        public bool SkipExtraDataXMLForBackgroundPricing { get; private set; }

        public bool SkipLimitationsForBackgroundPricing { get; private set; }

        public Boolean EachBrandUsesSeparateNodeInProductTree { get; private set; }

        public Boolean DisplayImagesForProductTreeNodes { get; private set; }

        public Boolean SelectNumberWideFromProductTreeImages { get; private set; }

        public Boolean FilterQuickCodesByBrand { get; private set; }

        public Boolean FilterQuickCodesByProductTree { get; private set; }

        public DecDefaultViewDataOptions DecDefaultViewDataOption
        {
            get
            {
                return m_eDecDefaultViewDataOption;
            }
        }
        public bool ShowPartsButton
        {
            get
            {
                return m_ShowPartsButton;
            }
        }

        /// <summary>
        /// Always returns true. The Obsolete error flag makes any use of it fail to compile.
        /// </summary>
        [Obsolete("All systems with Calnovio use Schema 3", true)]
        public bool UseFENMEROSchema { get { return true; } }

        public bool KeepSpecialOrderEstimates
        {
            get
            {
                return m_bKeepSpecialOrderEstimates;
            }
        }

        /// <summary>
        /// The reset reads USERPROFILE again, so a value set here is replaced whenever
        /// ClearConfigSettings runs.
        /// </summary>
        public string TerminalServerDatabaseDirectory
        {
            get
            {
                return m_sTerminalServerDatabaseDirectory;
            }
            set
            {
                m_sTerminalServerDatabaseDirectory = value;
            }
        }

        public bool UseSharedAppFolderForTerminalServices
        {
            get
            {
                return bUseSharedAppFolderForTerminalServices;
            }
            set
            {
                bUseSharedAppFolderForTerminalServices = value;
            }
        }

        /// <summary>
        /// Public auto-properties with no file attribute. A reset puts them back to None and -1.
        /// </summary>
        public SharedDatabasesForTerminalServices SharedDatabasesForTerminalServices { get; set; }
        public int TerminalServicesSharedPKDatabaseMinimumPKVersion{ get; set; }

        public bool AllowSpecialOrderLineBOMEdit
        {
            get
            {
                return m_bAllowSpecialOrderLineBOMEdit;
            }
        }

        public bool AlwaysShowRODimensions
        {
            get
            {
                return m_bAlwaysShowRODimensions;
            }
        }

        public bool HideSpecialOrderOnLimitationsForm
        {
            get
            {
                return m_bHideSpecialOrderOnLimitationsForm;
            }
        }

        public bool LetPKSetCommentRoomField
        {
            get
            {
                return m_bLetPKSetCommentRoomField;
            }
        }

        /// <summary>
        /// Replaced by a new list on each reset and in Copy. The PKCacheExclusion and
        /// PKCacheExclusionList attributes change it in place, in the order they are met.
        /// </summary>
        public List<PKDLLTypes> PKCacheExclusion { get; private set; }

        public bool NGENCompliantPKLoading { get; private set; }

        public string BetweenGlassGrilleName { get { return m_sBetweenGlassGrilleName; } }

        public string InteriorGrilleName { get { return m_sInteriorGrilleName; } }

        public string ExteriorGrilleName { get { return m_sExteriorGrilleName; } }

        public bool GrillesOnGlassSubunits { get; private set; }
        public bool WindowGrilleAppsAndGrillePatternsContainGenericObjects { get; private set; }
        public bool ApplyGlobalChangesToInvisibleQandA { get; private set; }
        public bool SameSeriesChangeOK { get { return m_bSameSeriesChangeOK; } }

        public bool UnlockVertMullsWhenStacked
        {
            get
            {
                return m_bUnlockVertMullsWhenStacked;
            }
            set
            {
                m_bUnlockVertMullsWhenStacked = value;
            }
        }

        public bool StopTypesOverrideSpecialOrder
        {
            get
            {
                return m_bStopTypesOverrideSpecialOrder;
            }
            set
            {
                m_bStopTypesOverrideSpecialOrder = value;
            }
        }

        public bool SkipExtraFieldsOnParentLine
        {
            get
            {
                return m_bSkipExtraFieldsOnParentLine;
            }
            set
            {
                m_bSkipExtraFieldsOnParentLine = value;
            }
        }

        public bool ApplyPrefsToLostAnswersOnUpdate
        {
            get
            {
                return m_bApplyPrefsToLostAnswersOnUpdate;
            }
            set
            {
                m_bApplyPrefsToLostAnswersOnUpdate = value;
            }
        }

        public bool DoNotSyncMWGsWithMullsAndWithoutMulls
        {
            get
            {
                return m_bDoNotSyncMWGsWithMullsAndWithoutMulls;
            }
            set
            {
                m_bDoNotSyncMWGsWithMullsAndWithoutMulls = value;
            }
        }

        /// <summary>
        /// Always reads false and discards any assigned value. The error flag makes any use fail to
        /// compile.
        /// </summary>
        [Obsolete("Replaced by the EnableDataAccessCache feature", true)]
        public bool CacheAttributesToFileSystem { get { return false; } set { } }

        [Obsolete("Replaced by the EnableDataAccessCache feature", true)]
        public bool CacheAttributesToMemory { get { return false; } set { } }

        public bool EnableDataAccessCache { get; private set; }

        public bool ShowWindowGroupDimensions
        {
            get
            {
                return m_bShowWindowGroupDimensions;
            }
            set
            {
                m_bShowWindowGroupDimensions = value;
            }
        }

        public bool AllowAddForKeepSizeWG { get; private set; }

        public bool AllowCustomSpecialOrderDrawings
        {
            get
            {
                return m_bAllowCustomSpecialOrderDrawings;
            }
            set
            {
                m_bAllowCustomSpecialOrderDrawings = value;
            }
        }

        public bool HideStackingRules
        {
            get
            {
                return m_bHideStackingRules;
            }
            set
            {
                m_bHideStackingRules = value;
            }
        }

        public bool HideImportExportButton
        {
            get
            {
                return m_bHideImportExportButton;
            }
            set
            {
                m_bHideImportExportButton = value;
            }
        }

        public bool CompressTreeOnCustomItems
        {
            get
            {
                return m_bCompressTreeOnCustomItems;
            }
            set
            {
                m_bCompressTreeOnCustomItems = value;
            }
        }
        public bool EmptyWindowGroupsAreCustomProcess
        {
            get
            {
                return m_bEmptyWindowGroupsAreCustomProcess;
            }
            set
            {
                m_bEmptyWindowGroupsAreCustomProcess = value;
            }
        }
        public string EditEmptyLineError
        {
            get
            {
                return m_sEditEmptyLineError;
            }
            set
            {
                m_sEditEmptyLineError = value;
            }
        }
        public string PKCustomSetupChargeName
        {
            get
            {
                return m_sPKCustomSetupChargeName;
            }
            set
            {
                m_sPKCustomSetupChargeName = value;
            }
        }

        public bool AllowSyncingByCallSize { get; private set; }

        /// <summary>
        /// Comparing before assigning gives the same result as assigning directly: the field ends
        /// up equal to value either way. The same pattern appears in the next few setters.
        /// </summary>
        public bool AlternateValuesEnabled
        {
            get
            {
                return m_bAlternateValuesEnabled;
            }

            set
            {
                if (m_bAlternateValuesEnabled != value)
                {
                    m_bAlternateValuesEnabled = value;
                }
            }
        }

        public string AlternateUOM
        {
            get
            {
                return m_sAlternateUOM;
            }

            set
            {
                if (m_sAlternateUOM != value)
                {
                    m_sAlternateUOM = value;
                }
            }
        }

        public bool ShowAlternateUOMAsFractional
        {
            get
            {
                return m_bShowAlternateUOMAsFractional;
            }

            set
            {
                if (m_bShowAlternateUOMAsFractional != value)
                {
                    m_bShowAlternateUOMAsFractional = value;
                }
            }
        }

        /// <summary>
        /// Uses plain float inequality. NaN never equals itself, so assigning NaN always stores it.
        /// </summary>
        public float AlternateUOMFractionalTolerance
        {
            get
            {
                return m_fAlternateUOMFractionalTolerance;
            }

            set
            {
                if (m_fAlternateUOMFractionalTolerance != value)
                {
                    m_fAlternateUOMFractionalTolerance = value;
                }
            }
        }

        /// <summary>
        /// Equals on an enum compares the underlying values, so this behaves like the != checks in
        /// the setters above.
        /// </summary>
        public NoUnAnsweredIndications NoUnAnsweredIndication
        {
            get
            {
                return m_eNoUnAnsweredIndication;
            }
            set
            {
                if (!m_eNoUnAnsweredIndication.Equals(value))
                {
                    m_eNoUnAnsweredIndication = value;
                }
            }
        }

        public bool DisableSpecialOrderCheckboxOnOrder
        {
            get
            {
                return m_bDisableSpecialOrderCheckboxOnOrder;
            }
        }

        public string AllowedCharactersRegEx { get { return m_sAllowedCharactersRegEx; } }

        public bool GrillePatternBackgroundIndication { get; private set; }

        public bool SkipPricingBeforeGenerateBOM { get; private set; }

        public bool SkipFinalizationPKScriptsAfterGenerateBOM { get; private set; }

        public bool UsePerformanceTabInGraphicDEC { get; private set; }

        public bool UsePreferencesTab { get; private set; }

        public bool SpecialOrderStatusIDSetByPK { get { return m_bSpecialOrderStatusIDSetByPK; } }

        /// <summary>
        /// The setter is protected, so derived types can change this flag. ProcessNode sets it from
        /// EnableGrilleCopyMirror with bool.Parse.
        /// </summary>
        public bool EnableGrilleCopyMirror
        {
            get
            {
                return m_bEnableGrilleCopyMirror;
            }
            protected set
            {
                if (m_bEnableGrilleCopyMirror != value)
                {
                    m_bEnableGrilleCopyMirror = value;
                }
            }
        }

        public int LimitNumberProductSearchResults { get; private set; }
        public ProductSearchImageDisplayTypes ProductSearchImageDisplayType { get; private set; }
        public string ProductSearchPriceName { get; private set; }
        public bool UseDisplayNameForGrillePatternQuestionChanges { get; private set; }
        /// <summary>
        /// Reads true only when graphic DEC is enabled as well, whatever the stored flag says.
        /// </summary>
        public bool CombineAllDimensionsWithQuestions
        {
            get
            {
                return m_bCombineAllDimensionsWithQuestions && UseGraphicDec;
            }

            private set
            {
                m_bCombineAllDimensionsWithQuestions = value;
            }
        }
        public bool UseGrayBackgroundForLockedFields { get; private set; }
        /// <summary>
        /// PreserveMinorLineNumbers and AllowMultiwideInRoomConfigurator have public setters as
        /// well as file attributes. A reload can overwrite a caller's value whenever a loaded file
        /// carries the attribute, and a reset puts them back to false.
        /// </summary>
        public bool PreserveMinorLineNumbers { get; set; }
        public bool AllowMultiwideInRoomConfigurator { get; set; }
        /// <summary>
        /// Reads true only when graphic DEC is enabled as well, whatever the stored flag says.
        /// </summary>
        public bool ShowWrappingQuestionsWithAllUnits
        {
            get
            {
                return m_bShowWrappingQuestionsWithAllUnits && UseGraphicDec;
            }

            set
            {
                m_bShowWrappingQuestionsWithAllUnits = value;
            }
        }
        public GraphicDecDefaultTabOptions DefaultTab { get; private set; }
        public bool ShowCustomerPricing { get; private set; }
        public string CustomerPricingTabName { get; private set; }

        public string CustomerPricingLabelText
        {
            get
            {
                return m_sCustomerPricingLabelText;
            }

            // Trims the text and makes sure it ends with a colon. For example, " Price " becomes
            // "Price:" and "Price:" stays as it is. Null or empty text is stored as empty, with no
            // colon.
            private set
            {
                if (!string.IsNullOrEmpty(value))
                {
                    string sLabelText = value.Trim();
                    if (!sLabelText.EndsWith(":", StringComparison.CurrentCulture))
                    {
                        sLabelText = sLabelText +
                            ":";
                    }
                    m_sCustomerPricingLabelText = sLabelText;
                }
                else
                {
                    m_sCustomerPricingLabelText = string.Empty;
                }
            }
        }

        /// <summary>
        /// Read with the invariant culture from CustomerPricingMinValue. It starts at 0, and
        /// nothing here checks it against the max value.
        /// </summary>
        public float CustomerPricingMinValue { get; private set; }

        public float CustomerPricingMaxValue { get; private set; }

        public string InvalidCustomerPriceMessage { get; private set; }

        public string InvalidCustomerPriceMessageForAnswers
        {
            get
            {
                return m_sInvalidCustomerPriceMessageForAnswers;
            }
            private set
            {
                m_sInvalidCustomerPriceMessageForAnswers = value;
            }
        }

        public string LoadingCustomerPriceMessageForAnswers
        {
            get
            {
                return m_sLoadingCustomerPriceMessageForAnswers;
            }
            private set
            {
                m_sLoadingCustomerPriceMessageForAnswers = value;
            }
        }

        public bool ShowCustomerPriceDifferenceOnAnswers { get; private set; }

        /// <summary>
        /// A public setter plus a file attribute. The attribute is read with TryParse into a local,
        /// so bad text keeps the earlier value, and a reset sets it back to false.
        /// </summary>
        public bool TimeBusinessLogicOnlyForPerformanceData { get; set; }

        /// <summary>
        /// A public setter plus a file attribute read with bool.Parse. Bad text ends the load, and
        /// a reset sets it back to true.
        /// </summary>
        public bool CanFinishAndNewWhenEditingLine { get; set; }

        public string PartsAnswerImageDisplayName { get; private set; }

        public bool HideMullUnit
        {
            get
            {
                return m_bHideMullUnitButton;
            }
            set
            {
                m_bHideMullUnitButton = value;
            }
        }

        public string FlankerCallWidthDimensionDisplayName
        {
            get
            {
                return m_sFlankerCallWidthDimensionDisplayName;
            }
        }

        public string InteriorCallWidthDimensionDisplayName
        {
            get
            {
                return m_sInteriorCallWidthDimensionDisplayName;
            }
        }

        public bool UtilizeMD5DrawingHashCodes { get; private set; }

        public string ParadigmMasterConnectionString { get; private set; }

        public bool CallSizeGridAvailable
        {
            get
            {
                return m_bCallSizeGridAvailable;
            }
        }

        public bool DisallowAcceptingConfigurationIfPricingIsInvalid
        {
            get
            {
                return m_bDisallowAcceptingConfigurationIfPricingIsInvalid;
            }

            set
            {
                m_bDisallowAcceptingConfigurationIfPricingIsInvalid = value;
            }
        }

        public bool ShowPromotionalCustomerPricing { get; private set; }

        public CallSizeGridEgressIndicatorLocations CallSizeGridEgressIndicatorLocation
        {
            get
            {
                return m_eCallSizeGridEgressIndicatorLocation;
            }
        }

        public bool ResolveADPStockUnitMatching { get; private set; }
        public bool PKSetsStockUnitHash { get; private set; }
        public bool DisplayPKUpdateUnansweredErrors { get; private set; }
        public string NomenclatureBrandQuestionName { get; private set; }
        public bool ShowConflictNotificationMessages { get; private set; }
        public bool PredictConflictNotificationMessages { get; private set; }
        public bool ApplyPreferencesBeforeCopyQuestions { get; private set; }
        public bool AllowDrawingPreviewGrilleType { get; private set; }
        public bool AllowDrawingPreviewGrillePattern { get; private set; }
        public bool AllowDrawingPreviewGrillePatternQuestions { get; private set; }
        public bool AllowDrawingPreviewWindowFacing { get; private set; }
        public bool AllowDrawingPreviewDimensions { get; private set; }
        public bool AllowDrawingPreviewMullType { get; private set; }
        public bool AllowDrawingPreviewMullValues { get; private set; }
        public bool AllowDrawingPreviewMullOption { get; private set; }
        public TitleDisplayOptions ConfiguratorTitleDisplayOptions { get; private set; }
        public bool SetSpecialOrderCommentsOnLineItemChildLines { get; private set; }
        public bool PromptUserAboutUnsavedChangesWhenCancellingConfiguration { get; private set; }
        public bool IncludeGrilleQAVisibilityFlag { get; private set; }

        /// <summary>
        /// Each reset replaces it with a new instance, and Copy shares it with the copy. The
        /// SQLiteBufferSettings attribute loads into whichever instance is current when the layer
        /// is read.
        /// </summary>
        public SQLiteBufferSettings SQLiteBufferSettings { get; private set; }
        public string DataAccessCacheTimeToLiveSetting { get; private set; }

        public bool SkipVerticalMullSyncOnSeriesChange { get; private set; }
        public bool UseSimplifiedDefaultFocus { get; private set; }
        public bool UseRaptorDB { get; private set; }
        public bool CacheNFRCDataToFileSystem { get; private set; }
        public bool CanViewQAScriptHistory { get; set; }
        public bool ClearAnswersToBrand { get; private set; }
        public string ClearAnswersButtonText { get; private set; }
        public bool AllowLooks { get; private set; }
        public string ClearAnswersButtonToolTip { get; private set; }
        public bool GenerateBOMDuringLeadTimeCalculation { get; private set; }
        /// <summary>
        /// Assigned on every loaded layer from a CustomXML child of the root element, taking the
        /// localized file's section when it has one. It is null when neither file has one. The
        /// element keeps its owner document alive as long as it is held here.
        /// </summary>
        public XmlElement CustomXML { get; private set; }

        public string MullNewUnitRadioText { get; private set; }
        public string MullNewUnitRadioToolTip { get; private set; }
        public string CopyAndMullGroupedUnitsRadioText { get; private set; }
        public string CopyAndMullGroupedUnitsRadioToolTip { get; private set; }
        public string CopyAndMullSingleUnitRadioText { get; private set; }
        public string CopyAndMullSingleUnitRadioToolTip { get; private set; }
        public string IntegralUnitsNote { get; private set; }
        /// <summary>
        /// The initializer matches the reset value. The public AlternateUOM setter and the file
        /// attribute can both replace it.
        /// </summary>
        private string m_sAlternateUOM = string.Empty;
        /// <summary>
        /// Equal to 0.015625, the same value that ClearConfigSettings assigns.
        /// </summary>
        private float m_fAlternateUOMFractionalTolerance = 1 / 64f;

        /// <summary>
        /// Set directly, bypassing the setter. The text already ends in a colon, so it matches what
        /// the setter would have stored.
        /// </summary>
        private string m_sCustomerPricingLabelText = "Customer Price:";

        private string m_sFlankerCallWidthDimensionDisplayName = "Flanker Width Call Size";

        private string m_sInteriorCallWidthDimensionDisplayName = "Interior Width Call Size";

        private CallSizeGridEgressIndicatorLocations m_eCallSizeGridEgressIndicatorLocation =
            CallSizeGridEgressIndicatorLocations.LowerLeft;

        /// <summary>
        /// Values outside 16..256 reset to 135 and are not clamped. For example, 300 becomes 135,
        /// 16 stays 16.
        /// </summary>
        public int ProductTreeImageSize
        {
            get
            {
                return m_iProductTreeImageSize;
            }
            private set
            {
                if (value >= MIN_PRODUCT_TREE_IMAGE_SIZE && value <= MAX_PRODUCT_TREE_IMAGE_SIZE)
                {
                    m_iProductTreeImageSize = value;
                }
                else
                {
                    m_iProductTreeImageSize = DEFAULT_PRODUCT_TREE_IMAGE_SIZE;
                }
            }
        }

        public bool SaveStockUnitHashCode { get; private set; }

        public bool EnableMarketingText
        {
            get
            {
                return m_bEnableMarketingText;
            }
        }

        public string VisualizationText { get; private set; }
        public bool AllowCopyAndMull { get; private set; }
        public bool ShowVisualizationDrawings { get; private set; }
        public bool EnableAnswerImageHover { get; private set; }
        /// <summary>
        /// Only integers of 0 or more are taken from a file. A caller cannot set it, because the
        /// setter is private.
        /// </summary>
        public int AnswerImageHoverDelay { get; private set; }

        /// <summary>
        /// Public setter, and also set from ApplyDefaultsQuestionName, which stores any text as
        /// given.
        /// </summary>
        public string ApplyDefaultsQuestionName { get; set; }

        public bool EnableGuidedProductSelection { get; private set; }
        public bool Enable3DParametricDrawings { get; private set; }

        public string DefaultDrawingName { get; private set; }
        public int DefaultDrawingDisplayOrder { get; private set; }


        /// <summary>
        /// DefaultIconLegendText and DefaultIconTooltip are public and are also set from attributes
        /// of the same names, so a reload can replace a caller's value.
        /// </summary>
        public string DefaultIconLegendText { get; set; }
        public string DefaultIconTooltip { get; set; }
        public bool DisableDefaultIcon { get; private set; }

        public bool EnableSelectiveAnswerImageHover { get; private set; }

        public bool StepAutoAdvance { get; private set; }

        public bool UnlockSpecialOrderQuestionOnApprovedLine { get; private set; }
        public bool ShowLockedProductSelections { get; private set; }
        #endregion

        #region Methods

        private void Initialize(string sUserXML, string sOverridePath, int brandID)
        {
            // The primary pass. It reads "*.config.enc" files and, outside brand folders, merges
            // the plain configuratorIP files.
            Initialize(sUserXML, sOverridePath, brandID, false);
        }

        /// <summary>
        /// Loads one layer of settings and overlays it on the current values. Each attribute that
        /// is found overwrites its field, and anything the file leaves out keeps the value it
        /// already had. That is why the order of calls matters: the base file comes first, then the
        /// secondary file, then the brand, then each reference brand, and whatever is applied last
        /// wins. The brand passed in is recorded as the loaded brand before any file is looked for,
        /// so a call with -1 marks the object as having no brand loaded, even when no file turns
        /// up.
        /// </summary>
        private void Initialize(string sUserXML, string sOverridePath, int brandID, Boolean LoadSecondaryConfig)
        {
            // This is recorded even when no file is found. LoadConfigurationFile and
            // CopyAndAddReferenceBrand test this value to decide whether reference brands are
            // applied. Initialize calls made with -1 leave it at -1, so reference brands are then
            // skipped.
            m_iLoadedBrandID = brandID;

            // Set to empty just below, and replaced only when a folder with the files it needs is
            // found.
            String sFileContents = null;

            // Assumed true, and cleared by each branch that finds no usable files. It alone
            // decides whether any XML is parsed for this layer.
            bool bFoundConfigFile = true;

            // The secondary pass reads "*.config2.enc" in place of "*.config.enc". With the
            // asterisk removed, the pattern becomes the suffix used to order the split files. For
            // example, "*.config2.enc" becomes ".config2.enc".
            String sFileNameFilter = LoadSecondaryConfig ? "*.config2.enc" : "*.config.enc";

            // Stays null only when no branch opens a folder. The localized lookup further down is
            // skipped in that case.
            DirectoryInfo dirInfo = null;

            Encryption oEncrypt = new Encryption();

            sFileContents = string.Empty;

            // Tracks whether a folder route has been committed to. While it is false, the folder
            // beside the assembly is searched.
            bool bFoundFile = false;

            // Any brand ID of 0 or more takes the brand folder route. Once that route is taken,
            // bFoundFile is set, so a brand whose folder or files are missing never falls back to
            // the folder beside the assembly. It simply gets no settings from this layer.
            if (brandID > -1)
            {
                bFoundFile = true;

                if (String.IsNullOrEmpty(sOverridePath))
                {
                    // An empty override path falls back to the folder of the assembly that
                    // contains this type, taken from its Location.
                    sOverridePath = System.IO.Path.GetDirectoryName(
                        typeof(ParadigmPlusAppConfig).Assembly.Location);
                }
                else
                {
                    // Trimmed so that stray spaces in the stored path do not become part of the
                    // combined folder name.
                    sOverridePath = sOverridePath.Trim();
                }

                //'Add the sub path for master brand or brand specific config files
                if (brandID == 0)
                {
                    // A leading backslash is stripped because Path.Combine discards the first path
                    // when the second one is rooted. Without the strip, "\X" would resolve to the
                    // drive root and not to a subfolder of the override path.
                    sOverridePath = System.IO.Path.Combine(sOverridePath,
                        ApplicationConstants.m_cMainPK.StartsWith("\\", StringComparison.InvariantCulture) ?
                            ApplicationConstants.m_cMainPK.Substring(1) :
                            ApplicationConstants.m_cMainPK);
                }
                else
                {
                    // If the brand is not in Brands, the path stays at the base folder. That
                    // folder's encrypted files are then read as if they belonged to the brand.
                    // Brands must be set before any brand ID other than 0 is loaded; otherwise
                    // Find is called on a null list.
                    Brand currBrand = this.Brands.Find(brandID);
                    if (currBrand != null)
                    {
                        sOverridePath = System.IO.Path.Combine(sOverridePath,
                            currBrand.BackendName);
                    }
                }

                //'Load the brand specific config file
                if (System.IO.Directory.Exists(sOverridePath))
                {
                    sOverridePath = sOverridePath.Trim();
                    // The trailing separator is added so that DirectoryInfo refers to the folder
                    // itself. The same folder is later handed to GetLocalizedConfiguration.
                    if (sOverridePath.EndsWith("\\", StringComparison.InvariantCulture) == false)
                    {
                        sOverridePath = sOverridePath + "\\";
                    }

                    // GetFiles below searches only this folder, not its subfolders, so split files
                    // placed deeper are not found.
                    dirInfo = new DirectoryInfo(sOverridePath);

                    FileInfo[] oPossibleEncFiles = dirInfo.GetFiles(sFileNameFilter);
                    // Only encrypted files are needed in a brand folder. Unlike the override and
                    // default folders, no "*.config" file is required here, and no file of that
                    // kind is merged in.
                    if (oPossibleEncFiles.Length > 0)
                    {
                        // The matching split files are put in order and decrypted together. On the
                        // secondary pass, the suffix passed is ".config2.enc".
                        sFileContents = oEncrypt.Decrypt(GetOrderedEncryptConfigFiles(oPossibleEncFiles, sFileNameFilter.Replace("*", "")));
                    }
                    else
                    {
                        // For example, a brand folder that holds only plain files gets nothing
                        // from this layer. The result is the same as for a brand with no folder at
                        // all.
                        bFoundConfigFile = false;
                    }
                }
                else
                {
                    // The brand folder does not exist. Nothing is parsed for this layer, and the
                    // recorded brand ID stays as set above.
                    bFoundConfigFile = false;
                }
            }
            else if (!String.IsNullOrEmpty(sOverridePath) && (sOverridePath.Trim().Length > 0))
            {
                //'Load the override config file

                sOverridePath = sOverridePath.Trim();

                // The trailing backslash is added before the DirectoryInfo is built, as in the
                // brand branch.
                if (sOverridePath.EndsWith("\\", StringComparison.InvariantCulture) == false)
                {
                    sOverridePath = sOverridePath + "\\";
                }

                dirInfo = new DirectoryInfo(sOverridePath);

                FileInfo[] oPossibleEncFiles = dirInfo.GetFiles(sFileNameFilter);
                // The presence check looks only at the ".config" extension. The configuratorIP
                // prefix comes into play later, when the files are ordered.
                FileInfo[] oPossibleIPFiles = dirInfo.GetFiles("*.config");

                // Both an encrypted file and a plain "*.config" file must be present. With only
                // one kind, the folder counts as not found, and loading moves on to the folder
                // beside the assembly.
                if (oPossibleEncFiles.Length > 0 && oPossibleIPFiles.Length > 0)
                {
                    // On the secondary pass no plain files are passed, so DecryptAndUpdateIP
                    // receives an empty list. Only the primary pass merges the plain
                    // "configuratorIP" files.
                    List<FileInfo> oIPFile = LoadSecondaryConfig ? new List<FileInfo>() : GetOrderedUnencryptConfigFiles(oPossibleIPFiles);

                    // DecryptAndUpdateIP receives both ordered lists. On the primary pass, the
                    // plain files go in as the second list.
                    sFileContents = oEncrypt.DecryptAndUpdateIP(GetOrderedEncryptConfigFiles(oPossibleEncFiles, sFileNameFilter.Replace("*", "")), oIPFile);
                    // Marks the override folder as the one used, so the folder beside the assembly
                    // is not searched.
                    bFoundFile = true;
                }
                else
                {
                    //'Configuration file not found
                    bFoundConfigFile = false;
                }
            }

            // This is reached when no brand was given and the override path was empty or lacked
            // the files it needs. In that case the folder that holds this assembly is searched
            // with the same two requirements.
            if (!bFoundFile)
            {
                // The assembly folder is found through FileInfo.Directory on the assembly's
                // absolute Location, so the current working directory does not matter.
                dirInfo = new FileInfo(typeof(ParadigmPlusAppConfig).Assembly.Location).Directory;

                FileInfo[] oPossibleEncFiles = dirInfo.GetFiles(sFileNameFilter);
                FileInfo[] oPossibleIPFiles = dirInfo.GetFiles("*.config");

                // The same rule as for the override folder: at least one encrypted file and at
                // least one plain "*.config" file must both be present.
                if (oPossibleEncFiles.Length > 0 && oPossibleIPFiles.Length > 0)
                {
                    List<FileInfo> oIPFile = LoadSecondaryConfig ? new List<FileInfo>() : GetOrderedUnencryptConfigFiles(oPossibleIPFiles);

                    sFileContents = oEncrypt.DecryptAndUpdateIP(GetOrderedEncryptConfigFiles(oPossibleEncFiles, sFileNameFilter.Replace("*", "")), oIPFile);
                }
                else
                {
                    //'Configuration file not found
                    bFoundConfigFile = false;
                }
            }

            // Nothing below runs when no file was found. Every setting, the tip-to-tip names and
            // the user security flags then keep the values they had before this call.
            if (bFoundConfigFile)
            {
                // A fresh document for each layer, so nothing is carried over from an earlier
                // layer's XML.
                XmlDocument xmlDom = new XmlDocument();
                // LoadXml throws on contents that are empty or not well formed. The exception
                // leaves this call, so settings already applied by earlier layers stay in place.
                xmlDom.LoadXml(sFileContents);

                // The main file is applied first, so the localized file processed below overrides
                // any attribute it repeats.
                ProcessTree(xmlDom.DocumentElement);

                // SelectSingleNode with a bare name finds the first element of that name directly
                // under the root, not one nested deeper. A deeper TipToTipTypes element still has
                // its attributes applied by ProcessTree, but it is not used for renames.
                XmlNode xmlTipToTipTypes = xmlDom.DocumentElement.SelectSingleNode("TipToTipTypes");
                XmlNode xmlDataAccessNode = xmlDom.DocumentElement.SelectSingleNode("DataAccessCacheTimeToLiveSettings");
                // The as-cast gives null whenever the match is not an element, which has the same
                // effect as having no section.
                XmlElement xmlCustomXML = xmlDom.DocumentElement.SelectSingleNode("CustomXML") as XmlElement;

                // dirInfo is null only when no folder was opened. In that case no localized file
                // can be looked up.
                if (dirInfo != null)
                {
                    // Looked up in the same folder that supplied the main files for this layer.
                    XmlDocument oLocalizedConfig = ConfiguratorUtilities.GetLocalizedConfiguration(dirInfo);
                    if (oLocalizedConfig != null)
                    {
                        ProcessTree(oLocalizedConfig.DocumentElement);

                        // For these three sections the localized node replaces the main file's
                        // node as a whole. The two are not merged, and a localized file without
                        // the section keeps the main one.
                        XmlNode xmlLocalizedTipToTipTypes = oLocalizedConfig.DocumentElement.SelectSingleNode("TipToTipTypes");
                        if (xmlLocalizedTipToTipTypes != null)
                        {
                            xmlTipToTipTypes = xmlLocalizedTipToTipTypes;
                        }

                        XmlNode oLocalizedDataAccessCacheTimeToLiveSettings =
                            oLocalizedConfig.DocumentElement.SelectSingleNode(
                            "DataAccessCacheTimeToLiveSettings");

                        if (oLocalizedDataAccessCacheTimeToLiveSettings != null)
                        {
                            xmlDataAccessNode = oLocalizedDataAccessCacheTimeToLiveSettings;
                        }

                        XmlElement xmlLocalizedCustomXML = oLocalizedConfig.DocumentElement.SelectSingleNode(
                            "CustomXML") as XmlElement;

                        if (xmlLocalizedCustomXML != null)
                        {
                            xmlCustomXML = xmlLocalizedCustomXML;
                        }
                    }
                }

                // Tip-to-tip renames are applied after the localized override has been chosen, so
                // only one of the two TipToTipTypes sections takes effect per layer.
                if(xmlTipToTipTypes != null)
                { 
                    // Runs once per layer, on the localized section when there is one and
                    // otherwise on the main one.
                    ProcessTipToTip(xmlTipToTipTypes);
                }

                if(xmlDataAccessNode != null)
                {
                    // The section is stored as raw XML text for other code to parse. A layer
                    // without the section leaves the earlier value unchanged.
                    DataAccessCacheTimeToLiveSetting = xmlDataAccessNode.OuterXml;
                }

                // Unlike the two sections above, this is assigned on every loaded layer. A later
                // layer without CustomXML therefore resets it to null.
                CustomXML = xmlCustomXML;

                // User rights are applied only when user XML is given. Reloads pass null, so the
                // rights from construction carry over, because ClearConfigSettings does not reset
                // these fields.
                if (sUserXML != null && sUserXML.Length > 0)
                {
                    // These two are overwritten, not combined, on every layer loaded with user
                    // XML. Both constructor passes pass the same XML, and no file attribute sets
                    // either flag.
                    bViewBOM = UserSecurityParser.ValidateSecurity(sUserXML, "ViewBom");
                    bImportUnit = UserSecurityParser.ValidateSecurity(sUserXML, "ImportUnit");

                    // The security check can only switch performance counters on. When a file has
                    // already set them to true, the user's rights cannot switch them off.
                    if (!bGeneratePerformanceCounters)
                    {
                        bGeneratePerformanceCounters = UserSecurityParser.ValidateSecurity(sUserXML, "GeneratePerformanceCounters");
                    }
                }
            }
        }
                
        /// <summary>
        /// Orders the plain files whose names start with "configuratorIP" and end in ".config".
        /// </summary>
        private List<FileInfo> GetOrderedUnencryptConfigFiles(FileInfo[] oPossibleIPFiles)
        {
            return Encryption.GetOrderedConfigFiles(oPossibleIPFiles, "configuratorIP", ".config");
        }

        /// <summary>
        /// Orders the encrypted split files whose names start with "configurator" and end in the
        /// given suffix.
        /// </summary>
        private List<FileInfo> GetOrderedEncryptConfigFiles(FileInfo[] oPossibleEncFiles, string FileNameSuffix)
        {
            return Encryption.GetOrderedConfigFiles(oPossibleEncFiles, "configurator", FileNameSuffix);
        }

        /// <summary>
        /// Applies renames from the TipToTipTypes section to the list of tip-to-tip names. Each
        /// child must carry OldName and NewName elements; a child without them makes
        /// SelectSingleNode return null, and reading InnerText then throws. OldName is matched
        /// against the current name, so a later layer must use the name an earlier layer already
        /// gave. Names that match nothing are ignored.
        /// </summary>
        private void ProcessTipToTip(XmlNode node)
        {
            // The defaults are added only the first time, because a flag guards them. Renames from
            // every layer therefore pile up on the same list rather than starting again from the
            // enum names.
            LoadTipToTipDefaults();

            if (node != null)
            {
                // The children are walked in document order, so renames can chain. For example, A
                // to B followed by B to C leaves the entry named C.
                foreach (XmlNode changeNameNode in node.ChildNodes)
                {
                    String sOldName = changeNameNode.SelectSingleNode("OldName").InnerText;
                    String sNewName = changeNameNode.SelectSingleNode("NewName").InnerText;

                    foreach (TipToTipTypesWrapper wrapper in alTipToTipTypesWrapperList)
                    {
                        // String == is ordinal and case-sensitive, so "name" does not match
                        // "Name".
                        if (wrapper.Name == sOldName)
                        {
                            wrapper.Name = sNewName;

                            // The renamed entry is moved to the end of the list. The break that
                            // follows is required: changing the list ends the foreach, and the
                            // enumerator would throw if the loop went on.
                            alTipToTipTypesWrapperList.Remove(wrapper);

                            // Example: with names [X, Y, Z], renaming Y to W gives [X, Z, W].
                            alTipToTipTypesWrapperList.Add(wrapper);
                            break;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Adds one wrapper per TipToTipTypes value, named after the enum member. It runs at most
        /// once per list, which the m_bLoadedTipToTipDefaults flag ensures. ClearConfigSettings
        /// clears that flag and creates a new list together, so the two stay in step.
        /// </summary>
        private void LoadTipToTipDefaults()
        {
            if (!m_bLoadedTipToTipDefaults)
            {
                // Enum.GetValues returns the members in the order of their underlying values, so
                // the default list follows that order.
                foreach (TipToTipTypes ttt in Enum.GetValues(typeof(TipToTipTypes)))
                {
                    TipToTipTypesWrapper wrapper = new TipToTipTypesWrapper();
                    wrapper.TipToTipType = ttt;
                    // ToString gives the member name, which is what OldName must match in the
                    // first layer that renames it.
                    wrapper.Name = ttt.ToString();

                    alTipToTipTypesWrapperList.Add(wrapper);
                }

                m_bLoadedTipToTipDefaults = true;
            }
        }

        /// <summary>
        /// Walks the tree depth first and in document order, applying the attributes of every
        /// element. When the same attribute appears on several elements, the last one in document
        /// order wins. Element nesting has no meaning here. A null node is not allowed, because
        /// HasChildNodes is read on it afterwards.
        /// </summary>
        private void ProcessTree(XmlNode node)
        {
            if (node != null)
            {
                // A node's own attributes are applied before any of its descendants' attributes.
                // For example, <a QtyVisible="true"><b QtyVisible="false"/></a> leaves QtyVisible
                // false.
                ProcessNode(node);
            }
            if (node.HasChildNodes)
            {
                // Siblings are visited in document order by following NextSibling from the first
                // child.
                node = node.FirstChild;
                while (node != null)
                {
                    this.ProcessTree(node);
                    node = node.NextSibling;
                }
            }
        }

        /// <summary>
        /// Maps each known attribute name onto its setting and ignores names it does not know.
        /// Values read with Parse throw on bad text, which aborts the rest of the load. Values read
        /// with TryParse into a local keep the earlier value when the text is bad. Values read with
        /// TryParse straight into a field set that field to false (or 0) when the text is bad.
        /// Decimal numbers such as GlassGap are read with the invariant culture, so "0.04" works on
        /// any machine.
        /// </summary>
        private void ProcessNode(XmlNode node)
        {
            // Only the float parses below pass this culture. Int32.Parse, int.Parse and
            // Convert.ToInt32 use the current culture.
            IFormatProvider useFormat = System.Globalization.CultureInfo.InvariantCulture;

            if (node.NodeType == XmlNodeType.Element)
            {
                // Non-element nodes have no attributes, which is why only elements are processed.
                foreach (XmlNode attribNode in node.Attributes)
                {
                    String sVal = attribNode.Value;
                    // Attribute names are matched case-sensitively. A name in any other case falls
                    // through to default and is ignored.
                    switch (attribNode.Name)
                    {
                        case "MaxWindowsetsForMullCheck":
                            {
                                int iTest;

                                // For example, "abc" leaves the count at its earlier value, which
                                // is 3 after a reset.
                                if (int.TryParse(
                                    sVal, out iTest))
                                {
                                    this.MaxWindowsetsForMullCheck =
                                        iTest;
                                }
                                break;
                            }


                        case "TimeBusinessLogicOnlyForPerformanceData":
                            {
                                bool bTest;

                                if (bool.TryParse(
                                    sVal, out bTest))
                                {
                                    this.TimeBusinessLogicOnlyForPerformanceData =
                                        bTest;
                                }
                                break;
                            }

                        case "InfoLinkPopUpHeight":
                            // Int32.Parse: "abc" or an empty value throws and ends the load, while
                            // " 600 " with surrounding spaces is accepted.
                            iInfoLinkPopUpHeight = Int32.Parse(sVal);
                            break;

                        case "InfoLinkPopUpWidth":
                            iInfoLinkPopUpWidth = Int32.Parse(sVal);
                            break;

                        case "InfoLinkDefaultToolTipMessage":
                            InfoLinkDefaultToolTipMessage = sVal;
                            break;

                        case "InfoLinkDefaultToolTipMessageQuestion":
                            InfoLinkDefaultToolTipMessageQuestion = sVal;
                            break;

                        case "InfoLinkDefaultToolTipMessageQuestionGroup":
                            InfoLinkDefaultToolTipMessageQuestionGroup = sVal;
                            break;
                        case "SqlServerConnectionString":
                        case "SqlSeverConnectionString":
                            sSqlSeverConnectionString = sVal;
                            break;
                        case "BraberenConnectionString":
                        case "FENMEROConnectionString":
                            sBraberenConnectionString = sVal;
                            break;
                        // A value of 0 is replaced by 600, the same number set as the default.
                        // Text that does not parse is swallowed, so the earlier timeout is kept.
                        case "CommandTimeOut":
                            // The empty catch also swallows overflow, so a number too large for an
                            // int keeps the earlier timeout.
                            try
                            {
                                m_iCommandTimeOut = Int32.Parse(sVal);
                                if (m_iCommandTimeOut == 0)
                                {
                                    m_iCommandTimeOut = 600;
                                }
                            }
                            catch
                            {
                            }
                            break;
                        case "EnablePricingComparison":
                            // Convert.ToBoolean on text behaves like Boolean.Parse: "true" or
                            // "false" in any case, with surrounding spaces allowed. Any other text
                            // throws.
                            m_bEnablePricingComparison = Convert.ToBoolean(sVal);
                            break;
                        case "EnableSizeLimitationsPrediction":
                            this.EnableSizeLimitationsPrediction =
                                Convert.ToBoolean(sVal);
                            break;                        
                        case "CustomItemButtonName":
                            // "C&ustom" is mapped to the underscore form that the default also
                            // uses. Any other text is stored as given.
                            if (sVal == "C&ustom")
                            {
                                //support for legacy code. The & was replaced by tools in later vb6 releases.
                                sVal = "C_ustom";
                            }

                            m_sCustomItemButtonName = sVal;
                            break;
                        case "HideCustomItemButton":
                            {
                                bool bTest;

                                if (bool.TryParse(
                                    sVal, out bTest))
                                {
                                    this.HideCustomItemButton = bTest;
                                }
                                break;
                            }

                        case "ShowAlignedWithMull":
                            bShowAlignedWithMull = Convert.ToBoolean(sVal);
                            break;
                        case "WrapButtonName":
                            sWrapButtonName = sVal;
                            break;
                        case "MullGroupDisplayText":
                            MullGroupDisplayText = sVal;
                            break;
                        case "AlwaysMaximizeConfigurator":
                            // bool.Parse ignores case and surrounding spaces. Text such as "1" or
                            // "yes" throws and ends the load.
                            AlwaysMaximizeConfigurator = bool.Parse(sVal);
                            break;
                        case "AlwaysUseUXConfigurator":
                            AlwaysUseUXConfigurator = bool.Parse(sVal);
                            break;
                        case "AlwaysUseStepConfigurator":
                            AlwaysUseStepConfigurator = bool.Parse(sVal);
                            break;
                        case "NumberHighLimit":
                            // Convert.ToInt32 on text behaves like Int32.Parse with the current
                            // culture and throws on a bad value.
                            iNumberHighLimit = Convert.ToInt32(sVal);
                            break;
                        case "ApplicationName":
                            sApplicationName = sVal;
                            break;
                        case "LogoName":
                            sLogoName = sVal;
                            break;
                        case "PKSQLTimeoutDuration":
                            this.PKSQLTimeoutDuration = Convert.ToInt32(sVal);
                            break;                        
                        case "DefaultInfolinkIconURL":
                            // attribNode.Value is the same text as sVal.
                            DefaultInfolinkIconURL = attribNode.Value;
                            break;
                        // Text that does not parse falls back to BottomRight. This is not the
                        // default of Side set in ClearConfigSettings, so a bad value and a missing
                        // value give different results.
                        case "DefaultInfolinkIconDrawLocation":
                            try
                            {
                                // Enum.Parse here is case-sensitive and also accepts a number,
                                // even one that matches no member.
                                DefaultInfolinkIconDrawLocation = (InfolinkIconDrawLocation)Enum.Parse(
                                    typeof(InfolinkIconDrawLocation), attribNode.Value.ToString());
                            }
                            catch (Exception)
                            {
                                DefaultInfolinkIconDrawLocation = InfolinkIconDrawLocation.BottomRight;
                            }
                            break;
                        case "BannerName":
                            sBannerName = sVal;
                            break;
                        case "ShowHorizontalFactoryMull":
                            bShowHorizontalFactoryMull = bool.Parse(sVal);
                            break;
                        case "ShowFieldMull":
                            bShowFieldMull = bool.Parse(sVal);
                            break;
                        case "CalculateCost":
                            bCalculateCost = Boolean.Parse(sVal);
                            break;
                        case "UsePKGeneratedLineID":
                            m_bUsePKGeneratedLineID = Boolean.Parse(sVal);
                            break;
                        case "UseAnswerStringForTouchQuoteDisplay":
                            this.UseAnswerStringForTouchQuoteDisplay = Boolean.Parse(sVal);
                            break;
                        case "CalculateCostAssembly":
                            sCalculateCostAssembly = sVal;
                            break;
                        case "HideWindowsetNumberOnSelectionForm":
                            m_bHideWindowsetNumberOnSelectionForm = Boolean.Parse(sVal);
                            break;
                        case "CalculateCostClass":
                            sCalculateCostClass = sVal;
                            break;
                        case "UseMultiLevelBom":
                            {
                                bUseMultiLevelBom = Boolean.Parse(sVal); break;
                            }
                        case "ShowSpecialOrderUnit":
                            bShowSpecialOrderUnit = Boolean.Parse(sVal);
                            break;
                        case "FactoryMullName":
                            sFactoryMullName = sVal;
                            break;
                        case "FieldMullName":
                            FieldMullName = sVal;
                            break;
                        case "RetailProductCategoryQuestionName":
                            RetailProductCategoryQuestionName = sVal;
                            break;
                        case "UseRetailProductCategory":
                            UseRetailProductCategory = bool.Parse(sVal);
                            break;
                        case "AllowGrilleBarTruncation":
                            bAllowGrilleBarTruncation = Boolean.Parse(sVal);
                            break;
                        case "StainedGlassConfigurator":
                            bStainedGlassConfigurator = Boolean.Parse(sVal);
                            break;

                        case "HideMullsOnStackingScreen":
                            bHideMullsOnStackingScreen = Boolean.Parse(sVal);
                            break;
                        case "ExpandProductTree":
                            bExpandProductTree = Boolean.Parse(sVal);
                            break;
                        case "LogPKCacheLoadingErrors":
                            this.LogPKCacheLoadingErrors = bool.Parse(sVal);
                            break;
                        case "LogPKCacheUsage":
                            // The number is cast without a range check, so a value that matches no
                            // member is still stored.
                            this.LogPKCacheUsage = (PKCacheLogLevels)int.Parse(sVal);
                            break;
                        case "LoadAllBrandsIntoProductTree":
                            Boolean bLoadAllBrandsIntoProductTreeTestVal;
                            if (Boolean.TryParse(
                                sVal, out bLoadAllBrandsIntoProductTreeTestVal))
                            {
                                this.LoadAllBrandsIntoProductTree =
                                    bLoadAllBrandsIntoProductTreeTestVal;
                            }
                            break;
                        case "ProductSelectionBrandQuestionName":
                            this.ProductSelectionBrandQuestionName = sVal;
                            break;
                        case "ProductSearchOrSelectionQuestionName":
                            this.ProductSearchOrSelectionQuestionName = sVal;
                            break;
                        case "SelectByBrandAnswerName":
                            this.SelectByBrandAnswerName = sVal;
                            break;
                        case "SelectByBrandAnswerImageFile":
                            this.SelectByBrandAnswerImageFile = sVal;
                            break;
                        case "MaxNomenclatureSearchResults":
                            this.MaxNomenclatureSearchResults = int.Parse(sVal);
                            break;
                        case "ProductSearchSectionName":
                            this.ProductSearchSectionName = sVal;
                            break;
                        case "SkipDescriptionsForBackgroundPricing":
                            this.SkipDescriptionsForBackgroundPricing = bool.Parse(sVal);
                            break;
                        case "SkipUnitConfigForBackgroundPricing":
                            this.SkipUnitConfigForBackgroundPricing = bool.Parse(sVal);
                            break;
                        case "SkipSaveDrawingsForBackgroundPricing":
                            this.SkipSaveDrawingsForBackgroundPricing = bool.Parse(sVal);
                            break;
                        case "SkipExtraDataXMLForBackgroundPricing":
                            this.SkipExtraDataXMLForBackgroundPricing = bool.Parse(sVal);
                            break;
                        case "SkipLimitationsForBackgroundPricing":
                            this.SkipLimitationsForBackgroundPricing = bool.Parse(sVal);
                            break;
                        case "EachBrandUsesSeparateNodeInProductTree":
                            this.EachBrandUsesSeparateNodeInProductTree = bool.Parse(sVal);
                            break;
                        case "DisplayImagesForProductTreeNodes":
                            this.DisplayImagesForProductTreeNodes = bool.Parse(sVal);
                            break;
                        case "SelectNumberWideFromProductTreeImages":
                            this.SelectNumberWideFromProductTreeImages = bool.Parse(sVal);
                            break;
                        case "FilterQuickCodesByBrand":
                            this.FilterQuickCodesByBrand = bool.Parse(sVal);
                            break;
                        case "FilterQuickCodesByProductTree":
                            this.FilterQuickCodesByProductTree = bool.Parse(sVal);
                            break;
                        case "HideFactoryMull":
                            bHideFactoryMull = Boolean.Parse(sVal);
                            break;
                        case "TipToTip":
                            bTipToTip = Boolean.Parse(sVal);
                            break;
                        case "ShowWrapForm":
                            bShowWrapForm = Boolean.Parse(sVal);
                            break;
                        case "GeneratePerformanceCounters":
                            bGeneratePerformanceCounters = Boolean.Parse(sVal);
                            break;
                        case "ShowMoreButton":
                            bShowMoreButton = Boolean.Parse(sVal);
                            break;
                        case "QtyVisible":
                            bQtyVisible = Boolean.Parse(sVal);
                            break;
                        case "RunStainedGlassOnly":
                            bRunStainedGlassOnly = Boolean.Parse(sVal);
                            break;
                        case "FullCodebaseErrors":
                            bFullCodebaseErrors = Boolean.Parse(sVal);
                            break;
                        case "RunStainedGlassOnlyUnit":
                            // Stored as given. The index is not checked against any unit count
                            // here.
                            iRunStainedGlassOnlyUnit = Int32.Parse(sVal);
                            break;
                        case "AllNamesCapitalized":
                            bAllNamesCapitalized = Boolean.Parse(sVal);
                            break;
                        case "UseUnderscore":
                            bUseUnderscore = Boolean.Parse(sVal);
                            break;
                        case "ShowSpaceGap":
                            bShowSpaceGap = Boolean.Parse(sVal);
                            break;
                        case "CamingDistanceFromBox":
                            // float.Parse with the default styles also allows group separators, so
                            // in the invariant culture "0,03125" reads as 3125, not as a decimal
                            // value.
                            fCamingDistanceFromBox = float.Parse(sVal, useFormat);
                            break;
                        case "DefaultSpaceGap":
                            sDefaultSpaceGap = sVal;
                            break;
                        case "CloseEnds":
                            bCloseEnds = Boolean.Parse(sVal);
                            break;
                        case "ConstructionLine":
                            bConstructionLine = Boolean.Parse(sVal);
                            break;
                        case "BoxOrChannelTerm":
                            sBoxOrChannelTerm = sVal;
                            break;
                        case "RemoteSaveDatabase":
                            bRemoteSaveDatabase = Boolean.Parse(sVal);
                            break;
                        case "AllowLocalChanges":
                            this.bAllowLocalChanges = Boolean.Parse(sVal);
                            break;
                        case "CanAddClusters":
                            bCanAddClusters = Boolean.Parse(sVal);
                            break;

                        case "RemoveSpacerCornerCut":
                            bRemoveSpacerCornerCut = Boolean.Parse(sVal);
                            break;

                        case "CamingIDLayer":
                            bCamingIDLayer = Boolean.Parse(sVal);
                            break;

                        case "GlassGapFixed":
                            bGlassGapFixed = Boolean.Parse(sVal);
                            break;

                        case "DrawSolderPoints":
                            this.bDrawSolderPoints = Boolean.Parse(sVal);
                            break;

                        case "ExportPolylineAsLineArcs":
                            this.bExportPolylineAsLineArcs = Boolean.Parse(sVal);
                            break;

                        case "GlassGap":
                            fGlassGap = float.Parse(sVal, useFormat);
                            break;
                        case "TestDataAccess":
                            bTestDataAccess = Boolean.Parse(sVal);
                            break;
                        case "RecalculateDiscounts":
                            bRecalculateDiscounts = Boolean.Parse(sVal);
                            break;
                        case "LookAtWrapSeperatlyForBOM":
                            bLookAtWrapSeperatlyForBOM = Boolean.Parse(sVal);
                            break;
                        case "TipToTipChangeFrame":
                            bTipToTipChangeFrame = Boolean.Parse(sVal);
                            break;
                        case "SideBySideMaxHeight":
                            // Any integer is stored, including -1, which is also the reset value.
                            iSideBySideMaxHeight = Int32.Parse(sVal);
                            break;
                        case "AlignedWithMullName":
                            sAlignedWithMullName = sVal;
                            break;
                        case "UOMConversionForDropDowns":
                            bUOMConversionForDropDowns = bool.Parse(sVal);
                            break;
                        case "FractionType":
                            iFractionType = Int32.Parse(sVal);
                            break;
                        case "DisplayCurrentPKVersionInConfigurator":
                            this.DisplayCurrentPKVersionInConfigurator = bool.Parse(sVal);
                            break;
                        case "EnableVectorDrawLib":
                            m_bEnableVectorDrawLib = bool.Parse(sVal);
                            break;
                        // When parsing fails, TryParse stores false in the field, so bad text
                        // turns swapping off even though the default is true.
                        case "SwapFlankersOnFacingChange":
                            {
                                bool.TryParse(sVal, out m_SwapFlankersOnFacingChange);
                                break;
                            }
                        case "CompanyNamespace":
                            sCompanyNameSpace = sVal;
                            break;
                        case "Trace":
                            bTrace = bool.Parse(sVal);
                            break;
                        case "TraceLevel":
                            // The number is cast without a range check, in the same way as
                            // LogPKCacheUsage.
                            eTraceLevel = (TraceLevels)Int32.Parse(sVal);
                            break;
                        case "TraceShowCaller":
                            bTraceShowCaller = bool.Parse(sVal);
                            break;
                        case "TraceShowStack":
                            bTraceShowStack = bool.Parse(sVal);
                            break;
                        case "TreeLayout":
                            m_TreeLayout = Boolean.Parse(sVal);
                            break;
                        case "SplitHMullsBasedOnVMulls":
                            this.bSplitHMullsBasedOnVMulls = Boolean.Parse(sVal);
                            break;
                        case "PostProcessAssembly":
                            sPostProcessAssembly = sVal;
                            break;
                        case "PostProcessClass":
                            sPostProcessClass = sVal;
                            break;
                        case "PostProcessAssemblyLocation":
                            sPostProcessAssemblyLocation = sVal;
                            break;
                        case "CommonMullName":
                            sCommonMullName = sVal;
                            break;
                        case "ShowCommonMull":
                            bShowCommonMull = Boolean.Parse(sVal);
                            break;
                        case "DisableChangeButton":
                            bDisableChangeButton = Boolean.Parse(sVal);
                            break;
                        case "AlternateRowColor":
                            // ConvertColorFromString accepts a colour name or "r,g,b". Depending
                            // on the text, a bad value gives an empty colour or throws.
                            this.AlternateRowColor = ConvertColorFromString(sVal);
                            break;
                        case "DrawingHighlightColor":
                            this.DrawingHighlightColor = ConvertColorFromString(sVal);
                            break;
                        case "NonConfiguratorDrawingHighlightColor":
                            // An empty value keeps the default red. Every other colour attribute
                            // is converted with no such check, and empty text there ends up in
                            // Color.FromName.
                            if (!string.IsNullOrEmpty(sVal))
                            {
                                this.NonConfiguratorDrawingHighlightColor = ConvertColorFromString(sVal);
                            }
                            break;
                        case "DrawingUnhighlightOpacity":
                            // byte.Parse throws on values outside 0 to 255, which aborts the load.
                            this.DrawingUnhighlightOpacity = byte.Parse(sVal);
                            break;
                        case "DrawingWindowFillOption":
                            // Case-sensitive Enum.Parse. An unknown name throws and ends the load.
                            this.DrawingWindowFillOption = (WindowFillOptions)Enum.Parse(
                                typeof(WindowFillOptions), sVal);
                            break;
                        case "DrawingWindowFillOuterColor":
                            this.DrawingWindowFillOuterColor = ConvertColorFromString(sVal);
                            break;
                        case "DrawingWindowFillInnerColor":
                            this.DrawingWindowFillInnerColor = ConvertColorFromString(sVal);
                            break;
                        case "DrawingBackgroundColor":
                            this.DrawingBackgroundColor = ConvertColorFromString(sVal);
                            break;
                        case "DrawingLineColorInsteadOfWhite":
                            this.DrawingLineColorInsteadOfWhite = ConvertColorFromString(sVal);
                            break;
                        case "DrawingWindowFillWithHotColor":
                            this.DrawingWindowFillWithHotColor = bool.Parse(sVal);
                            break;
                        case "DrawMullWindowGroupsWhenProcessingWindowGroupings":
                            this.DrawMullWindowGroupsWhenProcessingWindowGroupings = bool.Parse(sVal);
                            break;
                        case "CalculatePKLimitationsOnceWhenConvertWindowGroup":
                            this.CalculatePKLimitationsOnceWhenConvertWindowGroup = bool.Parse(sVal);
                            break;
                        case "CheckPKLibrariesForPKCachingJIT":
                            this.CheckPKLibrariesForPKCachingJIT = bool.Parse(sVal);
                            break;
                        case "MeasurementTypeMovedUp":
                            bMeasurementTypeMovedUp = Boolean.Parse(sVal);
                            break;
                        case "AllowResizingOfStackedUnits":
                            m_AllowResizingOfStackedUnits = bool.Parse(sVal);
                            break;
                        case "RunSecondPassForMullingGroups":
                            m_bRunSecondPassForMullingGroups = bool.Parse(sVal);
                            break;
                        case "ForceDiffersForTouchQuote":
                            this.ForceDiffersForTouchQuote = bool.Parse(sVal);
                            break;
                        case "CalculateStartYsVersion":
                            this.CalculateStartYsVersion = (CalculateStartYsVersions)Enum.Parse(
                                typeof(CalculateStartYsVersions), sVal);
                            break;
                        case "AddSideBySide":
                            this.AddSideBySide = Boolean.Parse(sVal);
                            break;
                        case "GenerateNewDescriptionForSpecialOrderUpdates":
                            // On bad text TryParse stores false, which replaces the default of
                            // true.
                            Boolean.TryParse(sVal, out m_bGenerateNewDescriptionForSpecialOrderUpdates);
                            break;
                        case "MatchIDsWhenSynchingLineItems":
                            // TryParse writes straight into the field, so text that does not parse
                            // stores false.
                            Boolean.TryParse(sVal, out m_bMatchIDsWhenSynchingLineItems);
                            break;
                        case "UseProductGroupDates":
                            m_UseProductGroupDates = bool.Parse(sVal);
                            break;
                        case "ViewSizingCalculations":
                            Boolean.TryParse(sVal, out m_ViewSizingCalculations);
                            break;
                        case "SizingQuestionName":
                            this.SizingQuestionName = sVal;
                            break;
                        case "SizingGrowAsNeededAnswerName":
                            this.SizingGrowAsNeededAnswerName = sVal;
                            break;
                        case "SizingKeepSizeAnswerName":
                            this.SizingKeepSizeAnswerName = sVal;
                            break;
                        case "AllowRotationInRenderControl":
                            // On bad text TryParse stores false, which replaces the default of
                            // true. With that, rotation in the render control is switched off.
                            Boolean.TryParse(sVal, out m_bAllowRotationInRenderControl);
                            break;
                        case "PriceBreakdownReport":
                            m_sPriceBreakdownReport = sVal;
                            break;
                        case "PKSetsSpecialOrderPrice":
                            this.m_bPKSetsSpecialOrderPrice = Boolean.Parse(sVal);
                            break;
                        case "SetParentWindowsetOnLoad":
                            this.m_bSetParentWindowsetOnLoad = bool.Parse(sVal);
                            break;
                        case "UseTokenFiltering":
                            this.m_bUseTokenFiltering = bool.Parse(sVal);
                            break;
                        // The value must be numeric. The cast has no range check, and text that
                        // does not parse is swallowed, so the earlier option is kept.
                        case "DecDefaultViewDataOption":
                            try
                            {
                                // Convert.ToInt32 accepts only a number here. A member name
                                // throws, and the exception is caught, so the earlier option is
                                // kept.
                                m_eDecDefaultViewDataOption = (DecDefaultViewDataOptions)Convert.ToInt32(sVal);
                            }
                            catch
                            {
                            }
                            break;
                        case "ShowPartsButton":
                            this.m_ShowPartsButton =
                                Boolean.Parse(sVal);
                            break;
                        case "KeepSpecialOrderEstimates":
                            this.m_bKeepSpecialOrderEstimates =
                                Boolean.Parse(sVal);
                            break;
                        case "AllowSpecialOrderLineBOMEdit":
                            this.m_bAllowSpecialOrderLineBOMEdit =
                                Boolean.Parse(sVal);
                            break;
                        case "AlwaysShowRODimensions":
                            this.m_bAlwaysShowRODimensions =
                                Boolean.Parse(sVal);
                            break;
                        case "DisableChangeButtonForBookedOrOrderedQuotes":
                            this.m_bDisableChangeButtonForBookedOrOrderedQuotes = bool.Parse(sVal);
                            break;
                        case "ConfiguratorViewWarningMessage":
                            m_sConfiguratorViewWarningMessage = sVal;
                            break;
                        case "CustomDimensionNameWidth":
                            {
                                m_sCustomDimensionNameWidth = sVal;
                                break;
                            }
                        case "CustomDimensionNameHeight":
                            {
                                m_sCustomDimensionNameHeight = sVal;
                                break;
                            }
                        case "HideSpecialOrderOnLimitationsForm":
                            {
                                this.m_bHideSpecialOrderOnLimitationsForm = Boolean.Parse(sVal);
                                break;
                            }
                        case "LetPKSetCommentRoomField":
                            Boolean.TryParse(
                                sVal, out this.m_bLetPKSetCommentRoomField);
                            break;
                        case "HideCommentRoomField":
                            {
                                m_HideCommentRoomField = Boolean.Parse(sVal);
                                break;
                            }
                        case "UseGraphicDec":
                            {
                                m_bUseGraphicDec = Boolean.Parse(sVal);
                                break;
                            }
                        case "UseGraphicDecQuestionTreeControl":
                            {
                                m_bUseGraphicDecQuestionTreeControl = Boolean.Parse(sVal);
                                break;
                            }
                        case "AutoAdvanceToAnyProperty":
                            this.AutoAdvanceToAnyProperty = bool.Parse(sVal);
                            break;
                        case "DisplayUnansweredAnswer":
                            this.DisplayUnansweredAnswer = bool.Parse(sVal);
                            break;
                        case "ApplyUnansweredInsteadOfDefaultAnswer":
                            this.ApplyUnansweredInsteadOfDefaultAnswer = bool.Parse(sVal);
                            break;
                        // Adds one DLL type to the exclusions. This is additive: the default
                        // Advantage entry stays, and repeats are ignored.
                        case "PKCacheExclusion":
                            this.AddPKCacheExclusion(sVal);
                            break;
                        // Replaces the whole exclusion list, including the default, with the flags
                        // given. When this attribute comes after PKCacheExclusion, it wipes out
                        // what that attribute added. Only the order of attributes decides the
                        // result.
                        case "PKCacheExclusionList":
                            this.PKCacheExclusion.Clear();
                            // The flags value is parsed case-sensitively and may list names
                            // separated by commas. An unknown name throws and ends the load.
                            PKDLLTypesStatic.ConvertFlagsToList(
                                (PKDLLTypesFlags)Enum.Parse(typeof(PKDLLTypesFlags), sVal),
                                this.PKCacheExclusion);
                            break;
                        case "NGENCompliantPKLoading":
                            this.NGENCompliantPKLoading = bool.Parse(sVal);
                            break;
                        case "PKSetsDealerShippingCharge":
                            this.m_bPKSetsDealerShippingCharge = bool.Parse(sVal);
                            break;

                        case "PKSetsDealerHandlingCharge":
                            this.m_bPKSetsDealerHandlingCharge = bool.Parse(sVal);
                            break;

                        case "PKSetsDealerMiscCharge":
                            this.m_bPKSetsDealerMiscCharge = bool.Parse(sVal);
                            break;

                        case "EnableTranslator":
                            this.m_bEnableTranslator = bool.Parse(sVal);
                            break;
                        case "ExteriorGrilleName":
                            this.m_sExteriorGrilleName = sVal;
                            break;
                        case "InteriorGrilleName":
                            this.m_sInteriorGrilleName = sVal;
                            break;
                        case "GrillesOnGlassSubunits":
                            this.GrillesOnGlassSubunits = bool.Parse(sVal);
                            break;
                        case "WindowGrilleAppsAndGrillePatternsContainGenericObjects":
                            this.WindowGrilleAppsAndGrillePatternsContainGenericObjects = bool.Parse(sVal);
                            break;
                        case "ApplyGlobalChangesToInvisibleQandA":
                            this.ApplyGlobalChangesToInvisibleQandA = bool.Parse(sVal);
                            break;
                        case "SameSeriesChangeOK":
                            m_bSameSeriesChangeOK = bool.Parse(sVal);
                            break;
                        // Out-of-range values are clamped to 16..256. For example, 300 becomes 256
                        // and 8 becomes 16. ProductTreeImageSize works differently and resets
                        // values outside the range to 135.
                        case "AnswerImageSize":
                            this.m_iAnswerImageSize = Int32.Parse(sVal);
                            if (this.m_iAnswerImageSize > MAX_PRODUCT_TREE_IMAGE_SIZE)
                            {
                                this.m_iAnswerImageSize = MAX_PRODUCT_TREE_IMAGE_SIZE;
                            }
                            else if (this.m_iAnswerImageSize < MIN_PRODUCT_TREE_IMAGE_SIZE)
                            {
                                this.m_iAnswerImageSize = MIN_PRODUCT_TREE_IMAGE_SIZE;
                            }
                            break;

                        case "StepAnswerImageSize":
                            // Clamped like AnswerImageSize: 8 becomes 16 and 300 becomes 256.
                            this.StepAnswerImageSize = Int32.Parse(sVal);
                            if (this.StepAnswerImageSize > MAX_PRODUCT_TREE_IMAGE_SIZE)
                            {
                                this.StepAnswerImageSize = MAX_PRODUCT_TREE_IMAGE_SIZE;
                            }
                            else if (this.StepAnswerImageSize < MIN_PRODUCT_TREE_IMAGE_SIZE)
                            {
                                this.StepAnswerImageSize = MIN_PRODUCT_TREE_IMAGE_SIZE;
                            }
                            break;

                        // Out-of-range values are handled by the property setter, which resets
                        // them to 135 instead of clamping. For example, 300 becomes 135. Text that
                        // does not parse is ignored.
                        case "StepProductImageSize":
                            int iVal;
                            if (int.TryParse(sVal, out iVal))
                            {
                                this.StepProductImageSize = iVal;
                            }
                            break;

                        case "StepAnswerImageSmallSize":
                            // Clamped the same way, on its own. Its value is not compared with
                            // StepAnswerImageSize.
                            this.StepAnswerImageSmallSize = Int32.Parse(sVal);
                            if (this.StepAnswerImageSmallSize > MAX_PRODUCT_TREE_IMAGE_SIZE)
                            {
                                this.StepAnswerImageSmallSize = MAX_PRODUCT_TREE_IMAGE_SIZE;
                            }
                            else if (this.StepAnswerImageSmallSize < MIN_PRODUCT_TREE_IMAGE_SIZE)
                            {
                                this.StepAnswerImageSmallSize = MIN_PRODUCT_TREE_IMAGE_SIZE;
                            }
                            break;

                        case "BetweenGlassGrilleName":
                            this.m_sBetweenGlassGrilleName = sVal;
                            break;                        
                        case "UseExtendedMullDatabaseStructure":
                            {
                                // TryParse into the field, so text that does not parse turns the
                                // extended structure off.
                                Boolean.TryParse(sVal,
                                    out this.m_bUseExtendedMullDatabaseStructure);
                                break;
                            }

                        case "ProductSelectionHeaderName":
                            ProductSelectionHeaderName = sVal;
                            break; 

                        case "TrackProductSelectionChangesForDec":
                            TrackProductSelectionChangesForDec = bool.Parse(sVal);
                            break; 
                        case "MullCustomHeightQuestionName":
                            this.m_sMullCustomHeightQuestionName = sVal;
                            break;
                        case "MullCustomWidthQuestionName":
                            this.m_sMullCustomWidthQuestionName = sVal;
                            break;
                        case "MullHeightQuestionName":
                            this.m_sMullHeightQuestionName = sVal;
                            break;
                        case "MullMirrorQuestionName":
                            this.m_sMullMirrorQuestionName = sVal;
                            break;
                        case "MullOptionQuestionName":
                            this.m_sMullOptionQuestionName = sVal;
                            break;
                        case "MullTypeQuestionName":
                            this.m_sMullTypeQuestionName = sVal;
                            break;
                        case "MullWidthQuestionName":
                            this.m_sMullWidthQuestionName = sVal;
                            break;

                        case "UnlockVertMullsWhenStacked":
                            m_bUnlockVertMullsWhenStacked = bool.Parse(sVal);
                            break;
                        case "StopTypesOverrideSpecialOrder":
                            m_bStopTypesOverrideSpecialOrder = bool.Parse(sVal);
                            break;
                        // The attribute name ends in "Lines", while the property name ends in
                        // "Line".
                        case "SkipExtraFieldsOnParentLines":
                            m_bSkipExtraFieldsOnParentLine = bool.Parse(sVal);
                            break;
                        case "ApplyPrefsToLostAnswersOnUpdate":
                            m_bApplyPrefsToLostAnswersOnUpdate = bool.Parse(sVal);
                            break;
                        case "DoNotSyncMWGsWithMullsAndWithoutMulls":
                            Boolean.TryParse(sVal, out m_bDoNotSyncMWGsWithMullsAndWithoutMulls);
                            break;
                        case "ShowWindowGroupDimensions":
                            Boolean.TryParse(sVal, out m_bShowWindowGroupDimensions);
                            break;
                        case "AllowAddForKeepSizeWG":
                            this.AllowAddForKeepSizeWG = Boolean.Parse(sVal);
                            break;
                        case "EnableDataAccessCache":
                            this.EnableDataAccessCache = bool.Parse(sVal);
                            break;
                        case "AllowCustomSpecialOrderDrawings":
                            Boolean.TryParse(sVal, out m_bAllowCustomSpecialOrderDrawings);
                            break;
                        case "HideStackingRules":
                            Boolean.TryParse(sVal, out this.m_bHideStackingRules);
                            break;
                        case "HideImportExportButton":
                            Boolean.TryParse(sVal, out this.m_bHideImportExportButton);
                            break;
                        case "CompressTreeOnCustomItems":
                            Boolean.TryParse(sVal, out this.m_bCompressTreeOnCustomItems);
                            break;
                        case "EmptyWindowGroupsAreCustomProcess":
                            Boolean.TryParse(sVal, out this.m_bEmptyWindowGroupsAreCustomProcess);
                            break;
                        case "EditEmptyLineError":
                            this.m_sEditEmptyLineError = sVal;
                            break;
                        case "PKCustomSetupChargeName":
                            this.m_sPKCustomSetupChargeName = sVal;
                            break;

                        case "AllowSyncingByCallSize":
                            {
                                bool bTest;

                                if (bool.TryParse(
                                    sVal, out bTest))
                                {
                                    this.AllowSyncingByCallSize = bTest;
                                }
                                break;
                            }

                        case "AlternateValuesEnabled":
                            Boolean.TryParse(sVal, out m_bAlternateValuesEnabled);
                            break;

                        case "AlternateUOM":
                            // Stored as given, including empty text.
                            m_sAlternateUOM = sVal;
                            break;

                        case "ShowAlternateUOMAsFractional":
                            Boolean.TryParse(sVal, out m_bShowAlternateUOMAsFractional);
                            break;

                        case "AlternateUOMFractionalTolerance":
                            // First tried as a plain number in the invariant culture. If that fails,
                            // the text is read as a fraction, so "1/64" gives 0.015625, the same
                            // as the default.
                            if (!float.TryParse(sVal, NumberStyles.Float | NumberStyles.AllowThousands, useFormat, out m_fAlternateUOMFractionalTolerance))
                            {
                                m_fAlternateUOMFractionalTolerance =
                                    TormeVex.GeneralMath.ConvertFractionToDecimal(sVal);
                            }
                            break;

                        case "NoUnAnsweredIndication":
                            try
                            {
                                // Matching ignores case. Text that matches no member is swallowed,
                                // so the earlier indication is kept.
                                m_eNoUnAnsweredIndication = (NoUnAnsweredIndications)
                                    Enum.Parse(typeof(NoUnAnsweredIndications), sVal, true);
                            }
                            catch
                            {
                                // no handling, use default value
                            }
                            break;
                        case "CloneBeforeHashing":
                            this.CloneBeforeHashing = bool.Parse(sVal);
                            break;
                        case "SerializeDimensionAnswerList":
                            this.SerializeDimensionAnswerList = bool.Parse(sVal);
                            break;
                        case "DisableSpecialOrderCheckboxOnOrder":
                            Boolean.TryParse(sVal, out this.m_bDisableSpecialOrderCheckboxOnOrder);
                            break;
                        case "GrillePatternBackgroundIndication":
                            this.GrillePatternBackgroundIndication = bool.Parse(sVal);
                            break;
                        case "SkipPricingBeforeGenerateBOM":
                            SkipPricingBeforeGenerateBOM = bool.Parse(sVal);
                            break;
                        case "SkipFinalizationPKScriptsAfterGenerateBOM":
                            SkipFinalizationPKScriptsAfterGenerateBOM = bool.Parse(sVal);
                            break;
                        case "AllowedCharactersRegEx":
                            m_sAllowedCharactersRegEx = sVal;
                            break;
                        case "HideMullUnit":
                            // The HideMullUnit attribute writes the field behind the HideMullUnit
                            // property.
                            this.m_bHideMullUnitButton = bool.Parse(sVal);
                            break;
                        case "UsePerformanceTabInGraphicDEC":
                            this.UsePerformanceTabInGraphicDEC =
                                bool.Parse(sVal);
                            break;

                        case "UsePreferencesTab":
                            this.UsePreferencesTab =
                                bool.Parse(sVal);
                            break;

                        case "SpecialOrderStatusIDSetByPK":
                            // Bad text resets the flag to true, its default, rather than to the
                            // false that TryParse leaves behind.
                            if (!bool.TryParse(sVal, out m_bSpecialOrderStatusIDSetByPK))
                            {
                                m_bSpecialOrderStatusIDSetByPK = true;
                            }
                            break;

                        case "EnableGrilleCopyMirror":
                            this.EnableGrilleCopyMirror =
                                bool.Parse(sVal);
                            break;

                        case "UseDisplayNameForGrillePatternQuestionChanges":
                            this.UseDisplayNameForGrillePatternQuestionChanges =
                                bool.Parse(sVal);
                            break;

                        // This sets only the stored flag. The getter also requires UseGraphicDec,
                        // so the order of the two attributes does not matter.
                        case "CombineAllDimensionsWithQuestions":
                            this.CombineAllDimensionsWithQuestions =
                                bool.Parse(sVal);
                            break;

                        case "UseGrayBackgroundForLockedFields":
                            this.UseGrayBackgroundForLockedFields =
                                bool.Parse(sVal);
                            break;

                        case "PreserveMinorLineNumbers":
                            this.PreserveMinorLineNumbers =
                                bool.Parse(sVal);
                            break;

                        case "AllowMultiwideInRoomConfigurator":
                            this.AllowMultiwideInRoomConfigurator =
                                bool.Parse(sVal);
                            break;

                        case "ShowWrappingQuestionsWithAllUnits":
                            this.ShowWrappingQuestionsWithAllUnits =
                                bool.Parse(sVal);
                            break;

                        // Accepts either a number, cast without a range check, or a member name
                        // that must match in case. A name that does not match is ignored, and the
                        // earlier tab is kept.
                        case "DefaultTab":
                            int iTab;
                            if (int.TryParse(sVal, out iTab))
                            {
                                // For example, "2" stores the value 2 whether or not any member
                                // has it.
                                this.DefaultTab = (GraphicDecDefaultTabOptions)iTab;
                            }
                            else
                            {
                                try
                                {
                                    this.DefaultTab = (GraphicDecDefaultTabOptions)
                                        Enum.Parse(typeof(GraphicDecDefaultTabOptions), sVal);
                                }
                                catch { }
                            }
                            break;

                        case "ShowCustomerPricing":
                            this.ShowCustomerPricing = bool.Parse(sVal);
                            break;

                        case "CustomerPricingTabName":
                            this.CustomerPricingTabName = sVal;
                            break;

                        case "CustomerPricingLabelText":
                            // Goes through the setter, which trims the text and adds a colon, so
                            // "Your Price" becomes "Your Price:".
                            this.CustomerPricingLabelText = sVal;
                            break;

                        case "CustomerPricingMinValue":
                            // Parsed with the invariant culture. Empty text throws and ends the
                            // load.
                            this.CustomerPricingMinValue = float.Parse(sVal, useFormat);
                            break;

                        case "CustomerPricingMaxValue":
                            this.CustomerPricingMaxValue = float.Parse(sVal, useFormat);
                            break;

                        case "InvalidCustomerPriceMessage":
                            this.InvalidCustomerPriceMessage = sVal;
                            break;

                        case "InvalidCustomerPriceMessageForAnswers":
                            InvalidCustomerPriceMessageForAnswers = sVal;
                            break;

                        case "LoadingCustomerPriceMessageForAnswers":
                            LoadingCustomerPriceMessageForAnswers = sVal;
                            break;

                        case "ShowCustomerPriceDifferenceOnAnswers":
                            {
                                bool bTest;

                                if (bool.TryParse(
                                    sVal, out bTest))
                                {
                                    this.ShowCustomerPriceDifferenceOnAnswers = bTest;
                                }
                            }
                            break;
                        case "CanFinishAndNewWhenEditingLine":
                            this.CanFinishAndNewWhenEditingLine =
                                bool.Parse(sVal);
                            break;
                        case "PartsAnswerImageDisplayName":
                            this.PartsAnswerImageDisplayName =
                                sVal;
                            break;
                        case "FlankerCallWidthDimensionDisplayName":
                            m_sFlankerCallWidthDimensionDisplayName = sVal;
                            break;
                        case "InteriorCallWidthDimensionDisplayName":
                            m_sInteriorCallWidthDimensionDisplayName = sVal;
                            break;
                        case "UtilizeMD5DrawingHashCodes":
                            this.UtilizeMD5DrawingHashCodes =
                                bool.Parse(sVal);
                            break;
                        case "CallSizeGridAvailable":
                            this.m_bCallSizeGridAvailable = Boolean.Parse(sVal);
                            break;
                        case "DisallowAcceptingConfigurationIfPricingIsInvalid":
                            // Goes through the public setter, which stores the value unchanged.
                            this.DisallowAcceptingConfigurationIfPricingIsInvalid =
                                bool.Parse(sVal);
                            break;
                        case "CallSizeGridEgressIndicatorLocation":
                            // Enum.IsDefined matches case exactly. The case-insensitive parse that
                            // follows is therefore only reached with exact member names, and any
                            // other text keeps the earlier location.
                            if (Enum.IsDefined(typeof(CallSizeGridEgressIndicatorLocations),
                                sVal))
                            {
                                m_eCallSizeGridEgressIndicatorLocation = (CallSizeGridEgressIndicatorLocations)Enum.Parse(
                                    typeof(CallSizeGridEgressIndicatorLocations), sVal, true);
                            }
                            break;
                        case "ResolveADPStockUnitMatching":
                            this.ResolveADPStockUnitMatching =
                                bool.Parse(sVal);
                            break;
                        case "PKSetsStockUnitHash":
                            this.PKSetsStockUnitHash =
                                bool.Parse(sVal);
                            break;
                        case "DisplayPKUpdateUnansweredErrors":
                            this.DisplayPKUpdateUnansweredErrors =
                                bool.Parse(sVal);
                            break;
                        case "ParadigmMasterConnectionString":
                            this.ParadigmMasterConnectionString = sVal;
                            break;
                        case "NomenclatureBrandQuestionName":
                            NomenclatureBrandQuestionName = sVal;
                            break;
                        case "ShowPromotionalCustomerPricing":
                            this.ShowPromotionalCustomerPricing = bool.Parse(sVal);
                            break;
                        case "ShowConflictNotificationMessages":
                            ShowConflictNotificationMessages = bool.Parse(sVal);
                            break;
                        case "ApplyPreferencesBeforeCopyQuestions":
                            ApplyPreferencesBeforeCopyQuestions = bool.Parse(sVal);
                            break;
                        case "AllowDrawingPreviewGrilleType":
                            AllowDrawingPreviewGrilleType =
                                bool.Parse(sVal);
                            break;
                        case "AllowDrawingPreviewGrillePattern":
                            AllowDrawingPreviewGrillePattern =
                                bool.Parse(sVal);
                            break;
                        case "AllowDrawingPreviewGrillePatternQuestions":
                            AllowDrawingPreviewGrillePatternQuestions =
                                bool.Parse(sVal);
                            break;
                        case "AllowDrawingPreviewWindowFacing":
                            AllowDrawingPreviewWindowFacing =
                                bool.Parse(sVal);
                            break;
                        case "AllowDrawingPreviewDimensions":
                            AllowDrawingPreviewDimensions =
                                bool.Parse(sVal);
                            break;
                        case "AllowDrawingPreviewMullType":
                            AllowDrawingPreviewMullType =
                                bool.Parse(sVal);
                            break;
                        case "AllowDrawingPreviewMullValues":
                            AllowDrawingPreviewMullValues =
                                bool.Parse(sVal);
                            break;
                        case "AllowDrawingPreviewMullOption":
                            AllowDrawingPreviewMullOption =
                                bool.Parse(sVal);
                            break;
                        case "PredictConflictNotificationMessages":
                            PredictConflictNotificationMessages = bool.Parse(sVal);
                            break;
                        // A number is cast straight to the flags type, so it can hold combined
                        // options. Text is parsed ignoring case and may list members separated by
                        // commas. Text that parses as neither is ignored.
                        case "ConfiguratorTitleDisplayOptions":
                            int iOptions;
                            if (int.TryParse(sVal, out iOptions))
                            {
                                ConfiguratorTitleDisplayOptions = (TitleDisplayOptions)iOptions;
                            }
                            else
                            {
                                try
                                {
                                    ConfiguratorTitleDisplayOptions = (TitleDisplayOptions)
                                        Enum.Parse(typeof(TitleDisplayOptions), sVal, true);
                                }
                                catch { }
                            }
                            break;
                        case "PromptUserAboutUnsavedChangesWhenCancellingConfiguration":
                            PromptUserAboutUnsavedChangesWhenCancellingConfiguration = bool.Parse(sVal);
                            break;
                        case "SetSpecialOrderCommentsOnLineItemChildLines":
                            SetSpecialOrderCommentsOnLineItemChildLines = bool.Parse(sVal);
                            break;
                        case "IncludeGrilleQAVisibilityFlag":
                            IncludeGrilleQAVisibilityFlag =
                                bool.Parse(sVal);
                            break;
                        case "SQLiteBufferSettings":
                            // The whole attribute node is handed over for the settings object to
                            // read. It writes into the current instance, and Copy shares that
                            // instance with its source.
                            this.SQLiteBufferSettings.LoadSerialization(attribNode);
                            break;
                        case "SkipVerticalMullSyncOnSeriesChange":
                            SkipVerticalMullSyncOnSeriesChange = bool.Parse(sVal);
                            break;
                        case "UseSimplifiedDefaultFocus":
                            UseSimplifiedDefaultFocus = bool.Parse(sVal);
                            break;
                        case "UseRaptorDB":
                            UseRaptorDB = bool.Parse(sVal);
                            break;
                        case "CacheNFRCDataToFileSystem":
                            CacheNFRCDataToFileSystem = bool.Parse(sVal);
                            break;
                        case "ClearAnswersToBrand":
                            ClearAnswersToBrand = bool.Parse(sVal);
                            break;
                        case "ClearAnswersButtonText":
                            ClearAnswersButtonText = sVal;
                            break;
                        case "AllowLooks":
                            AllowLooks = bool.Parse(sVal);
                            break;
                        case "GenerateBOMDuringLeadTimeCalculation":
                            GenerateBOMDuringLeadTimeCalculation = bool.Parse(sVal);
                            break;
                        case "ClearAnswersButtonTooltip":
                            // The attribute spells Tooltip with a lower-case t, while the property
                            // is ClearAnswersButtonToolTip. Because matching is case-sensitive, a
                            // file that spells it "ClearAnswersButtonToolTip" is ignored.
                            ClearAnswersButtonToolTip = sVal;
                            break;
                        // Values outside 16..256 reset to 135 through the property setter. Text
                        // that does not parse is ignored.
                        case "ProductTreeImageSize":
                            int iImgSize;

                            if (Int32.TryParse(sVal, out iImgSize))
                            {
                                this.ProductTreeImageSize = iImgSize;
                            }

                            break;
                        case "EnableMarketingText":
                            this.m_bEnableMarketingText = Boolean.Parse(sVal);
                            break;
                        case "LimitNumberProductSearchResults":
                            // int.Parse: bad text ends the load. The reset value is 0.
                            this.LimitNumberProductSearchResults = int.Parse(sVal);
                            break;
                        case "ProductSearchImageDisplayType":
                            // sVal is already a string, so ToString returns it as it is.
                            // Enum.Parse is case-sensitive and throws on an unknown name.
                            this.ProductSearchImageDisplayType = (ProductSearchImageDisplayTypes)
                                Enum.Parse(typeof(ProductSearchImageDisplayTypes), sVal.ToString());
                            break;
                        case "ProductSearchPriceName":
                            this.ProductSearchPriceName = sVal;
                            break;
                        case "VisualizationText":
                            VisualizationText = sVal.ToString();
                            break;
                        case "AllowCopyAndMull":
                            this.AllowCopyAndMull = bool.Parse(sVal);
                            break;
                        case "AutoBuildAssessmentConfiguration":
                            this.AutoBuildAssessmentConfiguration = bool.Parse(sVal);
                            break;
                        case "ShowVisualizationDrawings":
                            bool bTestVal;
                            if (Boolean.TryParse(sVal,
                                out bTestVal))
                            {
                                ShowVisualizationDrawings =
                                    bTestVal;
                            }
                            break;
                        case "EnableAnswerImageHover":
                            bool bTestValue;
                            if (bool.TryParse(sVal, out bTestValue))
                            {
                                this.EnableAnswerImageHover =
                                    bTestValue;
                            }
                            break;
                        case "AnswerImageHoverDelay":
                            int delay;
                            // Negative delays are ignored as well as text that does not parse, so
                            // the delay stays 0 or more.
                            if (int.TryParse(sVal, out delay) && delay >= 0)
                            {
                                // For example, "-5" and "x" are both ignored, while "0" is stored.
                                this.AnswerImageHoverDelay =
                                    delay;
                            }
                            break;
                        case "MullNewUnitRadioText":
                            this.MullNewUnitRadioText =
                                sVal;
                            break;
                        case "MullNewUnitRadioToolTip":
                            this.MullNewUnitRadioToolTip =
                                sVal;
                            break;
                        case "CopyAndMullGroupedUnitsRadioText":
                            this.CopyAndMullGroupedUnitsRadioText =
                                sVal;
                            break;
                        case "CopyAndMullGroupedUnitsRadioToolTip":
                            this.CopyAndMullGroupedUnitsRadioToolTip =
                                sVal;
                            break;
                        case "CopyAndMullSingleUnitRadioText":
                            this.CopyAndMullSingleUnitRadioText =
                                sVal;
                            break;
                        case "CopyAndMullSingleUnitRadioToolTip":
                            this.CopyAndMullSingleUnitRadioToolTip =
                                sVal;
                            break;
                        case "IntegralUnitsNote":
                            this.IntegralUnitsNote =
                                sVal;
                            break;
                        case "ApplyDefaultsQuestionName":
                            ApplyDefaultsQuestionName = sVal;
                            break;
                        case "EnableGuidedProductSelection":
                            {
                                Boolean parsedValue;
                                // Text that does not parse keeps the earlier value.
                                if (Boolean.TryParse(sVal, out parsedValue))
                                {
                                    EnableGuidedProductSelection = parsedValue;
                                }
                                break;
                            }
                        case "Enable3DParametricDrawings":
                            {
                                Boolean parsedValue;
                                if (Boolean.TryParse(sVal, out parsedValue))
                                {
                                    Enable3DParametricDrawings = parsedValue;
                                }
                                break;
                            }
                        case "DefaultDrawingName":
                            DefaultDrawingName = sVal;
                            break;
                        case "DefaultDrawingDisplayOrder":
                            int defaultDrawingdisplayValue;
                            // Any integer, negative included, is accepted.
                            if (int.TryParse(sVal, out defaultDrawingdisplayValue))
                            {
                                DefaultDrawingDisplayOrder = defaultDrawingdisplayValue;
                            }
                            break;
                        case "DisableDefaultIcon":
                            {
                                bool bDisableDefaultIcon;

                                if (bool.TryParse(sVal, out bDisableDefaultIcon))
                                {
                                    DisableDefaultIcon = bDisableDefaultIcon;
                                }

                                break;
                            }
                        case "DefaultIconLegendText":
                            DefaultIconLegendText = sVal;
                            break;
                        case "DefaultIconTooltip":
                            DefaultIconTooltip = sVal;
                            break;
                        case "EnableSelectiveAnswerImageHover":
                            bool bValue;
                            if (bool.TryParse(sVal, out bValue))
                            {
                                this.EnableSelectiveAnswerImageHover =
                                    bValue;
                            }
                            break;
                        case "SaveStockUnitHashCode":
                            this.SaveStockUnitHashCode = Boolean.Parse(sVal);
                            break;
                        case "StepAutoAdvance":
                            this.StepAutoAdvance = bool.Parse(sVal);
                            break;
                        case "ShowLockedProductSelections":
                            Boolean bShowLockedProductSelections;
                            if (Boolean.TryParse(sVal, out bShowLockedProductSelections))
                            {
                                ShowLockedProductSelections = bShowLockedProductSelections;
                            }
                            break;
                        case "UnlockSpecialOrderQuestionOnApprovedLine":
                            Boolean bValue2;
                            if (Boolean.TryParse(sVal, out bValue2))
                            {
                                this.UnlockSpecialOrderQuestionOnApprovedLine =
                                    bValue2;
                            }
                            break;
                        // Attribute names that match no case, misspellings included, are skipped
                        // without notice.
                        default:
                            break;
                    }
                }
            }
        }

        /// <summary>
        /// Turns either a colour name or three comma-separated numbers into a Color. For example,
        /// "225,255,255" gives the RGB colour with alpha 255. Text without a comma goes to
        /// Color.FromName. Only the first two commas split the text, so a fourth part stays in the
        /// last piece and Convert.ToInt32 throws on it. Numbers outside 0..255 make FromArgb throw.
        /// </summary>
        private Color ConvertColorFromString(String Input)
        {
            Color color;

            // Whether the text contains a comma decides which format it is read as.
            int iFirstComma = Input.IndexOf(',');

            if (iFirstComma < 0)
            {
                // Color.FromName with a name that is not a known colour gives a colour whose ARGB
                // value is 0.
                color = Color.FromName(Input);
            }
            else
            {
                // Example: "225,255,255" has its commas at 3 and 7, giving "225", "255" and "255".
                // With only one comma this is -1, the length passed to Substring becomes negative,
                // and Substring throws.
                int iSecondComma = Input.IndexOf(',', iFirstComma + 1);
                // Convert.ToInt32 reads each part with the current culture, and spaces around a
                // part are allowed, so "225, 255, 255" works as well.
                color = Color.FromArgb(Convert.ToInt32(Input.Substring(0, iFirstComma)),
                    Convert.ToInt32(Input.Substring(iFirstComma + 1, iSecondComma
                        - iFirstComma - 1)), Convert.ToInt32(Input.Substring(iSecondComma + 1)));
            }

            return color;
        }

        /// <summary>
        /// Adds the DLL type whose enum name matches the text, ignoring case. Text that matches no
        /// member is ignored, and a type already in the list is not added twice.
        /// </summary>
        private void AddPKCacheExclusion(String PKDLLType)
        {
            // The DLL types are tried in enum order until one name matches.
            foreach (PKDLLTypes oPKDLLType in Enum.GetValues(typeof(PKDLLTypes)))
            {
                // The comparison ignores case under the current culture, so "advantage" matches
                // Advantage.
                if (PKDLLType.Equals(oPKDLLType.ToString(), StringComparison.CurrentCultureIgnoreCase))
                {
                    if (!this.PKCacheExclusion.Contains(oPKDLLType))
                    {
                        this.PKCacheExclusion.Add(oPKDLLType);
                    }
                    // Enum member names are unique, so the loop stops at the first match.
                    break;
                }
            }
        }
        #endregion
    }
}
