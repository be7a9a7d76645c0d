using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;

using WeltaRiaEditor.Data;
using ZALDETIA.Versioning;


namespace WeltaRiaEditor.PKScriptGenerator
{
    /// <summary>
    /// This contains basic classes that sets up paradigm plus script for simple rules.
    /// </summary>
    internal partial class SimpleRuleScriptGenerator
    {

        #region "Protected Variables"

        /// <summary>
        /// This is the variable name for Windows, Wraps and GrilleApps
        /// </summary>
        protected const string VAR_PTYPE = "iPType";
        /// <summary>
        /// variable name for shape
        /// </summary>
        protected const string VAR_SHAPE = "iShape";
        /// <summary>
        /// variable name for base product type
        /// </summary>
        protected const string VAR_BASEPTYPE = "iBasePType";
        /// <summary>
        /// variable name for series
        /// </summary>
        protected const string VAR_SERIES = "iSeriesID";
        /// <summary>
        /// variable name for grille application ID
        /// </summary>
        protected const string VAR_GAI = "iGAI";
        /// <summary>
        /// variable name for grille property ID
        /// </summary>
        protected const string VAR_GPI = "iGPI";
        /// <summary>
        /// variable name for window location
        /// </summary>
        protected const string VAR_WINLOC = "iWinLoc";
        /// <summary>
        /// Variable name for Product Configuration
        /// </summary>
        protected const string VAR_PCONF = "iPConf";
        /// <summary>
        /// This is the variable name for ShapeGroupTypeRadius boolean condition
        /// </summary>
        protected const string VAR_SHAPEGROUP_RADIUS = "bIsRadius";
        /// <summary>
        /// This is the variable name for ShapeGroupTypePolygon boolean condition
        /// </summary>
        protected const string VAR_SHAPEGROUP_POLY = "bIsPolygon";
        /// <summary>
        /// This is the variable name for ShapeGroupTypeNonRectPolygon boolean condition
        /// </summary>
        protected const string VAR_SHAPEGROUP_NONRECT = "bIsNonRectPolygon";
        /// <summary>
        /// variable name for Custom Sizing
        /// </summary>
        protected const string VAR_CSIZING = "iCustomSizing";
        /// <summary>
        /// variable name for subunit type ID
        /// </summary>
        protected const string VAR_SUTYPE = "iSUType";
        /// <summary>
        /// variable name for subunit name
        /// </summary>
        protected const string VAR_SUNAME = "sSUName";
        /// <summary>
        /// Variable name for mull option
        /// </summary>
        protected const string VAR_MULLOPTION = "sMullOption";
        /// <summary>
        /// variable name for mull height, in F format
        /// </summary>
        protected const string VAR_MULLHEIGHT = "fMullHeight";
        /// <summary>
        /// Variable name for mull width, in F format
        /// </summary>
        protected const string VAR_MULLWIDTH = "fMullWidth";
        /// <summary>
        /// Variable name for mull multiplier, in F format
        /// </summary>
        protected const string VAR_MULLVALUE = "fMullValue";
        /// <summary>
        /// variable name for mulling orientation
        /// </summary>
        protected const string VAR_MULLORIENTATION = "eMullOrientation";
        /// <summary>
        /// variable name for mull type, default or non-standard
        /// </summary>
        protected const string VAR_MULLTYPE = "eMullType";
        /// <summary>
        /// Variable name for mull length
        /// </summary>
        protected const string VAR_MULLLENGTH = "fMullLength";
        /// <summary>
        /// Variable name for mull thickness
        /// </summary>
        protected const string VAR_MULLTHICKNESS = "fMullThickness";

        /// <summary>
        /// Variable name for a window: oWindow
        /// </summary>
        protected const string VAR_WINDOW = "oWindow";
        /// <summary>
        /// Variable name for a wrap: oWrap
        /// </summary>
        protected const string VAR_WRAP = "oWrap";
        /// <summary>
        /// Variable name for grille app: ga
        /// </summary>
        protected const string VAR_GA = "ga";



        /// <summary>
        /// Parameter name for window - used in Window Filtering, where
        /// the first paramater is always this object reference.
        /// </summary>
        protected const string PARAM_WINDOW = "SourceWindow";
        /// <summary>
        /// Parameter name for the dictionary passed with certain rule types
        /// </summary>
        protected const string PARAM_DICTIONARY = "oDictionary";
        /// <summary>
        /// Params name for wrap
        /// </summary>
        protected const string PARAM_WRAP = "SourceWrap";
        /// <summary>
        /// Params name for grille app
        /// </summary>
        protected const string PARAM_GA = "SourceGA";
        /// <summary>
        /// Params name for GrilleApp or Wrap
        /// </summary>
        protected const string PARAM_COMMON = "SourceCommon";
        /// <summary>
        /// Params name for Mull
        /// </summary>
        protected const string PARAM_MULL = "SourceMull";

        /// <summary>
        /// Variable name for a mull: mull
        /// </summary>
        protected const string VAR_MULL = "mull";



        /// <summary>
        /// Variable name for the window properties array
        /// </summary>
        protected const string VAR_PROPS_WIN = "winProps";
        /// <summary>
        /// Variable name for the wrap properties array
        /// </summary>
        protected const string VAR_PROPS_WRAP = "wrapProps";
        /// <summary>
        /// Variable name for the grille app properties array
        /// </summary>
        protected const string VAR_PROPS_GA = "gaProps";
        /// <summary>
        /// Variable name for the sub-unit properties array
        /// </summary>
        protected const string VAR_PROPS_SUBUNIT = "subunitProps";
        /// <summary>
        /// Variable name for the mulling properties array
        /// </summary>
        protected const string VAR_PROPS_MULL = "mullProps";



        /// <summary>
        /// Variable used to store the result of a condition test (tmpCondition)
        /// </summary>
        protected const string VAR_CONDITION = "tmpCondition";

        /// <summary>
        /// Variable used as a temporary string (sTmp)
        /// </summary>
        protected const string VAR_TMPSTR = "sTmp";
        /// <summary>
        /// Variable used as a temporary width (fTmpWidth)
        /// </summary>
        protected const string VAR_TMPWIDTH = "fTmpWidth";
        /// <summary>
        /// Variable used as a temporary height (fTmpHeight);
        /// </summary>
        protected const string VAR_TMPHEIGHT = "fTmpHeight";
        /// <summary>
        /// Variable used as a temporary boolean (bTemp)
        /// </summary>
        protected const string VAR_TMPBOOL = "bTemp";
        /// <summary>
        /// Variable used as a temporary single (tempSingle) used commonly with glass code
        /// </summary>
        protected const string VAR_TEMPSINGLE = "tempSingle";


        /// <summary>
        /// use to concatenate two (or more) conditions
        /// </summary>
        protected const string AND_SCRIPT = " AndAlso ";


        /// <summary>
        /// use to indent once (4 spaces)
        /// </summary>
        internal const string INDENT_ONCE = "    ";


        /// <summary>
        /// This is the variable name for Windows, Wraps and GrilleApps, as string
        /// </summary>
        protected const string VAR_PTYPE_STRING = "sPType";
        /// <summary>
        /// variable name for shape, as string
        /// </summary>
        protected const string VAR_SHAPE_STRING = "sShape";
        /// <summary>
        /// variable name for base product type, as string
        /// </summary>					
        protected const string VAR_BASEPTYPE_STRING = "sBasePType";
        /// <summary>
        /// variable name for series, as string
        /// </summary>	
        protected const string VAR_SERIES_STRING = "sSeries";
        /// <summary>
        /// variable name for grille application ID, as string
        /// </summary>
        protected const string VAR_GA_STRING = "sGA";
        /// <summary>
        /// variable name for grille property ID, as string
        /// </summary>
        protected const string VAR_GP_STRING = "sGP";
        /// <summary>
        /// variable name for subunit type ID, as string
        /// </summary>
        protected const string VAR_SUTYPE_STRING = "sSUType";
        /// <summary>
        /// This is the variable name for the shape group type, as string
        /// </summary>
        protected const string VAR_SHAPETYPE_STRING = "sShapeType";
        /// <summary>
        /// variable name for product configuration, as string
        /// </summary>
        protected const string VAR_PRODUCTCONFIGURATION_STRING = "sPConf";

        #endregion

        #region "Question Setting Variables"
        /// <summary>
        /// this is the variable name for a windowset
        /// </summary>
        protected const string VAR_WINDOWSET = "windowSet";
        /// <summary>
        /// this is the variable name for a window group
        /// </summary>
        protected const string VAR_WINDOWGROUP = "windowGroup";
        /// <summary>
        /// Parameter name for a windowset - used in Question Setting, where
        /// the first paramater is always this windowSet reference.
        /// </summary>
        protected const string PARAM_WINDOWSET = "SourceWindowSet";
        /// <summary>
        /// Parameter name for a Window Group - used in Question Setting, where
        /// the first paramater is always this window group reference.
        /// </summary>
        protected const string PARAM_WINDOWGROUP = "SourceWindowGroup";
        /// <summary>
        /// Variable name for the window properties array
        /// </summary>
        protected const string VAR_PROPS_WS = "wsProps";
        /// <summary>
        /// Variable name for the Window Group properties array
        /// </summary>
        protected const string VAR_PROPS_WG = "wgProps";
        /// <summary>
        /// Variable used as the wrap width (fWrapWidth);
        /// </summary>
        protected const string VAR_WRAPWIDTH = "fWrapWidth";
        /// <summary>
        /// Variable used as the wrap height (fWrapHeight);
        /// </summary>
        protected const string VAR_WRAPHEIGHT = "fWrapHeight";
        /// <summary>
        /// Variable used as the window group width (fWGWidth);
        /// </summary>
        protected const string VAR_WGWIDTH = "fWGWidth";
        /// <summary>
        /// Variable used as the window group height (fWGHeight);
        /// </summary>
        protected const string VAR_WGHEIGHT = "fWGHeight";
        /// <summary>
        /// This is the variable name for Windows, Wraps and GrilleApps
        /// </summary>
        protected const string VAR_WSPTYPE = "iWSPType";
        /// <summary>
        /// variable name for shape
        /// </summary>
        protected const string VAR_WSSHAPE = "iWSShape";
        /// <summary>
        /// variable name for base product type
        /// </summary>
        protected const string VAR_WSBASEPTYPE = "iWSBasePType";
        /// <summary>
        /// variable name for series
        /// </summary>
        protected const string VAR_WSSERIES = "iWSSeries";
        /// <summary>
        /// Variable name for Product Configuration
        /// </summary>
        protected const string VAR_WSPCONF = "iWSPConf";
        /// <summary>
        /// This is the variable name for ShapeGroupTypeRadius boolean condition
        /// </summary>
        protected const string VAR_WS_SHAPEGROUP_RADIUS = "bWSIsRaduis";
        /// <summary>
        /// This is the variable name for ShapeGroupTypePolygon boolean condition
        /// </summary>
        protected const string VAR_WS_SHAPEGROUP_POLY = "bWSIsPolygon";
        /// <summary>
        /// This is the variable name for ShapeGroupTypeNonRectPolygon boolean condition
        /// </summary>
        protected const string VAR_WS_SHAPEGROUP_NONRECT = "bWSIsNonRectPolygon";
        /// <summary>
        /// This is the variable name for Windows, Wraps and GrilleApps, as string
        /// </summary>
        protected const string VAR_WSPTYPE_STRING = "sWSPType";
        /// <summary>
        /// variable name for shape, as string
        /// </summary>
        protected const string VAR_WSSHAPE_STRING = "sWSShape";
        /// <summary>
        /// variable name for base product type, as string
        /// </summary>					
        protected const string VAR_WSBASEPTYPE_STRING = "sWSBasePType";
        /// <summary>
        /// variable name for series, as string
        /// </summary>	
        protected const string VAR_WSSERIES_STRING = "sWSSeries";
        /// <summary>
        /// variable name for product configuration, as string
        /// </summary>
        protected const string VAR_WSPRODUCTCONFIGURATION_STRING = "sWSPConf";
        /// <summary>
        /// This is the variable name for the shape group type, as string
        /// </summary>
        protected const string VAR_WSSHAPETYPE_STRING = "sWSShapeType";

        #endregion

        #region "Constants for Window Filtering"


        /// <summary>
        /// This is a non-text character that is used prior to splitting and 
        /// removing the group function call parameter values
        /// </summary>
        protected const string CHAR_14 = "\u000E";

        /// <summary>
        /// This is a group function call parameter values, used after splitting
        /// the code after the CHAR_14 characters are stripped
        /// </summary>
        protected const string GROUP_FUNC_PARAM_VALUES = CHAR_14 + "GROUPFUNCPARAMDEF" + CHAR_14 ;
       
        /// <summary>
        /// Variable name for location of unit
        /// </summary>
        protected const string VAR_UNITNUMBER = "iUnit";
        /// <summary>
        /// Variable name for location of subunit
        /// </summary>
        protected const string VAR_SUBUNITNUMBER = "iSubUnit";
        /// <summary>
        /// Variable name for location of mull
        /// </summary>
        protected const string VAR_MULLNUMBER = "iMull";
        /// <summary>
        /// Variable name for location of windowset
        /// </summary>
        protected const string VAR_WINDOWSETNUMBER = "iWindowset";




        /// <summary>
        /// Variable name for all units and sub-units
        /// </summary>
        protected const string VAR_ALL_UNITS_AND_SUBUNITS = "m_lAllUnitsSubunits";
        /// <summary>
        /// Variable name for all units (just the type, not sub-units)
        /// </summary>
        protected const string VAR_ALL_UNITS = "m_lAllUnits";
        /// <summary>
        /// Variable name for the unit or sub-unit
        /// </summary>
        protected const string VAR_UNIT_AND_SUBUNITS = "m_lUnitSubunits";


        #endregion

        #region "General Rule Script Variables"
        /// <summary>
        /// Variable name for attribute 1
        /// </summary>
        protected const string VAR_ATTR1 = "sAttr1";
        /// <summary>
        /// Variable name for attribute 2
        /// </summary>
        protected const string VAR_ATTR2 = "sAttr2";
        /// <summary>
        /// Variable name for attribute 3
        /// </summary>
        protected const string VAR_ATTR3 = "sAttr3";

        /// <summary>
        /// Variable Name for Configurator Context
        /// </summary>
        protected const string VAR_CONFIGURATORCONTEXT = "iConfiguratorContext";

        /// <summary>
        /// "QAHistoryActions.Show"
        /// </summary>
        protected const string QAHISTORYACTIONS_SHOW = "QAHistoryActions.Show";
        /// <summary>
        /// "QAHistoryActions.Hide"
        /// </summary>
        protected const string QAHISTORYACTIONS_HIDE = "QAHistoryActions.Hide";
        /// <summary>
        /// "QAHistoryActions.InitialSet"
        /// </summary>
        protected const string QAHISTORYACTIONS_INITIALSET = "QAHistoryActions.InitialSet";
        /// <summary>
        /// "QAHistoryActions.SetDefaultAnswer"
        /// </summary>
        protected const string QAHISTORYACTIONS_SETDEFAULTANSWER = "QAHistoryActions.SetDefaultAnswer";
        /// <summary>
        /// Variable name for the glass list
        /// </summary>
        protected const string VAR_GLASS_LIST = "oGlassList";
        #endregion

        #region "Variables to Store Standard PK Version, for Conditional Generation"

        /// <summary>
        /// The Standard PK Version, for conditional code generation.
        /// </summary>
        protected string m_sStdPKVersion;
        /// <summary>
        /// The application version, for conditional code generation.
        /// </summary>
        protected string m_sAppVersion;
		
		
		#endregion
		
        #region "Properties and Events"

        /// <summary>
        /// This event is used when a status message is sent, to be
        /// shown in a status box if a status box is used
        /// </summary>
        public event StatusMessageHandler StatusMessage;

        /// <summary>
        /// The <see cref="ScriptGenerationParameters"/> object passed in at construction time.
        /// </summary>
        public ScriptGenerationParameters ScriptGenerationParameters
        {
            get;
            private set;
        }

        /// <summary>
        /// Indicates whether a dynamic NFRC Ratings rule exists in the script set, which requires 
        /// NFRC ratings from Paradigm+ to be force cached by checking it's existance in the product script generator
        /// </summary>
        public bool UsesDynamicNFRCRatingsTable 
        { 
            get;
            set;
        }


        #endregion
	
        #region "Variables"
		
        /// <summary>
        /// This is a counter used for generating unique variables.
        /// </summary>
        protected int m_iCounter;
        /// <summary>
        /// This is the string for indentation
        /// </summary>
		protected string m_sIndent;

        /// <summary>
        /// Indicates whether the Catalogue implements <see cref="PKInterface.PKInstance.IConfiguratorCustomization"/>
        /// 1 = yes, 0 = no (and default), -1 = unknown
        /// </summary>
		protected int m_iSupportsCustomFunctions;
        /// <summary>
        /// Indicates whether the catalog supports <see cref="PKInterface.PKInstance.IDetailDrawing"/>
        /// 1 = yes, 0 = no (and default), -1 = unknown
        /// </summary>
		protected int m_iSupportsDetailDrawings;

        /// <summary>
        /// This is the parameter string used for custom conditions, which
        /// includes the parameter name and others following it as required, like
        /// for example:
        /// new CustomSubUnitConditionParam(SourceSubUnit)
        /// </summary>
		protected string m_sCustomConditionParams;

        /// <summary>
        /// This is the parameter string used for custom actions, which
        /// includes the parameter name and others following it as required, like
        /// for example:
        /// new CustomGAOverrideActionParam(SourceGA, oDictionary)
        /// </summary>
		protected string m_sCustomActionParams;

        /// <summary>
        /// This is the container for variables custom conditions
        /// </summary>
		protected VariableContainerClass m_CustomConditionContainer;
        /// <summary>
        /// This is the container for variables custom calculations
        /// </summary>
		protected VariableContainerClass m_CustomCalculationContainer; 
		
		
        /// <summary>
        /// This container holds window variables
        /// </summary>
		protected WindowInfo m_WindowVariables;
        /// <summary>
        /// This container holds wrap variables
        /// </summary>
		protected WrapInfo m_WrapVariables;
        /// <summary>
        /// This container holds grille application variables
        /// </summary>
		protected GrilleAppInfo m_GAVariables;
        /// <summary>
        /// This container holds mull variables
        /// </summary>
        protected MullInfo m_MullVariables;
        /// <summary>
        /// This container holds slab variables (for doors and panels)
        /// </summary>
        protected WindowInfo m_SlabVariables;
        /// <summary>
        /// This container holds glass variables (for doors and panels)
        /// </summary>
        protected WindowInfo m_GlassVariables;
        /// <summary>
        /// This container holds stile variables (for doors and panels)
        /// </summary>
        protected WindowInfo m_StileVariables;
        /// <summary>
        /// This container holds intermediate stile variables (for doors and panels)
        /// </summary>
        protected WindowInfo m_IntStileVariables;
        /// <summary>
        /// This container holds rail variables (for doors and panels)
        /// </summary>
        protected WindowInfo m_RailVariables;
        /// <summary>
        /// This container holds intermediate rail variables (for doors and panels)
        /// </summary>
        protected WindowInfo m_IntRailVariables;
        /// <summary>
        /// This container holds wood panel variables (for doors and panels)
        /// </summary>
        protected WindowInfo m_WoodPanelVariables;
        /// <summary>
        /// This contains unit or subunit information
        /// </summary>
        protected WindowInfo m_UnitOrSubunitVariables;
        /// <summary>
        /// This contains sash variables - not for doors or panels
        /// </summary>
        protected WindowInfo m_SashVariables;

        #region "Question Setting Variables"
        /// <summary>
        /// This container holds window set variables
        /// </summary>
        protected WindowSetInfo m_WindowSetVariables;
        /// <summary>
        /// This container holds window group variables
        /// </summary>
        protected WindowGroupInfo m_WindowGroupVariables;


        #endregion



        #region "Local Script Variables"
        /// <summary>
        /// This variable is used to store Attribute 1 locally
        /// </summary>
		private ScriptVariable m_Attr1; 
		/// <summary>
        /// This variable is used to store Attribute 2 locally
        /// </summary>
        private ScriptVariable m_Attr2; 
		/// <summary>
        /// This variable is used to store Attribute 3 locally
        /// </summary>
        private ScriptVariable m_Attr3;

		/// <summary>
		/// Local, temporary string variable.
		/// </summary>
		private ScriptVariable m_TmpStr;
		/// <summary>
		/// Local, temporary width
		/// </summary>
		protected ScriptVariable m_TmpWidth;
		/// <summary>
		/// Local, temporary height
		/// </summary>
		protected ScriptVariable m_TmpHeight;
		/// <summary>
		/// Local, temporary single-precision floating point.
		/// </summary>
		protected ScriptVariable _tempSingle;



		#endregion

		#region "Data Access Layer Object"

		/// <summary>
		/// This is the object used to retreive data
		/// </summary>
		protected IEditorDataAccess _dataAccess;
        #endregion

        /// <summary>
        /// Cached value indicating whether sub-unit conditions use the unit grilles
        /// </summary>
        private bool? _subUnitConditionUsesUnitGrilles;

		#endregion

        #region "Rule Combination Variables"
        /// <summary>
        /// Counter used for rule combinations
        /// </summary>
        private int iRuleCombinationCounter = 1;
        #endregion

        #region "Constructors"

        /// <summary>
        /// This constuctor is called to generate rule scripts, since no Control is present to render the
        /// script.
        /// </summary>
        /// <param name="options">The script generation options detailing whether 
        /// a single script or multiple scripts are generated, and what to do
        /// if the full rule set contains rules not migrated or compiled.</param>
        /// <param name="dataAccess">The <see cref="IEditorDataAccess"/> data object
        /// used to retrieve the rules</param>
        public SimpleRuleScriptGenerator(GenerateScriptOptions options, IEditorDataAccess dataAccess)
        {
            this.Options = options;
            // The counter starts at FirstAutoGeneratedGroupID, a negative value, so these IDs
            // cannot clash with non-negative IDs coming from the Rule Builder UI.
            this.NextAutoGeneratedGroupID = FirstAutoGeneratedGroupID;
            _dataAccess = dataAccess;

            // This runs after _dataAccess is assigned, in case setting the functionality context
            // reads data.
            this.SetFunctionalityContext();
        }
        #endregion

        #region "Options and Member Functionality Variables"

        /// <summary>
        /// Options indicating whether the script generation should generate a single script or multiple scripts,
        /// or whether a non-empty unit catalog should throw an exception.
        /// </summary>
        protected GenerateScriptOptions Options
        {
            get;
            private set;
        }

        /// <summary>
        /// Returns the next Group ID used for automatically generated groups -- created by 
        /// Script generation, and not from the Rule Builder UI.
        /// </summary>
        private int NextAutoGeneratedGroupID
        {
            get;
            set;
        }

        /// <summary>
        /// The first Group ID used for automatically generated groups.
        /// </summary>
        private readonly int FirstAutoGeneratedGroupID = -2;
        #endregion

        #region "Common Code to Variables, Conditions, and Actions by Script Generators"

        /// <summary>
        /// This method clears all the settings in the class
        /// </summary>
        protected void Clear()
		{
			// An empty suffix gives container names such as "WindowInfo_", which differ from the
			// names built by the generator-specific calls.
			Clear("");
		}

        /// <summary>
        /// This method clears all the settings in the class, plus add suffix so variables are different for
        /// different object types
        /// </summary>
        /// <param name="Suffix">Suffix that extends the variable names</param>
        protected virtual void Clear(string Suffix)
		{
            // This overload always resets indentation as well.
            Clear(Suffix, true);
		}

        /// <summary>
        /// This method clears all the settings in the class, plus add suffix so variables are different for
        /// different object types
        /// </summary>
        /// <param name="Suffix">Suffix that extends the variable names</param>
        /// <param name="ResetIndentation">If true, the indentation is reset, if False (used in custom generation), indentation is not reset</param>
        protected virtual void Clear(string Suffix, bool ResetIndentation)
        {
            // The unique-variable counter restarts at 1, so generated variable names repeat
            // between runs but stay distinct within one.
            this.m_iCounter = 1;
            if (ResetIndentation)
            {
                // Indentation resets only when requested. Custom generation passes false so that
                // it keeps the caller's current nesting depth.
                this.m_sIndent = INDENT_ONCE;  //4 spaces
            }

            // Window containers take m_sStdPKVersion, so it must be assigned before Clear is
            // called. Otherwise the containers are built with whatever version value was last
            // stored.
            this.m_WindowVariables = new WindowInfo("WindowInfo_" + Suffix, VAR_PROPS_WIN, m_sStdPKVersion, this.SubUnitConditionUsesUnitGrilles);
            this.m_WrapVariables = new WrapInfo("WrapInfo_" + Suffix);
            this.m_GAVariables = new GrilleAppInfo("GrilleAppInfo_" + Suffix);
            this.m_MullVariables = new MullInfo("MullInfo_" + Suffix);


            this.m_SlabVariables = new WindowInfo("SlabInfo_" + Suffix, VAR_PROPS_SUBUNIT, m_sStdPKVersion, this.SubUnitConditionUsesUnitGrilles);
            this.m_GlassVariables = new WindowInfo("GlassInfo_" + Suffix, VAR_PROPS_SUBUNIT, m_sStdPKVersion, this.SubUnitConditionUsesUnitGrilles);
            this.m_StileVariables = new WindowInfo("StileInfo_" + Suffix, VAR_PROPS_SUBUNIT, m_sStdPKVersion, this.SubUnitConditionUsesUnitGrilles);
            this.m_IntStileVariables = new WindowInfo("IntStileInfo_" + Suffix, VAR_PROPS_SUBUNIT, m_sStdPKVersion, this.SubUnitConditionUsesUnitGrilles);
            this.m_RailVariables = new WindowInfo("RailInfo_" + Suffix, VAR_PROPS_SUBUNIT, m_sStdPKVersion, this.SubUnitConditionUsesUnitGrilles);
            this.m_IntRailVariables = new WindowInfo("IntRailInfo_" + Suffix, VAR_PROPS_SUBUNIT, m_sStdPKVersion, this.SubUnitConditionUsesUnitGrilles);
            this.m_WoodPanelVariables = new WindowInfo("WoodPanelInfo_" + Suffix, VAR_PROPS_SUBUNIT, m_sStdPKVersion, this.SubUnitConditionUsesUnitGrilles);
            this.m_SashVariables = new WindowInfo("SashInfo_" + Suffix, VAR_PROPS_SUBUNIT, m_sStdPKVersion, this.SubUnitConditionUsesUnitGrilles);
            // This is an alias of the window container, not a separate instance, so variables
            // registered through either field end up in the same generated script.
            this.m_UnitOrSubunitVariables = this.m_WindowVariables;
      
            this.m_WindowSetVariables = new WindowSetInfo("WindowSetInfo_" + Suffix, VAR_PROPS_WS, this.SubUnitConditionUsesUnitGrilles);
            this.m_WindowGroupVariables = new WindowGroupInfo("WindowGroupInfo_" + Suffix, VAR_PROPS_WG);


            this.m_Attr1 = new ScriptVariable(VAR_ATTR1, "String", StringInQuotes(""), "");
            this.m_Attr2 = new ScriptVariable(VAR_ATTR2, "String", StringInQuotes(""), "");
            this.m_Attr3 = new ScriptVariable(VAR_ATTR3, "String", StringInQuotes(""), "");

            this.m_TmpStr = new ScriptVariable(VAR_TMPSTR, "String", StringInQuotes(""), ""); 
            this._tempSingle = new ScriptVariable(VAR_TEMPSINGLE, "Single", "0.0f", "");
            this.m_TmpWidth = new ScriptVariable(VAR_TMPWIDTH, "Single", "0.0f", "");
            this.m_TmpHeight = new ScriptVariable(VAR_TMPHEIGHT, "Single", "0.0f", "");
            // Group IDs restart at FirstAutoGeneratedGroupID on every Clear, so automatically
            // generated group IDs are unique only within one generation run.
            this.NextAutoGeneratedGroupID = FirstAutoGeneratedGroupID;
        }
        #endregion

        #region "Window Settings"

        /// <summary>
        /// This is the method for Window Question Setting
        /// </summary>
        /// <param name="oStandardPKVersion">The standard PK version</param>
        /// <returns>The script components for window question setting</returns>
        public List<ScriptComponent> GenerateWindowSettingScript(Version oStandardPKVersion)
        {
            // Returns the variable containers followed by the main routine and any split-out
            // subroutines. The list is empty when there are no rules. On an old standard PK with
            // rules, an exception is thrown.
            List<ScriptComponent> oReturn = new List<ScriptComponent>(4);
            // Section to generate code relating to Window Settings

            Clear("WNS");
          

            // The custom condition and action hooks are bound to the window container and to
            // SourceWindow before any rule is generated. Rule generation reads these fields.
            m_CustomConditionContainer = m_WindowVariables;
            m_sCustomConditionParams = "new CustomWindowQuestionSettingConditionParam(SourceWindow)";
            m_sCustomActionParams = "new CustomWindowQuestionSettingActionParam(SourceWindow)";
            m_CustomCalculationContainer = m_WindowVariables;

            RuleDefinitionList rules = _dataAccess.GetFullRules(SimpleRuleTypes.WindowQuestionSetting);
            // Rules must be preprocessed before the empty check and before generation, because the
            // rule count and the order are taken from the processed list.
            PreprocessRules(rules);

            // since this rule type was introduced at a later version, 
            // only perform the rule generation if the version is high enough
            if (ApplicationVersioning.VersionGreaterThanOrEqualTo(oStandardPKVersion, ApplicationVersioning.CreateVersionFromText("3.5.1017.4")))
            {

                #region "Q&A Rule Script Generation - Versioned for >= 1017"

                #region "Declare Variables"

                StringBuilder ruleScript = new StringBuilder();
                StringBuilder innerRuleScript = new StringBuilder();
                string sMethodName;
                StringBuilder _parameters = new StringBuilder();
                StringBuilder sGSParams = new StringBuilder();
                StringBuilder _superfluousVarScript = new StringBuilder();
                Dictionary<string, StringBuilder> _functions = new Dictionary<string, StringBuilder>();
                List<ScriptComponent> subroutineList = new List<ScriptComponent>();
                #endregion

                #region "Script Generation"
                _parameters.Append(SimpleRuleScriptGenerator.PARAM_WINDOW);
                sGSParams.Append("SourceWindow As WeltaRia.AWindow");

                sMethodName = "WindowQuestionSetting";
                // The override returns a Boolean. rc starts from the base result, and each rule
                // group ORs its own result into it.
                ruleScript.AppendLine(m_sIndent + "Public Overrides Function " + sMethodName + "(ByVal SourceWindow As WeltaRia.AWindow) As Boolean");
                ruleScript.AppendLine(m_sIndent + "    Dim rc As Boolean = MyBase.WindowQuestionSetting(SourceWindow)");
                #region "handle empty catalog"
                // With no rules, nothing is emitted at all, not even the override, so the base
                // WindowQuestionSetting stays in effect. Filtering, by contrast, still emits a
                // stub.
                if (rules.Count == 0)
                {
                    oReturn.Clear();

                    return oReturn;
                }
                #endregion

                #region "Generate the script - check for window set settings"

                this.IncreaseIndent();
                ruleScript.AppendLine(m_sIndent + "If SourceWindow Is Nothing Then Return rc");


                // The CanViewQAScriptHistory setting is requested only for standard PK 1019.1.0.0
                // or later, which matches the HistoryEnabled gate further down.
                this.SetWrapGAppFromWindow(ruleScript,
                    false,
                    oStandardPKVersion,
                    "1019.1.0.0",
                    new List<string>() { "CanViewQAScriptHistory" });

                // Rule bodies go into innerRuleScript, separate from the header. That way
                // SetupVariables can add declarations to ruleScript after every variable the rules
                // use is known.
                this.GenerateRuleListFilterScript(innerRuleScript, rules, sMethodName, _functions, oStandardPKVersion);


                // This has to run after rule generation, because the rules register the variables
                // and parameters that it declares.
                SetupVariables(ruleScript, _parameters, sGSParams, _superfluousVarScript);
                #endregion

                #region "Return Complete Script"
                oReturn.Add(this.m_WindowVariables.ToScript());
                oReturn.Add(this.m_GAVariables.ToScript());
                oReturn.Add(this.m_WrapVariables.ToScript());
                oReturn.Add(this.m_WindowSetVariables.ToScript());
                // The window group container is emitted only if a rule actually referenced it. The
                // other containers are always emitted.
                if (this.m_WindowGroupVariables.Used)
                {
                    oReturn.Add(this.m_WindowGroupVariables.ToScript());
                }

                this.AppendReturnValueForQASettingRules(innerRuleScript,
                    rules);
                innerRuleScript.AppendLine(m_sIndent + "Return rc");

                this.DecreaseIndent();
                innerRuleScript.AppendLine(m_sIndent + "End Function");
                // The placeholder is replaced by the final parameter list now that SetupVariables
                // has completed _parameters, for example "SourceWindow" plus any added parameters.
                innerRuleScript.Replace(GROUP_FUNC_PARAM_VALUES, _parameters.ToString());

                #endregion

                #endregion

                #region "Generate Separate Subroutines"
                // This reset happens after the containers were added to oReturn, so the objects
                // already returned are not touched. Indentation goes back to one level for the
                // subroutine declarations.
                this.Clear();
                StringBuilder declareScript = new StringBuilder();
                IncreaseIndent();
                declareScript.AppendLine(m_sIndent + "Dim tmpCondition As Boolean");
                declareScript.AppendLine(m_sIndent + "Dim rc As Boolean");
                // Every split-out function receives the same header declarations, so a rule body
                // behaves the same whether it ends up inline or inside a subroutine.
                declareScript.AppendLine(m_sIndent + "Dim oWindow As AWindow = SourceWindow");


                //Add HistoryEnabled flag to the top
                if (ApplicationVersioning.VersionGreaterThanOrEqualTo(oStandardPKVersion,
													                      ApplicationVersioning.CreateVersionFromText("1019.1.0.0")))
                {
                    declareScript.AppendLine(m_sIndent + 
                                             "Dim HistoryEnabled As Boolean = Me.ParadigmPlusAppConfig.CanViewQAScriptHistory AndAlso Me.DebugMode");
                }
                
                declareScript.AppendLine(_superfluousVarScript.ToString());

                this.DecreaseIndent();
                // Each rule group with subrules becomes its own private Boolean function with the
                // same parameter signature as the main routine. Each one returns its local rc,
                // which the caller ORs in.
                foreach (KeyValuePair<string, System.Text.StringBuilder> pair in _functions)
                {
                    StringBuilder subRoutine = new StringBuilder();
                    subRoutine.Append(m_sIndent + "Private Function " + pair.Key + "(");
                    subRoutine.AppendLine(sGSParams.ToString() + ") As Boolean");
                    subRoutine.AppendLine(declareScript.ToString());
                    this.IncreaseIndent();
                    subRoutine.AppendLine(pair.Value.ToString());
                    subRoutine.AppendLine(m_sIndent + "Return rc");
                    this.DecreaseIndent();
                    subRoutine.AppendLine(m_sIndent + "End Function");

                    subroutineList.Add(new ScriptComponent(ScriptComponentTypes.Subroutine, subRoutine.ToString()));
                }

                // The placeholder is replaced again here, but it was already replaced earlier, so
                // this second pass finds nothing left to change.
                string totalRuleScript = ruleScript.Append(innerRuleScript.Replace(GROUP_FUNC_PARAM_VALUES,
                                                                                   _parameters.ToString())).ToString();


                oReturn.Add(new ScriptComponent(ScriptComponentTypes.Subroutine, totalRuleScript));

                if (subroutineList.Count > 0)
                {
                    foreach (ScriptComponent subroutine in subroutineList)
                    {
                        // Subroutine bodies were written with the placeholder before the parameter
                        // list was known, so it is resolved here.
                        subroutine.Script = subroutine.Script.Replace(
                                                GROUP_FUNC_PARAM_VALUES,
                                                _parameters.ToString());
                    }
                    oReturn.AddRange(subroutineList);
                }
                #endregion

                #endregion
            }
            else //elements but version is low -
            {
                // On an older standard PK, the presence of question setting rules is a hard error
                // rather than a silent skip.
                if (rules.Count > 0)
                    throw new System.ApplicationException("Question setting rules cannot be generated for standard PK before PK version 1017.4. Please update your standard PK to this version or later, or remove the question setting rules.");
            }

            return oReturn;
        }
        #endregion

        #region "Window Filtering"
        /// <summary>
        /// This is the method for Window Filtering
        /// </summary>
        public List<ScriptComponent> GenerateWindowFilterScript(Version oStandardPKVersion)
        {
            // Filtering always emits code, even with no rules, because the base call has to run so
            // that window automatic values are reset to true.
            List<ScriptComponent> oReturn = new List<ScriptComponent>(4);
            // Section to generate code relating to window filtering

            // Must still generate this section if no rules exist (must reset window
            // automatic values to true).

            Clear("WNF");

            m_CustomConditionContainer = m_WindowVariables;
            m_sCustomConditionParams = "new CustomWindowQuestionFilterConditionParam(SourceWindow)";
            m_sCustomActionParams = "new CustomWindowQuestionFilterActionParam(SourceWindow)";
            m_CustomCalculationContainer = m_WindowVariables;

            RuleDefinitionList rules = _dataAccess.GetFullRules(SimpleRuleTypes.WindowQAFilter);
            PreprocessRules(rules);
            
            //declare PN+ Paramters

            StringBuilder ruleScript = new StringBuilder();

            StringBuilder innerRuleScript = new StringBuilder();
            string sMethodName;


            StringBuilder _parameters = new StringBuilder();

            StringBuilder sGSParams = new StringBuilder();


            StringBuilder _superfluousVarScript = new StringBuilder();


            Dictionary<string, StringBuilder> _functions = new Dictionary<string, StringBuilder>();




            _parameters.Append(SimpleRuleScriptGenerator.PARAM_WINDOW);
            sGSParams.Append("SourceWindow As WeltaRia.AWindow");


            sMethodName = "WindowQuestionFiltering";
            // The main filter routine and every split-out filter subroutine carry the JIT caching
            // attribute.
            ruleScript.AppendLine(m_sIndent + "<WeltaRia.JitInPKCachingAttribute()> _");
            ruleScript.AppendLine(m_sIndent + "Public Overrides Sub " + sMethodName + "(ByVal SourceWindow As WeltaRia.AWindow)");
            ruleScript.AppendLine(m_sIndent + "    MyBase.WindowQuestionFiltering(SourceWindow)");
            #region "handle empty catalog - still generate the df"
            // With no rules, this emits an override that only calls the base routine, along with
            // the standard containers.
            if (rules.Count == 0)
            {
                ruleScript.AppendLine(m_sIndent + "End Sub");
                oReturn.Add(this.m_WindowVariables.ToScript());
                oReturn.Add(this.m_GAVariables.ToScript());
                oReturn.Add(this.m_WrapVariables.ToScript());
                oReturn.Add(this.m_WindowSetVariables.ToScript());
                if (this.m_WindowGroupVariables.Used)
                {
                    oReturn.Add(this.m_WindowGroupVariables.ToScript());
                }
                oReturn.Add(new ScriptComponent(ScriptComponentTypes.Subroutine, ruleScript.ToString()));
                return oReturn;
            }

            #endregion


            #region "If rules, generate the basic function - need to split it into another function"

            this.IncreaseIndent();

            // From here on, the generated code assumes SourceWindow is not null.
            ruleScript.AppendLine(m_sIndent + "If SourceWindow Is Nothing Then Exit Sub");


            this.SetWrapGAppFromWindow(ruleScript, 
                                        false, 
                                        oStandardPKVersion, 
                                        "1019.1.0.0",
                                        new List<string>(){"CanViewQAScriptHistory"});

            // Rule bodies are kept separate from the header, so SetupVariables can still add
            // declarations once all rules have been generated.
            this.GenerateRuleListFilterScript(innerRuleScript, rules, sMethodName, _functions, oStandardPKVersion);


            // This must follow rule generation, because the rules register the variables it
            // declares.
            SetupVariables(ruleScript, _parameters, sGSParams, _superfluousVarScript);
            oReturn.Add(this.m_WindowVariables.ToScript());
            oReturn.Add(this.m_GAVariables.ToScript());
            oReturn.Add(this.m_WrapVariables.ToScript());
            oReturn.Add(this.m_WindowSetVariables.ToScript());
            if (this.m_WindowGroupVariables.Used)
            {
                oReturn.Add(this.m_WindowGroupVariables.ToScript());
            }

            this.DecreaseIndent();

            innerRuleScript.AppendLine(m_sIndent + "End Sub");
            // The placeholder becomes the final parameter list, which SetupVariables has just
            // completed.
            innerRuleScript.Replace(GROUP_FUNC_PARAM_VALUES, _parameters.ToString());
            // This resets after the containers were captured in oReturn and brings indentation
            // back to one level for the subroutine declarations.
            this.Clear();



            StringBuilder declareScript = new StringBuilder();
            this.IncreaseIndent();
            declareScript.AppendLine(m_sIndent + "Dim tmpCondition As Boolean");
            declareScript.AppendLine(m_sIndent + "Dim oWindow as AWindow = Nothing");
            declareScript.AppendLine(m_sIndent + "oWindow = SourceWindow");

            //Add HistoryEnabled flag to the top
            if (ApplicationVersioning.VersionGreaterThanOrEqualTo(oStandardPKVersion, ApplicationVersioning.CreateVersionFromText("1019.1.0.0")))
            {
                declareScript.AppendLine(m_sIndent + "Dim HistoryEnabled As Boolean = Me.ParadigmPlusAppConfig.CanViewQAScriptHistory AndAlso Me.DebugMode");
            }
            declareScript.AppendLine(_superfluousVarScript.ToString());
            this.DecreaseIndent();

            // Each rule carrying subrules gets its own Sub. A filter Sub returns nothing, unlike
            // the Boolean setting functions.
            List<ScriptComponent> subroutineList = new List<ScriptComponent>();
            // All rules are in 1 function (if only 1 function), otherwise, split in multiple functions
            foreach (KeyValuePair<string, System.Text.StringBuilder> pair in _functions)
            {
                StringBuilder subRoutine = new StringBuilder();
                subRoutine.AppendLine(m_sIndent + "<WeltaRia.JitInPKCachingAttribute()> _");
                subRoutine.Append(m_sIndent + "Private Sub " + pair.Key + "(");
                subRoutine.AppendLine(sGSParams.ToString() + ")");
                this.IncreaseIndent();
                subRoutine.AppendLine(declareScript.ToString());
                subRoutine.AppendLine(pair.Value.ToString());
                this.DecreaseIndent();
                subRoutine.AppendLine(m_sIndent + "End Sub");


                subroutineList.Add(new ScriptComponent(ScriptComponentTypes.Subroutine, subRoutine.ToString()));
            }

            string totalRuleScript =  
                ruleScript.Append(  
                    innerRuleScript.Replace(GROUP_FUNC_PARAM_VALUES, 
                                            _parameters.ToString()))
                .ToString();


            oReturn.Add(new ScriptComponent(ScriptComponentTypes.Subroutine, totalRuleScript));

            if (subroutineList.Count > 0)
            {
                foreach (ScriptComponent subroutine in subroutineList)
                {
                    // Subroutine text was built before the parameter list was final, so the
                    // placeholder is resolved here.
                    subroutine.Script = subroutine.Script.Replace(
                                           GROUP_FUNC_PARAM_VALUES,
                                           _parameters.ToString());
                }
                    
                oReturn.AddRange(subroutineList);
            }

            #endregion


            return oReturn;

        }

        /// <summary>
        /// This method processes the rule list to generate the window filter rule script properly, including subgroup handling
        /// </summary>
        /// <param name="functionScript">The current function script.  Usually called with an empty stringbuilder</param>
        /// <param name="ruleList">The rule list, with rules, groups and subrules, if any</param>
        /// <param name="methodName">The current method name</param>
        /// <param name="functions">A Dictionaitonary of string, stringbuilder pairs, representing method names and associated scripts.
        /// The key = the method name, and the value = the stringbuilder representing the method's code</param>
        private void GenerateRuleListFilterScript(
                        StringBuilder functionScript,
                        RuleDefinitionList ruleList,
                        string methodName,
                        Dictionary<string, StringBuilder> functions,
                        Version oStandardPKVersion)
        {
            // Consecutive rules that share a condition are emitted under a single If tmpCondition
            // block. A new If opens only when the condition changes, so the input order decides
            // how rules get grouped.
            RuleDefinition currentRule = null;
            foreach (RuleDefinition rule in ruleList)
            {
                
                if (!(rule.SameCondition(currentRule)))
                {
                    // The previous block is closed before a new condition is opened. The first
                    // rule has nothing to close because currentRule is still null.
                    if (currentRule != null)
                    {
                        //close current condition/if
                        this.DecreaseIndent();
                        functionScript.AppendLine(m_sIndent + "End If");
                    }

                    // The generated condition code has to assign tmpCondition, because the If that
                    // follows tests it.
                    functionScript.Append(GenerateCondition(rule, oStandardPKVersion));

                    functionScript.AppendLine(m_sIndent + "If tmpCondition Then");
                        this.IncreaseIndent();
                                        
                }
                if (rule.HasActionForScripting)
                {
                    // Display property override rules bypass the rule type switch entirely.
                    if (DisplayPropertyOverrideRuleHelper.IsDisplayPropertyOverrideRule(rule.RuleType))
                    {
                        //Overrides are done immediately, no groups
                        this.GenerateOverrideAnswerAction(functionScript, rule, oStandardPKVersion);
                    }
                    else
                    {
                        switch (rule.RuleType)
                        {
                            case SimpleRuleTypes.WindowQuestionSetting:
                            case SimpleRuleTypes.DisableAnswerList:
                            case SimpleRuleTypes.DefaultAnswer:
                                #region "Set Attributes"
                                this.GenerateSettingAction(functionScript, rule, oStandardPKVersion);
                                

                                #endregion
                                break;

                            case SimpleRuleTypes.ViewDictionary:
                                #region "Set Dictionary"
                                this.GenerateSettingDictionaryForNFRC(functionScript, rule, oStandardPKVersion);
                                #endregion
                                break;

                            case SimpleRuleTypes.ViewQuestionAnswer:
                                #region "Set Step Set ID"

                                // Description is a blank in migrated rules
                                functionScript.AppendLine(this.GetDescriptionAsMultiLineCommment(rule));
                                // StepSetID is read through .Value, so a ViewQuestionAnswer rule
                                // without a step set ID throws during generation.
                                functionScript.AppendLine(m_sIndent + "Results.StepSetID = " + rule.ActionInformation.StepSetID.Value.ToString());

                                #endregion
                                break;

                            // Every rule type not listed above is handled as a filter action.
                            default:
                                this.GenerateFilterAction(functionScript, rule, oStandardPKVersion);
                                break;
                        }
                    }
                    
                }

                // This is updated before the subrule call is emitted, so the call sits inside the
                // current If block.
                currentRule = rule;

                //process the subrules after this rule
                if (rule.SubRules.Count > 0)
                {
                    StringBuilder subRuleFunctionScript = new StringBuilder();
                    string subMethodName = GetSubroutineName(methodName, rule);
                    functionScript.Append(this.GetSubroutineCallComment(rule, false));
                    switch (rule.RuleType)
                    {
                        case SimpleRuleTypes.WindowQuestionSetting:
                        case SimpleRuleTypes.DisableAnswerList:
                        case SimpleRuleTypes.DefaultAnswer:
                            // Setting rule types OR the group result into rc. The call is made
                            // first, so the group runs even when rc is already true.
                            functionScript.AppendLine(m_sIndent + "rc = " + subMethodName + "(" +
                                           GROUP_FUNC_PARAM_VALUES + ") OrElse rc" );
                            break;
                        case SimpleRuleTypes.ViewDictionary:
                            functionScript.AppendLine(m_sIndent + subMethodName + "(" +
                                           GROUP_FUNC_PARAM_VALUES + ")"  );
                            break;
                        default:
                            functionScript.AppendLine(m_sIndent + subMethodName + "(" +
                                           GROUP_FUNC_PARAM_VALUES + ")");
                            break;
                    }
                    // Add throws if two rules produce the same subroutine name, so
                    // GetSubroutineName has to give each rule a distinct name.
                    functions.Add(subMethodName, subRuleFunctionScript);
                    string originalIndentation = m_sIndent;
                    // The subrule body is indented at a fixed two levels (8 spaces) to match its
                    // place inside a generated function. The caller's indentation is saved and
                    // restored around the recursion.
                    m_sIndent = "        ";
                    // The parent method name is passed, not subMethodName, so nested subroutine
                    // names are built from the top-level method name.
                    GenerateRuleListFilterScript(
                        subRuleFunctionScript,
                        rule.SubRules, 
                        methodName, 
                        functions,
                        oStandardPKVersion);
                    m_sIndent = originalIndentation;
                }
            }
            // This closes the last open If. An empty list emits nothing, and the indentation comes
            // back to where it started.
            if (currentRule != null)
            {
                //close last condition
                this.DecreaseIndent();
                functionScript.AppendLine(m_sIndent + "End If");
            }
        }

        #endregion
    }
}
