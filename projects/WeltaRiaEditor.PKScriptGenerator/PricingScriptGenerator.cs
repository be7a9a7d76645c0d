/*
 * Turns stored price books and pricing rules into script text for the standard PK runtime,
 * returned as ScriptComponent pieces. For each price book, GeneratePricingScript emits a
 * ChoosePriceBook function, a SetupPriceRules subroutine that fills the price mod containers, and
 * a GeneratePriceMods region. That region walks the rules inside For loops chosen by each rule's
 * target price mod type and moves rule groups into separate subroutines. Rule bodies are generated
 * before declarations, because generating them sets the Used flags that decide what gets declared
 * or deleted. Placeholder tokens in subroutine calls are replaced with argument lists once those
 * lists are known.
 */
using TormeVex.Configuration.Interfaces;
using TormeVex.NameValue;
using WeltaRia.Data;
using WeltaRia.PKLibraryInterface;
using WeltaRiaEditor.Data;
using WeltaRiaEditor.PKToolsBusinessLogic;
using WeltaRiaEditor.PKToolsBusinessLogic.DAL;
using ZALDETIA.Versioning;
using System;
using System.Collections.Generic;
using System.Text;

namespace WeltaRiaEditor.PKScriptGenerator
{
    partial class PricingScriptGenerator : SimpleRuleScriptGenerator
    {
        // Some price mods, variables, and properties have special names which I use repeatedly in the code for this class. I keep a constant
        // name for each of those names here, rather than scattering string constants throughout the code. This lets me change the names
        // consistently throughout the code if necessary.
        private const String VAR_PRICEVAL = "fVal";

        /// <summary>
        /// Script name of the Dimension-typed temporary that m_TmpDim declares; it holds a
        /// looked-up dimension so the generated code can test it for Nothing before reading its
        /// Value.
        /// </summary>
        private const String VAR_TMPDIM = "oTmpD"; // String tmpDim

        // Either mull, subunit, window, or wrapping container
        private const String VAR_PMC_WIN = "winPMC";
        /// <summary>
        /// Name of the current subunit container in the generated script, set inside each subunit
        /// loop by WriteStartLoop and passed into subunit-group subroutines as a parameter.
        /// </summary>
        private const String VAR_PMC_SUBUNIT = "subPMC";
        /// <summary>
        /// Current mull container in the generated script, assigned on each pass of the standard
        /// mull loop.
        /// </summary>
        private const String VAR_PMC_MULL = "mullPMC";
        /// <summary>
        /// Unlike the other container names, this is the wrapping-level container itself and not a
        /// loop variable; common-level rules read and write it directly because no loop is opened
        /// for them.
        /// </summary>
        private const String VAR_PMC_WRAP = "m_CommonPriceMods";
        /// <summary>
        /// Current windowset container, assigned from the windowset container list at the top of
        /// each generated windowset loop.
        /// </summary>
        private const String VAR_PMC_WINDOWSET = "windowsetPMC";
        /// <summary>
        /// List of all windowset containers; SetupPriceRules loops over it to load the
        /// windowset-level price mods, and common-level rules read windowset values through it.
        /// </summary>
        private const String VAR_PMCLIST_WINDOWSET = "m_lWindowsetPriceMods";
        // The list of either mull, subunit, or window containers
        private const String VAR_PMCLIST_WIN = "m_lUnitPriceMods";
        /// <summary>
        /// List of all mull containers; its Count becomes the mull count in GeneratePriceMods, and
        /// common-level rules read mull values through it.
        /// </summary>
        private const String VAR_PMCLIST_MULL = "m_lMullPriceMods";
        
        // Custom CalcDropdown and ColumnLookupInfo objects
        private const String VAR_PROPSLIST_GA = "lGaInfos";
        /// <summary>
        /// Array of per-unit window property objects, one slot per window, filled once at the top
        /// of GeneratePriceMods and indexed by the unit loop index.
        /// </summary>
        private const String VAR_PROPSLIST_WIN = "lWinInfos";
        /// <summary>
        /// Array of per-mull property objects built from each mull container's ContainingMull; it
        /// is declared only when the mull variables are marked Used.
        /// </summary>
        private const String VAR_PROPSLIST_MULL = "lMullInfos";

        // Custom GlassDropdown and ColumnLookupInfo objects
        private const String VAR_PROPSLIST_GLASS = "lGlassInfos";
        /// <summary>
        /// Like the glass list above, each of these subunit arrays is jagged: one inner array per
        /// unit, sized to that unit's count of the matching subunit type, and indexed as
        /// list(iUnit)(iSubUnit).
        /// </summary>
        private const String VAR_PROPSLIST_SLAB = "lSlabInfos";
        private const String VAR_PROPSLIST_STILE = "lStileInfos";
        private const String VAR_PROPSLIST_INTSTILE = "lIntStileInfos";
        private const String VAR_PROPSLIST_RAIL = "lRailInfos";
        private const String VAR_PROPSLIST_INTRAIL = "lIntRailInfos";
        private const String VAR_PROPSLIST_WOODPANEL = "lWoodPanelInfos";

        // name of integer variable for total # of windows / mulls in order
        private const String VAR_COUNT_WIN = "iWindowCount";
        /// <summary>
        /// The counts are declared in GeneratePriceMods and passed to typeless subroutines, which
        /// open their own loops and therefore need the loop bounds.
        /// </summary>
        private const String VAR_COUNT_MULL = "iMullCount";
        /// <summary>
        /// Declared only when SupportsWindowsetPriceMods is true, matching the guard around every
        /// generated loop that reads it.
        /// </summary>
        private const String VAR_COUNT_WINDOWSET = "iWindowsetCount";

        // name of custom DropdownInfo for each windowset in the order
        private const String VAR_PROPSLIST_WS = "lWsInfos";

        // name of custom WindowDropdownInfo for each sash in the order
        private const String VAR_PROPSLIST_SASH = "lSashInfos"; 

        /// <summary>
        /// Holds the unit containers that belong to the current windowset, so windowset-level rules
        /// can read unit and subunit price mods of just that windowset; WriteStartLoop assigns it
        /// for each windowset.
        /// </summary>
        private const String VAR_PMC_WSWIN = "lwindowsetUnitPMC";
        private const String VAR_PMCLIST_WSWIN = "m_lWindowsetUnitPriceMods";

        // The TYPELESS...PARAMDEF is for Typeless price mods ONLY. A special case is required (in ReplaceGroupFunctionParameterInformation())
        // due to the fact that typeless price mods are always passed into the GeneratePriceMods() sub. However, GeneratePriceMods() is 
        // already passing price mods of a different type into the lower level sub-functions it calls (if this is what the user wants). So if
        // we didn't have this special case, we would be passing multiple instances of the same price mod into the various subfunctions.
        protected const String TYPELESS_GROUP_FUNC_PARAM_VALUES = "\x000ETYPELESSGROUPFUNCPARAMDEF\x000E";

        /// <summary>
        /// Tri-state caches: 0 means not yet checked, 1 supported and 2 not supported. The
        /// Supports... methods fill them on the first call, so the version text is parsed only
        /// once.
        /// </summary>
        private int m_iSupportsWindowsetPriceMods = 0;
        protected int m_iSupportsWindowGroupDimensions = 0;
        protected int m_iSupportsSubUnitDimensions = 0;

        // Variable names for use when running an IF condition inside a SWITCH LOOP
        private String m_sIUnit = "";
        private String m_sISubUnit = "";
        /// <summary>
        /// Subunit type expression such as SubUnitTypes.Glass, passed to the history call together
        /// with the subunit index.
        /// </summary>
        private String m_sSubUnitType = "";
        private String m_sIMull = "";
        /// <summary>
        /// Operator label recorded in pricing history when a rule replaces the value instead of
        /// combining it with an operator.
        /// </summary>
        private String VAR_SETVALUE = "=";
        /// <summary>
        /// Name of the script variable that holds a rule's own computed value before it is combined
        /// with the existing price mod value; history records it next to the combined result.
        /// </summary>
        private String VAR_RULEVAL = "fRuleVal";
        // Variables that may be declared in GeneratePriceMods

        private ScriptVariable m_TmpDim;
        private ScriptVariable m_Attr1;
        private ScriptVariable m_Attr2;
        private ScriptVariable m_Attr3;

        /// <summary>
        /// When true, SetupVariablesForPricing declares every price mod type and variable and no
        /// property class is deleted; when false, only what the rules marked Used is kept.
        /// </summary>
        private Boolean USE_ALL_VARIABLES_IN_GENERATEPRICEMODS = false;

        /// <summary>
        /// All state comes from the base generator; the per-pass fields are set up by Clear, which
        /// each generation method calls before building its script.
        /// </summary>
        public PricingScriptGenerator(GenerateScriptOptions options, IEditorDataAccess dataAccess) : base(options, dataAccess)
        {
        } // End public PricingScriptGenerator

        /// <summary>
        /// Clears (or initializes the first time) common variables used across pricing and other rule types.
        /// See base class definition of this method for details.
        /// </summary>
        /// <param name="Suffix"></param>
        protected override void Clear(String Suffix)
        {
            // The base state is reset first; the four variables below are then rebuilt as new
            // objects, so Used marks from an earlier pass do not carry over.
            base.Clear(Suffix);

            m_TmpDim = new ScriptVariable(VAR_TMPDIM, "Dimension", "", "");
            m_Attr1 = new ScriptVariable(VAR_ATTR1, "String", "", "");
            m_Attr2 = new ScriptVariable(VAR_ATTR2, "String", "", "");
            m_Attr3 = new ScriptVariable(VAR_ATTR3, "String", "", "");
        } // End Clear

        #region "Main Pricing Book Method"

        /// <summary>
        /// Builds the ChoosePriceBook_PB function for one price book. It returns the ID of the
        /// price book whose switch rule first matches, or this book's own ID when no rule matches
        /// or there are no windows. Conditions are evaluated against the first window only, and
        /// rule groups become private functions that return -1 when none of their rules match. The
        /// result holds the function plus five property-class components, each flagged for deletion
        /// when unused.
        /// </summary>
        private List<ScriptComponent> GenerateChoosePricebookScript(PriceBook pbook, Version oStandardPKVersion)
        {
            String sMethodName = null;

            StringBuilder sbGroupFunctionParamsList = new StringBuilder();  // This will store the parameter values
                                                                        // that get passed on to the group functions
            StringBuilder sbSubroutines = new StringBuilder();  // later this gets appended to the method to define the
                                                                // parameters of the group functions
            StringBuilder sbUtilityFunctions = new StringBuilder();

            // Maps each group function's name to the builder its body is generated into;
            // GenerateRuleListPriceBookScript adds entries while it recurses, and the functions
            // are written out after the main one.
            Dictionary<NameID, StringBuilder> dictAllSubFunctions = new Dictionary<NameID, StringBuilder>();

            List<ScriptComponent> lScript = new List<ScriptComponent>(4);

            // Resets shared generator state for this function before any rule is generated, using
            // a suffix built from the price book ID.
            Clear("ChoosePB" + pbook.sID);

            // The body goes into its own builder because the header's declarations depend on Used
            // flags that are only set while the body is generated.
            StringBuilder sbFunctionScript = new StringBuilder();
            StringBuilder sbFunctionHeaderScript = new StringBuilder();

            sMethodName = "ChoosePriceBook_PB" + pbook.sID;

            sbFunctionHeaderScript.AppendLine(m_sIndent + "Public Function " + sMethodName + "() As Integer");
            IncreaseIndent();
            // Loads this book's switch-price-book rules; PreprocessRules runs on them before any
            // script is generated from them.
            RuleDefinitionList rules = _dataAccess.GetFullRules(SimpleRuleTypes.SwitchPriceBook, pbook.ID, -1, null);
            PreprocessRules(rules);

            // With no switch rules, the function body is just the final Return, so no header
            // declarations are needed.
            if (rules.Count != 0)
            {
                // Generated guard: with no windows there is nothing to evaluate conditions on, so
                // the book keeps itself; it also keeps Windows(0) below from being read on an
                // empty list.
                sbFunctionHeaderScript.AppendLine(m_sIndent + "If m_Common.Windows.Count = 0 Then Return " + pbook.sID);
                // Generated before the declarations below, so that every condition it writes can
                // mark the property classes it touches as Used.
                GenerateRuleListPriceBookScript(sbFunctionScript, rules, sMethodName, pbook.ID, dictAllSubFunctions, oStandardPKVersion);

                sbFunctionHeaderScript.AppendLine();
                sbFunctionHeaderScript.AppendLine(m_sIndent + "Dim tmpCondition As Boolean");
                // Every condition runs against this first window; all the property objects below
                // are built from it or from its parents.
                sbFunctionHeaderScript.AppendLine(m_sIndent + "Dim oWindow as AWindow = m_Common.Windows(0)");
                if (m_GAVariables.Used)
                {
                    sbFunctionHeaderScript.Append(m_sIndent + "Dim gaProps As " + m_GAVariables.ClassName);
                    // When subunit conditions use unit grilles, the grille application may come
                    // from the window or its parent, so the GA properties are built from that call
                    // instead of from the window's own grille app.
                    if (SubUnitConditionUsesUnitGrilles)
                        sbFunctionHeaderScript.AppendLine(" = New " + m_GAVariables.ClassName + "(oWindow.GetGrilleAppFromThisOrParent())");
                    else
                        sbFunctionHeaderScript.AppendLine(" = New " + m_GAVariables.ClassName + "(oWindow.Grilleapp)");

                    // Each used property object adds its variable name to the call argument list
                    // and its typed definition to the group-function parameter list, in the same
                    // order, so positional arguments line up with the parameters.
                    sbGroupFunctionParamsList.Append(VAR_PROPS_GA);
                    sbSubroutines.Append("gaProps As " + m_GAVariables.ClassName);
                }
                if (m_WrapVariables.Used)
                {
                    sbFunctionHeaderScript.Append(m_sIndent + "Dim wrapProps As " + m_WrapVariables.ClassName);
                    sbFunctionHeaderScript.AppendLine(" = New " + m_WrapVariables.ClassName + "(oWindow.ParentWrapping)");

                    // A separator is added only when something precedes it, so neither list starts
                    // with a comma; with no used classes both stay empty and group functions take
                    // no parameters.
                    if (sbGroupFunctionParamsList.Length > 0) sbGroupFunctionParamsList.Append(", ");
                    sbGroupFunctionParamsList.Append(VAR_PROPS_WRAP);
                    if (sbSubroutines.Length > 0) sbSubroutines.Append(", ");
                    sbSubroutines.Append("wrapProps As " + m_WrapVariables.ClassName);
                } // End if (m_WrapVariables.Used)
                if (m_WindowVariables.Used)
                {
                    sbFunctionHeaderScript.Append(m_sIndent + "Dim winProps As " + m_WindowVariables.ClassName);
                    sbFunctionHeaderScript.AppendLine(" = New " + m_WindowVariables.ClassName + "(oWindow)");

                    if (sbGroupFunctionParamsList.Length > 0) sbGroupFunctionParamsList.Append(", ");
                    sbGroupFunctionParamsList.Append(VAR_PROPS_WIN);
                    if (sbSubroutines.Length > 0) sbSubroutines.Append(", ");
                    sbSubroutines.Append("winProps As " + m_WindowVariables.ClassName);
                } // End if (m_Window...


                if (m_WindowSetVariables.Used)
                {
                    sbFunctionHeaderScript.Append(m_sIndent + "Dim wsProps As " + m_WindowSetVariables.ClassName);
                    //NOTE:  If more than one Windowset is present, then this is really for the first window set only.
                    sbFunctionHeaderScript.AppendLine(" = New " + m_WindowSetVariables.ClassName + "(oWindow.ParentWindowset)");

                    if (sbGroupFunctionParamsList.Length > 0) sbGroupFunctionParamsList.Append(", ");
                    sbGroupFunctionParamsList.Append(VAR_PROPS_WS);
                    if (sbSubroutines.Length > 0) sbSubroutines.Append(", ");
                    sbSubroutines.Append("wsProps As " + m_WindowSetVariables.ClassName);
                } // End if (m_WindowSet...

                if (m_WindowGroupVariables.Used)
                {
                    sbFunctionHeaderScript.Append(m_sIndent + "Dim wgProps As " + m_WindowGroupVariables.ClassName);
                    //NOTE: If more than one window group is present, then this is really for the first window group only.
                    sbFunctionHeaderScript.AppendLine(" = New " + m_WindowGroupVariables.ClassName + "(oWindow.ParentWindowset.ParentWindowGroup)");

                    if (sbGroupFunctionParamsList.Length > 0) sbGroupFunctionParamsList.Append(", ");
                    sbGroupFunctionParamsList.Append(VAR_PROPS_WG);
                    if (sbSubroutines.Length > 0) sbSubroutines.Append(", ");
                    sbSubroutines.Append("wgProps As " + m_WindowGroupVariables.ClassName);
                } // End if (m_WindowGroup...
                
                // fVal only receives group-function results, so it is declared only when group
                // functions exist.
                if (dictAllSubFunctions.Count > 0) sbFunctionHeaderScript.AppendLine(m_sIndent + "Dim fVal As Integer");
                sbFunctionHeaderScript.AppendLine();

            } // End if (rules

            // Default return after all rule blocks: if no rule returned a book, the function
            // selects its own price book.
            sbFunctionScript.AppendLine(m_sIndent + "Return " + pbook.sID);

            // The indent goes back to function level for End Function; the group functions below
            // are written at this level too.
            DecreaseIndent();
            sbFunctionScript.AppendLine(m_sIndent + "End Function");

            // Every group function gets the same two declarations, built once here at one extra
            // indent level.
            StringBuilder sbSubFunction = new StringBuilder();
            IncreaseIndent();
            sbSubFunction.AppendLine(m_sIndent + "Dim tmpCondition As Boolean");
            sbSubFunction.AppendLine(m_sIndent + "Dim fVal As Integer");
            DecreaseIndent();
            // Each group function returns -1 when none of its rules returned a book, which the
            // caller's fVal > 0 test treats as no choice.
            foreach (NameID nidFunction in dictAllSubFunctions.Keys)
            {
                sbFunctionScript.AppendLine();
                // All group functions share one parameter list, since every condition reads the
                // same first-window property objects.
                sbFunctionScript.AppendLine(m_sIndent + "Private Function " + nidFunction.Name + "(" + sbSubroutines + ") As Integer");
                IncreaseIndent();
                sbFunctionScript.AppendLine(sbSubFunction.ToString());
                sbFunctionScript.AppendLine(dictAllSubFunctions[nidFunction].ToString());

                sbFunctionScript.AppendLine(m_sIndent + "Return -1");
                DecreaseIndent();
                sbFunctionScript.AppendLine(m_sIndent + "End Function");
            } // End foreach (NameID

            // The group-call placeholder appears only in the body builder, so it is replaced there
            // with the argument list, for example the GA and window property variable names when
            // both are used, before header and body are joined.
            sbFunctionHeaderScript.Append(sbFunctionScript.Replace(GROUP_FUNC_PARAM_VALUES, sbGroupFunctionParamsList.ToString()));

            ScriptComponent sc;

            // Component order is the function first, then the wrap, window, GA, windowset and
            // window group property classes; a class that no condition used stays in the list but
            // is flagged Delete.
            sc = new ScriptComponent(ScriptComponentTypes.Function, sbFunctionHeaderScript.ToString());
            lScript.Add(sc);
            sc = m_WrapVariables.ToScript();
            sc.Delete = !m_WrapVariables.Used;
            lScript.Add(sc);
            sc = m_WindowVariables.ToScript();
            sc.Delete = !m_WindowVariables.Used;
            lScript.Add(sc);
            sc = m_GAVariables.ToScript();
            sc.Delete = !m_GAVariables.Used;
            lScript.Add(sc);
            sc = m_WindowSetVariables.ToScript();
            sc.Delete = !m_WindowSetVariables.Used;
            lScript.Add(sc);
            sc = m_WindowGroupVariables.ToScript();
            sc.Delete = !m_WindowGroupVariables.Used;
            lScript.Add(sc);
            
            return lScript;
        } // End private ScriptComponent GenerateChoosePricebookScript

        /// <summary>
        /// Writes one condition and If block per rule into functionScript. A rule's action becomes
        /// a Return of its target price book ID. A rule with subrules gets a call to a new group
        /// function, whose body is generated recursively into its own builder and registered in
        /// functions. The call result is returned only when positive, so a group returning -1 lets
        /// the later rules be tried.
        /// </summary>
        private void GenerateRuleListPriceBookScript(StringBuilder functionScript, RuleDefinitionList ruleList,
                                                     String methodName, int targetID,
                                                     Dictionary<NameID, StringBuilder> functions, Version oStandardPKVersion)
        {
            foreach (RuleDefinition rule in ruleList)
            {
                // GenerateCondition writes the statements that set tmpCondition for this rule; the
                // If below tests it.
                functionScript.Append(GenerateCondition(rule, oStandardPKVersion));
                functionScript.AppendLine(m_sIndent + "If tmpCondition Then");
                IncreaseIndent();
                if (rule.HasActionForScripting)
                    functionScript.AppendLine(m_sIndent + "Return " + ((PricingRuleAction)rule.ActionInformation).TargetPriceBookID.ToString());
                if (rule.SubRules.Count > 0)
                {
                    StringBuilder sbNewSubroutine = new StringBuilder();
                    // Group function names must be unique, because Dictionary.Add below throws
                    // ArgumentException on a repeated key.
                    String sThisSubMethodName = GetSubroutineName(methodName, rule);
                    functionScript.Append(this.GetSubroutineCallComment(rule, false));
                    // The argument list is not known yet, so a placeholder is written here and
                    // replaced once all conditions have set their Used flags.
                    functionScript.AppendLine(m_sIndent + "fVal = " + sThisSubMethodName + "(" + GROUP_FUNC_PARAM_VALUES + ")");

                    functionScript.AppendLine();
                    functionScript.AppendLine(m_sIndent + "' Make sure the return price book is valid");
                    functionScript.AppendLine(m_sIndent + "If fVal > 0 Then");
                    functionScript.AppendLine(m_sIndent + "    Return fVal");
                    functionScript.AppendLine(m_sIndent + "End If");

                    // Registered before the recursive call, so nested groups are added to the same
                    // dictionary after their parent.
                    functions.Add(new NameID() { Name = sThisSubMethodName, ID = targetID }, sbNewSubroutine);

                    // Group-function bodies are always generated at a fixed indent, whatever the
                    // nesting depth of the caller; the caller's indent is restored afterwards.
                    String sOldIndent = m_sIndent;
                    m_sIndent = "        ";

                    GenerateRuleListPriceBookScript(sbNewSubroutine, rule.SubRules, methodName, targetID, functions, oStandardPKVersion);
                    m_sIndent = sOldIndent;
                } // End if SubRules
                // Closes the rule's If at the indent level that was active before it opened.
                DecreaseIndent();
                functionScript.AppendLine(m_sIndent + "End If");
            } // End foreach
        } // End private void GenerateRuleListPriceBookScript
        #endregion

        #region "Main Pricing Methods"
        /// <summary>
        /// Generates a subroutine containing the data required to be set before running the pricing rules themselves.
        /// </summary>
        /// <param name="pbook">The pricebook for which this data is being generated.</param>
        /// <param name="lAllMods"></param>
        /// <param name="standardPKVersion"></param>
        /// <returns></returns>
        private ScriptComponent GeneratePricingSetupScript(PriceBook pbook, PriceModList lAllMods, Version standardPKVersion)
        {
            // Writes SetupPriceRules_PB, which gives each price mod container in the generated
            // script a fresh list of this book's price mods of its level: the common container,
            // every windowset container, every unit container with its subunit containers, and
            // every mull container. Each list is created with a capacity equal to the number of
            // mods added to it. Throws NotSupportedException when the book mixes two kinds of mull
            // price mods.
            StringBuilder sbSub = new StringBuilder();

            sbSub.AppendLine(m_sIndent + "Public Sub SetupPriceRules_PB" + pbook.sID + "()");
            IncreaseIndent();
            // Get all the common-level price mods - these get used for checking PerWrapping rules
            PriceModList lPriceMods = lAllMods.GetByType(PriceModTypes.Common);
            if (lPriceMods.Count > 0)
            {
                // The capacity is the mod count, and one Add line per mod follows, each built by
                // GetNewScriptMod.
                sbSub.AppendLine(m_sIndent + "m_CommonPriceMods.lPriceMods = new ScriptPriceModList(" + lPriceMods.Count + ")");
                foreach (PriceMod pm in lPriceMods)
                {
                    sbSub.AppendLine(m_sIndent + "m_CommonPriceMods.lPriceMods.Add(" + GetNewScriptMod(pm, standardPKVersion) + ")");
                } // End foreach
            } // End if


            // Get all the windowset-level price mods - these get used for checking PerWindowset rules
            PriceModList lWsPriceMods = lAllMods.GetByType(PriceModTypes.Windowset);
            if (lWsPriceMods.Count > 0)
            {
                // Every windowset container receives the same list of mods; only the container
                // differs at run time.
                sbSub.AppendLine(m_sIndent + "For Each windowsetPMC As PriceModContainer In m_lWindowsetPriceMods");
                IncreaseIndent();
                if (lWsPriceMods.Count > 0)
                {
                    sbSub.AppendLine(m_sIndent + "windowsetPMC.lPriceMods = New ScriptPriceModList(" + lWsPriceMods.Count + ")");
                    foreach (PriceMod pm in lWsPriceMods)
                    {
                        sbSub.AppendLine(m_sIndent + "windowsetPMC.lPriceMods.Add(" + GetNewScriptMod(pm, standardPKVersion) + ")");
                    } // End foreach

                } // End if
                DecreaseIndent();
                sbSub.AppendLine(m_sIndent + "Next windowsetPMC");
            } // End if

            // Get all the unit-level price mods - these get used for checking PerUnit and subunit-related rules
            PriceModList lWinPriceMods = lAllMods.GetByType(PriceModTypes.Unit);
            PriceModList lGlassPriceMods = lAllMods.GetByType(PriceModTypes.Glass);
            PriceModList lSlabPriceMods = lAllMods.GetByType(PriceModTypes.Slab);
            PriceModList lStilePriceMods = lAllMods.GetByType(PriceModTypes.Stile);
            PriceModList lIntStilePriceMods = lAllMods.GetByType(PriceModTypes.IntermediateStile);
            PriceModList lRailPriceMods = lAllMods.GetByType(PriceModTypes.Rail);
            PriceModList lIntRailPriceMods = lAllMods.GetByType(PriceModTypes.IntermediateRail);
            PriceModList lWoodPriceMods = lAllMods.GetByType(PriceModTypes.WoodPanel);
            PriceModList lSashPriceMods = lAllMods.GetByType(PriceModTypes.Sash);
            // Any subunit type with at least one mod switches on the subunit part of the
            // unit-container loop.
            Boolean bSubUnitPriceMods = (lGlassPriceMods.Count != 0 || lSlabPriceMods.Count != 0 || lStilePriceMods.Count != 0 || lIntStilePriceMods.Count != 0 ||
                                         lRailPriceMods.Count != 0 || lIntRailPriceMods.Count != 0 || lWoodPriceMods.Count != 0
                                         || lSashPriceMods.Count != 0);
            // Unit containers are visited when there are unit mods or subunit mods, because
            // subunit containers are reached through their unit container.
            if ((lWinPriceMods.Count > 0) | (bSubUnitPriceMods))
            {
                if (bSubUnitPriceMods)
                {
                    // Capacity for the eight subunit types that may be added below; only the types
                    // that have mods are actually added.
                    int iSubTypeCount = 8;
                    // lSubTypes is declared only in this branch, and its only use,
                    // SetupSubunitHierarchy below, is written under the same condition.
                    sbSub.AppendLine(m_sIndent + "Dim lSubTypes As List(Of SubUnitTypes) = New List(Of SubUnitTypes)(" + iSubTypeCount + ")");
                    if (lGlassPriceMods.Count > 0) sbSub.AppendLine(m_sIndent + "lSubTypes.Add(SubUnitTypes.Glass)");
                    if (lSlabPriceMods.Count > 0) sbSub.AppendLine(m_sIndent + "lSubTypes.Add(SubUnitTypes.Slab)");
                    if (lStilePriceMods.Count > 0) sbSub.AppendLine(m_sIndent + "lSubTypes.Add(SubUnitTypes.Stile)");
                    if (lIntStilePriceMods.Count > 0) sbSub.AppendLine(m_sIndent + "lSubTypes.Add(SubUnitTypes.IntermediateStile)");
                    if (lRailPriceMods.Count > 0) sbSub.AppendLine(m_sIndent + "lSubTypes.Add(SubUnitTypes.Rail)");
                    if (lIntRailPriceMods.Count > 0) sbSub.AppendLine(m_sIndent + "lSubTypes.Add(SubUnitTypes.IntermediateRail)");
                    if (lWoodPriceMods.Count > 0) sbSub.AppendLine(m_sIndent + "lSubTypes.Add(SubUnitTypes.WoodPanel)");
                    if (lSashPriceMods.Count > 0) sbSub.AppendLine(m_sIndent + "lSubTypes.Add(SubUnitTypes.Sash)");
                } // End if

                // Unit and subunit setup share one loop over the unit containers; the subunit
                // lists are written inside it and refer to its pmc variable.
                sbSub.AppendLine(m_sIndent + "For Each pmc As PriceModContainer In m_lUnitPriceMods");
                IncreaseIndent();
                if (lWinPriceMods.Count > 0)
                {
                    sbSub.AppendLine(m_sIndent + "pmc.lPriceMods = New ScriptPriceModList(" + lWinPriceMods.Count + ")");
                    foreach (PriceMod pm in lWinPriceMods)
                    {
                        sbSub.AppendLine(m_sIndent + "pmc.lPriceMods.Add(" + GetNewScriptMod(pm, standardPKVersion) + ")");
                    } // End foreach
                } // End if (lWinPriceMods

                if (bSubUnitPriceMods)
                {
                    // Written before the subunit loops below, which iterate pmc.lSubUnits for each
                    // type; the hierarchy is given the list of types that have mods.
                    sbSub.AppendLine(m_sIndent + "pmc.SetupSubunitHierarchy(lSubTypes)");
                    // Each call writes nothing for an empty list, so only subunit types with mods
                    // get a loop.
                    this.GenerateSubunitPriceModsList(sbSub, lGlassPriceMods, standardPKVersion);
                    this.GenerateSubunitPriceModsList(sbSub, lSlabPriceMods, standardPKVersion);
                    this.GenerateSubunitPriceModsList(sbSub, lStilePriceMods, standardPKVersion);
                    this.GenerateSubunitPriceModsList(sbSub, lIntStilePriceMods, standardPKVersion);
                    this.GenerateSubunitPriceModsList(sbSub, lRailPriceMods, standardPKVersion);
                    this.GenerateSubunitPriceModsList(sbSub, lIntRailPriceMods, standardPKVersion);
                    this.GenerateSubunitPriceModsList(sbSub, lWoodPriceMods, standardPKVersion);
                    this.GenerateSubunitPriceModsList(sbSub, lSashPriceMods, standardPKVersion);
                } // End if
                DecreaseIndent();
                sbSub.AppendLine(m_sIndent + "Next pmc");
            } // End if (lMods.Count > 0)

            // Now get all the mull price mods; only one kind of mull price mod may be used per price book
            PriceModList lUnitToUnitMullPriceMods = lAllMods.GetByType(PriceModTypes.UnitToUnitMull);
            PriceModList lContinuousMullPriceMods = lAllMods.GetByType(PriceModTypes.Mull);
            PriceModList lMullPriceMods = lAllMods.GetByType(PriceModTypes.StandardMull);
            // Any two of the three mull kinds in the same book are rejected, while one kind alone
            // or none passes. For example, standard and continuous mull mods together fail the
            // third check.
            if (lUnitToUnitMullPriceMods.Count != 0 && lContinuousMullPriceMods.Count != 0)
                throw new NotSupportedException("Pricing rules do not support using both unit-to-unit and continuous mull type price mods within the same price book");
            if (lUnitToUnitMullPriceMods.Count != 0 && lMullPriceMods.Count != 0)
                throw new NotSupportedException("Pricing rules do not support using both unit-to-unit and standard mull type price mods within the same price book");
            if (lMullPriceMods.Count != 0 && lContinuousMullPriceMods.Count != 0)
                throw new NotSupportedException("Pricing rules do not support using both standard and continuous mull type price mods within the same price book");
            // Only standard mull mods are written into the mull containers here.
            if (lMullPriceMods.Count > 0)
            {
                sbSub.AppendLine(m_sIndent + "For Each pmc As PriceModContainer In m_lMullPriceMods");
                IncreaseIndent();
                sbSub.AppendLine(m_sIndent + "pmc.lPriceMods = New ScriptPriceModList(" + lMullPriceMods.Count + ")");
                foreach (PriceMod pm in lMullPriceMods)
                {
                    sbSub.AppendLine(m_sIndent + "pmc.lPriceMods.Add(" + GetNewScriptMod(pm, standardPKVersion) + ")");
                } // End foreach
                DecreaseIndent();
                sbSub.AppendLine(m_sIndent + "Next pmc");
            } // End if (lMullPriceMods

            DecreaseIndent();
            sbSub.AppendLine(m_sIndent + "End Sub");
            return new ScriptComponent(ScriptComponentTypes.Subroutine, sbSub.ToString());
        } // End GeneratePricingSetupScript

        /// <summary>
        /// Writes a loop over the current unit container's subunit containers of one type and loads
        /// each of them with the given mods. All mods in the list come from one GetByType call, so
        /// the first mod's type names the subunit list, and an empty list writes nothing. The
        /// generated loop refers to pmc, so it must be written inside the unit-container loop.
        /// </summary>
        private void GenerateSubunitPriceModsList(StringBuilder sb, PriceModList subunitMods, Version standardPKVersion)
        {
            if (subunitMods.Count > 0)
            {
                String sSubUnitType = GetSubUnitTypeString(subunitMods[0].Type);
                sb.AppendLine(m_sIndent + "For Each subpmc As PriceModContainer In pmc.lSubUnits(" + sSubUnitType + ")");
                IncreaseIndent();
                sb.AppendLine(m_sIndent + "subpmc.lPriceMods = New ScriptPriceModList(" + subunitMods.Count + ")");
                foreach (PriceMod pm in subunitMods)
                {
                    sb.AppendLine(m_sIndent + "subpmc.lPriceMods.Add(" + GetNewScriptMod(pm, standardPKVersion) + ")");
                } // End foreach
                DecreaseIndent();
                sb.AppendLine(m_sIndent + "Next subpmc");
            } // End if
        } // End GenerateSubunitPriceModsList


        /// <summary>
        /// Generates the script for all pricing rules (in all pricebooks).
        /// </summary>
        /// <param name="oStandardPKVersion"></param>
        /// <returns></returns>
        public List<ScriptComponent> GeneratePricingScript(Version oStandardPKVersion)
        {
            // Entry point for pricing: returns the imports followed, for each price book, by the
            // ChoosePriceBook components, the SetupPriceRules subroutine, a GeneratePriceMods
            // region and fourteen property-class components. The main sub declares its variables
            // through SetupVariablesForPricing only after its rule body is generated. Rule-group
            // subroutines are appended after the main sub, and their argument placeholders are
            // replaced at the end.
            ScriptComponent sc;
            String sMethodName = null;

            PriceBookList pbList = _dataAccess.GetPriceBooks();

            // Room for the imports plus the components generated for each price book
            List<ScriptComponent> lScript = new List<ScriptComponent>(2 + (pbList.Count * (14)));

            // Imports used by the generated components
            sc = new ScriptComponent(ScriptComponentTypes.Import, "Imports WeltaRia.PKLibrary.CommonConstants");
            lScript.Add(sc);
            sc = new ScriptComponent(ScriptComponentTypes.Import, "Imports System.Collections.Generic");
            lScript.Add(sc);

            foreach (PriceBook pbook in pbList)
            {
                // Tell the user what price book we are processing
                UpdateStatusMessage(String.Format(Strings.ProcessingPriceBookIdName, pbook.sID, pbook.Name));

                // Create the function that chooses which price book to use
                lScript.AddRange(GenerateChoosePricebookScript(pbook, oStandardPKVersion));

                // Clear runs again after the ChoosePriceBook function, so the Used flags that
                // function set do not decide which declarations GeneratePriceMods gets.
                Clear("PB" + pbook.sID);
                // The support records carry the book's price mods, custom calculations and lookup
                // tables; AssociatePricingRecords links them to the loaded rules before any script
                // is generated from those rules.
                RuleSupportRecords recordsPricingMods = _dataAccess.GetRuleSupportRecords(SimpleRuleTypes.Pricing, pbook.ID, null);
                RuleDefinitionList lMods = _dataAccess.GetFullRules(SimpleRuleTypes.Pricing, pbook.ID, -1, recordsPricingMods);
                RuleDefinition.AssociatePricingRecords( lMods, recordsPricingMods.PriceMods, recordsPricingMods.CustomCalculations, recordsPricingMods.RuleLookupTables );

                PreprocessRules(lMods);

                // Create a subroutine that sets up the price mods of this price book
                lScript.Add(GeneratePricingSetupScript(pbook, recordsPricingMods.PriceMods, oStandardPKVersion));

                StringBuilder sbFunctionScript = new StringBuilder();

                sbFunctionScript.AppendLine("#Region \"GeneratePriceMods_PB" + pbook.sID + "\"" );

                // The attribute line ends with a VB line continuation, so it applies to the Sub
                // declared on the next line; every generated pricing Sub gets it.
                sbFunctionScript.AppendLine(m_sIndent + "<WeltaRia.JitInPKCachingAttribute()> _");
                sbFunctionScript.AppendLine(m_sIndent + "Public Sub GeneratePriceMods_PB" + pbook.sID + "()");
                IncreaseIndent();

                sMethodName = "GeneratePriceMods_PB" + pbook.sID;

                // Typeless group subroutines, keyed by name; they receive loop bounds and arrays
                // because they open their own loops.
                Dictionary<String, StringBuilder> dictAllSubFunctions = new Dictionary<String, StringBuilder>();

                // These six strings stay null when the book has no rules; then no subroutines
                // exist, and the replacements below find no placeholders.
                String sIntTypeSubFunctionParams = null;
                String sIntTypeSubFunctionHeaderParamDefs = null;
                String sIntTypeSubFunctionVariableDefs = null;
                String sStringTypeSubFunctionParams = null;
                String sStringTypeSubFunctionHeaderParamDefs = null;
                String sStringTypeSubFunctionVariableDefs = null;
                // Group subroutines that run inside an already open loop of one price mod type;
                // they receive the current container and loop index.
                Dictionary<String, StringBuilder> dictStringTypeSubFunctions = new Dictionary<String, StringBuilder>();
                // This is a list of sub routine headers for the string-based type sub routines
                // Key is the subroutine name
                // Value contains the defintion of parameters passed INTO the sub routine
                Dictionary<String, String> dictStringTypeSubFunctionHeaders = new Dictionary<String, String>();

                // With no pricing rules, the main sub is empty apart from its End Sub.
                if (lMods.Count != 0)
                {
                    // Generated guard: GeneratePriceMods reads Windows(0) and lWinInfos(0) in
                    // several places, which needs at least one window.
                    sbFunctionScript.AppendLine(m_sIndent + "If m_Common.Windows.Count = 0 Then Exit Sub");
                    // Generate the actual pricing scripting
                    StringBuilder sbPriceModGeneratorScript = new StringBuilder();
                    // Rules go into a scratch builder first. Generating them marks the variables
                    // and property classes they use, SetupVariablesForPricing reads those marks to
                    // decide what to declare, and the body must follow those declarations.
                    GenerateRuleListPricingScript(sbPriceModGeneratorScript, lMods, PriceModTypes.None, sMethodName, dictStringTypeSubFunctions, dictStringTypeSubFunctionHeaders, dictAllSubFunctions, oStandardPKVersion);

                    // Writes the declarations and the per-window setup loop into the main sub, and
                    // returns the parameter and declaration strings used for the group subroutines
                    // below.
                    SetupVariablesForPricing(sbFunctionScript, recordsPricingMods.PriceMods, out sIntTypeSubFunctionParams, out sIntTypeSubFunctionHeaderParamDefs, out sIntTypeSubFunctionVariableDefs, out sStringTypeSubFunctionParams, out sStringTypeSubFunctionHeaderParamDefs, out sStringTypeSubFunctionVariableDefs);
                    sbFunctionScript.Append(sbPriceModGeneratorScript);
                    sbPriceModGeneratorScript = null;
                } // End if (lMods
                DecreaseIndent();
                sbFunctionScript.AppendLine(m_sIndent + "End Sub");
                
                // Typeless subroutines take the loop-bound parameter list and declare their own
                // loop variables, since their rules open their own loops.
                foreach (KeyValuePair<String, StringBuilder> kvp in dictAllSubFunctions)
                {
                    sbFunctionScript.AppendLine(m_sIndent + "<WeltaRia.JitInPKCachingAttribute()> _");
                    sbFunctionScript.AppendLine(m_sIndent + "Private Sub " + kvp.Key + "(" + sIntTypeSubFunctionHeaderParamDefs + ")");

                    sbFunctionScript.AppendLine(sIntTypeSubFunctionVariableDefs);
                    sbFunctionScript.AppendLine(kvp.Value.ToString());
                    sbFunctionScript.AppendLine(m_sIndent + "End Sub");
                } // End foreach

                // Type-specific headers join the shared property parameters with the group's own
                // ones; the group part starts with a comma, so the two concatenate directly. For
                // example, a unit group adds ", winPMC As PriceModContainer, iUnit As Integer"
                // after the shared list.
                foreach (KeyValuePair<String, StringBuilder> kvp in dictStringTypeSubFunctions)
                {
                    sbFunctionScript.AppendLine();
                    sbFunctionScript.Append(m_sIndent + "Private Sub " + kvp.Key + "(");
                    sbFunctionScript.Append(sStringTypeSubFunctionHeaderParamDefs);
                    sbFunctionScript.AppendLine(dictStringTypeSubFunctionHeaders[kvp.Key] + ")");

                    sbFunctionScript.AppendLine(sStringTypeSubFunctionVariableDefs);
                    sbFunctionScript.AppendLine(kvp.Value.ToString());
                    sbFunctionScript.AppendLine(m_sIndent + "End Sub");
                } // End foreach
                sbFunctionScript.AppendLine("#End Region 'GeneratePriceMods_PB" + pbook.sID );
                // Both placeholders are replaced only after all subroutines are in the builder,
                // since calls to them appear in the main sub and in other subroutines.
                sbFunctionScript.Replace(GROUP_FUNC_PARAM_VALUES, sStringTypeSubFunctionParams);
                sbFunctionScript.Replace(TYPELESS_GROUP_FUNC_PARAM_VALUES, sIntTypeSubFunctionParams);

                sc = new ScriptComponent(ScriptComponentTypes.Region, sbFunctionScript.ToString());
                lScript.Add(sc);
                // Variable classes are deleted from the script when they are not needed
                sc = m_WrapVariables.ToScript();
                // Wrap, mull, subunit and window group classes are kept only when used. Window, GA
                // and windowset classes are kept whenever there is a rule, because
                // SetupVariablesForPricing declares winProps, gaProps and wsProps whenever it
                // runs.
                sc.Delete = !USE_ALL_VARIABLES_IN_GENERATEPRICEMODS && !m_WrapVariables.Used;
                lScript.Add(sc);
                sc = m_MullVariables.ToScript();
                sc.Delete = !USE_ALL_VARIABLES_IN_GENERATEPRICEMODS && !m_MullVariables.Used;
                lScript.Add(sc);
                sc = m_WindowVariables.ToScript();
                sc.Delete = !USE_ALL_VARIABLES_IN_GENERATEPRICEMODS && (lMods.Count == 0);
                lScript.Add(sc);
                sc = m_GAVariables.ToScript();
                sc.Delete = !USE_ALL_VARIABLES_IN_GENERATEPRICEMODS && lMods.Count == 0;
                lScript.Add(sc);
                sc = m_SlabVariables.ToScript();
                sc.Delete = !USE_ALL_VARIABLES_IN_GENERATEPRICEMODS && !m_SlabVariables.Used;
                lScript.Add(sc);
                sc = m_GlassVariables.ToScript();
                sc.Delete = !USE_ALL_VARIABLES_IN_GENERATEPRICEMODS && !m_GlassVariables.Used;
                lScript.Add(sc);
                sc = m_StileVariables.ToScript();
                sc.Delete = !USE_ALL_VARIABLES_IN_GENERATEPRICEMODS && !m_StileVariables.Used;
                lScript.Add(sc);
                sc = m_IntStileVariables.ToScript();
                sc.Delete = !USE_ALL_VARIABLES_IN_GENERATEPRICEMODS && !m_IntStileVariables.Used;
                lScript.Add(sc);
                sc = m_RailVariables.ToScript();
                sc.Delete = !USE_ALL_VARIABLES_IN_GENERATEPRICEMODS && !m_RailVariables.Used;
                lScript.Add(sc);
                sc = m_IntRailVariables.ToScript();
                sc.Delete = !USE_ALL_VARIABLES_IN_GENERATEPRICEMODS && !m_IntRailVariables.Used;
                lScript.Add(sc);
                sc = m_WoodPanelVariables.ToScript();
                sc.Delete = !USE_ALL_VARIABLES_IN_GENERATEPRICEMODS && !m_WoodPanelVariables.Used;
                lScript.Add(sc);
                sc = m_SashVariables.ToScript();
                sc.Delete = !USE_ALL_VARIABLES_IN_GENERATEPRICEMODS && !m_SashVariables.Used;
                lScript.Add(sc);
                sc = m_WindowSetVariables.ToScript();
                sc.Delete = !USE_ALL_VARIABLES_IN_GENERATEPRICEMODS && (lMods.Count == 0);
                lScript.Add(sc);
                sc = m_WindowGroupVariables.ToScript();
                sc.Delete = !USE_ALL_VARIABLES_IN_GENERATEPRICEMODS && !m_WindowGroupVariables.Used;
                lScript.Add(sc);
            } // End foreach (book

            return lScript;
        } // End GeneratePricingScript

        /// <summary>
        /// Writes the statements for one rule's action: the rule description, the source value into
        /// fVal, an optional multiplier and adder, the combination with the target's current value,
        /// optional rounding, and then the Set call and a history call. Exactly one source branch
        /// runs, tested in the order shown; with none configured, fVal starts at zero so the
        /// multiplier and adder still apply. Custom actions write no Set call and record their
        /// history inside their own branch.
        /// </summary>
        private void GeneratePricingAction(StringBuilder sb, RuleDefinition ruleDef, Version standardPKVersion)
        {
            PricingRuleAction ruleAction = ruleDef.ActionInformation as PricingRuleAction;

            // Throws NotImplementedException for a target type that has no container, before
            // anything is written.
            String sPriceModContainerName = GetPriceModContainerName(ruleAction.TargetPriceMod.Type);
            Boolean saveHistory = true;

            sb.AppendLine( this.GetDescriptionAsMultiLineCommment( ruleDef ) );

            if (ruleAction.ValuePriceMod != null)
            {
                GeneratePricingActionPriceMod(sb, ruleAction.ValuePriceMod, ruleAction.ValuePriceModProperty, ruleAction.TargetPriceMod, ruleAction.TargetPriceModProperty);
            }
            else if (ruleAction.ValuePricingVariable != null)
            {
                GeneratePricingActionCalculation(sb, ruleAction.ValuePricingVariable, ruleAction.TargetPriceMod);
            }
            else if (ruleAction.ValueStandardPricingVariable != StandardCalculations.NotSet)
            {
                GeneratePricingActionStandardValue(sb, ruleAction.ValueStandardPricingVariable, ruleAction.TargetPriceMod, standardPKVersion);
            }
            else if (ruleAction.CustomValueFunction != null)
            {
                // Custom value functions need library support, checked by SupportsCustomFunctions;
                // otherwise generation stops with NotSupportedException naming the rule ID.
                if (!this.SupportsCustomFunctions())
                    throw new NotSupportedException("One or more of your rules uses a custom value function. Custom functions are not supported by your version of the standard PK libraries. Contact FENMERO to get an updated version of the standard PK libraries. (rule ID " + ruleDef.RuleID.ToString() + ")");
                // The custom value function receives the target's container and the price book ID,
                // and its result becomes the source value.
                sb.Append(m_sIndent + "fVal = CustomValue(" + StringInQuotes(ruleAction.CustomValueFunction.Name));
                sb.AppendLine(", new CustomPricingValueParam(" + GetPriceModContainerName(ruleAction.TargetPriceMod.Type) + ", m_iPriceBookID))");
            }
            else if ( ruleAction.CustomAction != null )
            {
                if ( !this.SupportsCustomFunctions() )
                    throw new NotSupportedException( "One or more of your rules uses a custom value function. Custom functions are not supported by your version of the standard PK libraries. Contact FENMERO to get an updated version of the standard PK libraries. (rule ID " + ruleDef.RuleID.ToString() + ")" );
                sb.Append( m_sIndent + "CustomAction(" + StringInQuotes( ruleAction.CustomAction.Name ) );
                sb.AppendLine( ", new CustomPricingActionParam(" + StringInQuotes( ruleAction.TargetPriceMod.Name ) + ", " + GetPriceModContainerName( ruleAction.TargetPriceMod.Type ) + ", m_iPriceBookID))" );
                // A custom action produces no rule value of its own, so fRuleVal is set to zero
                // for the history call.
                sb.AppendLine( m_sIndent + VAR_RULEVAL + " = 0" );
                // History calls are written only when the library version text is set and is at or
                // above the threshold in the code.
                if (!string.IsNullOrEmpty(m_sStdPKVersion) && ApplicationVersioning.VersionGreaterThanOrEqualTo(ApplicationVersioning.CreateVersionFromText(m_sStdPKVersion), ApplicationVersioning.CreateVersionFromText("3.5.1015.4")))
                {
                    // The custom action name is passed in the operator position, so history
                    // records the action name as the operation.
                    AddPricingHisotry(sb, ruleDef, ruleAction.CustomAction.Name, sPriceModContainerName, true);
                }
                // The custom action does the setting itself, so the Set call and the history call
                // at the end are skipped.
                saveHistory = false;
            }
            else if (ruleAction.ValuePricingLookup != null)
            {
                GeneratePricingActionLookup(sb, ruleAction.ValuePricingLookup, ruleAction.TargetPriceMod, standardPKVersion);
            }
            else if (!string.IsNullOrWhiteSpace(ruleAction.DiscountName))
            {
                GenerateDiscountLookupAction(sb, ruleAction.DiscountName, ruleAction.DiscountDefaultValue, standardPKVersion);
            }
            else if(!string.IsNullOrWhiteSpace(ruleAction.PromotionDiscountName))
            {
                GeneratePromotionDiscountLookupAction(sb, ruleAction.TargetPriceMod,
                    ruleAction.MultipleDiscountOption, ruleAction.PromotionDiscountName,
                    ruleAction.PromotionDefaultValue, standardPKVersion);
            }
            else
            {
                // There was no source value configured, so we just set the source value to zero. That way
                // any multiplier and/or adder can still act on the source value
                sb.AppendLine(m_sIndent + "fVal = 0.0F");
            } // End else

            // Scale, then offset: VB evaluates the multiplication first, so multiplier 2 and adder
            // 5 on a source of 10 give 10 * 2 + 5 = 25.
            if (ruleAction.MultiplierExists || (ruleAction.Adder != 0.0))
            {
                sb.Append(m_sIndent + "fVal = fVal");
                if (ruleAction.MultiplierExists) sb.Append(" * " + FloatConstant(ruleAction.Multiplier));
                if (ruleAction.Adder != 0.0) sb.Append(" + " + FloatConstant(ruleAction.Adder));
                sb.AppendLine();
            } // End if

            // fRuleVal keeps the rule's own value before it is combined with the existing price
            // mod value below; custom actions have already set it to zero.
            if (ruleAction.CustomAction == null)
                sb.AppendLine( m_sIndent + VAR_RULEVAL + " = fVal" );

            String sOperator = null;
            Boolean bQuantity = false;
            // Maps the action to an operator; the Quantity actions read the target's quantity
            // instead of its value. Any other action leaves sOperator null, so fVal replaces the
            // target value as it is.
            switch (ruleAction.Action)
            {
                case SRActions.TimesEquals:
                    sOperator = "*";
                    break;
                case SRActions.DivideEquals:
                    sOperator = "/";
                    break;
                case SRActions.PlusEquals:
                    sOperator = "+";
                    break;
                case SRActions.MinusEquals:
                    sOperator = "-";
                    break;
                case SRActions.PlusQuantity:
                    bQuantity = true;
                    sOperator = "+";
                    break;
                case SRActions.MinusQuantity:
                    bQuantity = true;
                    sOperator = "-";
                    break;
                case SRActions.TimesQuantity:
                    bQuantity = true;
                    sOperator = "*";
                    break;
                case SRActions.DivideQuantity:
                    bQuantity = true;
                    sOperator = "/";
                    break;
                default:
                    sOperator = null;
                    break;
            } // End switch

            String sGetMethodName = null;

            if (!String.IsNullOrEmpty(sOperator))
            {
                // For * and +, the compound form fVal op= current is written, since operand order
                // does not matter. For - and /, the current value is the left operand, so an
                // existing 10 with rule value 3 gives fVal = 10 - 3 = 7, or 10 / 3 for division.
                sGetMethodName = (bQuantity) ? "GetPriceModQuantity" : "GetPriceModValue";

                String sLine;

                //always have '*' or '+' first
                //also do not put parentheses when not necessary.
                if (sOperator == "*" || sOperator == "+")
                    sLine = m_sIndent + VAR_PRICEVAL + " " + sOperator + "= " + sPriceModContainerName + "." + sGetMethodName + "(" + StringInQuotes(ruleAction.TargetPriceMod.Name) + ")";
                else
                    sLine = m_sIndent + VAR_PRICEVAL + " = " + sPriceModContainerName + "." + sGetMethodName + "(" + StringInQuotes(ruleAction.TargetPriceMod.Name) + ") " + sOperator + " " + VAR_PRICEVAL;

                sb.AppendLine(sLine);
            } // End if (!String.IsNullOrEmpty(sOperator))

            // Rounding applies to the combined value after the operator, so the value that gets
            // stored is the rounded one.
            if (ruleAction.RoundingDirection != RoundingDirectionsApplication.None)
            {
                sb.Append(m_sIndent + "fVal = Round(fVal");
                sb.Append(", " + FloatConstant(ruleAction.RoundingPrecision) + ", RoundingDirections.");
                sb.AppendLine(ruleAction.RoundingDirection.ToString() + ")");
            } // End if

            if (saveHistory)
            {
                // The setter depends only on TargetPriceModProperty: item number and quantity have
                // their own setters, and everything else sets the value.
                switch (ruleAction.TargetPriceModProperty)
                {
                    case PriceModProperties.Quantity:
                        sGetMethodName = "SetPriceModQuantity";
                        break;
                    case PriceModProperties.ItemNumber:
                        sGetMethodName = "SetPriceModItemNumber";
                        break;
                    default:
                        sGetMethodName = "SetPriceModValue";
                        break;
                } // End switch

                sb.AppendLine(m_sIndent + sPriceModContainerName + "." + sGetMethodName + "(" + StringInQuotes(ruleAction.TargetPriceMod.Name) + ", fVal)");
                // History is recorded after the Set call, with the operator that was used, or =
                // when the rule replaced the value.
                if (!string.IsNullOrEmpty(m_sStdPKVersion) && ApplicationVersioning.VersionGreaterThanOrEqualTo(ApplicationVersioning.CreateVersionFromText(m_sStdPKVersion), ApplicationVersioning.CreateVersionFromText("3.5.1015.4")))
                {
                    AddPricingHisotry(sb, ruleDef, sOperator, sPriceModContainerName, false);
                }
            }
        } // End GeneratePricingAction

        /// <summary>
        /// Writes a GetDiscountLookup call with the discount name in quotes and the default value,
        /// or throws NotImplementedException when the library version is below the threshold in the
        /// code.
        /// </summary>
        private void GenerateDiscountLookupAction(StringBuilder sb, String discountName, double defaultValue, Version standardPKVersion)
        {
            if (ZALDETIA.Versioning.ApplicationVersioning.VersionGreaterThanOrEqualTo(standardPKVersion, ApplicationVersioning.CreateVersionFromText("1035.0.0.0")))
            {
                sb.AppendLine(m_sIndent + "fVal = GetDiscountLookup(\"" + discountName + "\"," + defaultValue.ToString() + ")");
            }
            else
            {
                throw new NotImplementedException("Discount lookups are only available in standard PK version 1035 and greater.");
            }
        } // end GenerateDiscountLookupAction

        /// <summary>
        /// Writes a GetPromotionalLookupByDiscount call with the discount name, the default value,
        /// whether to take the first activated promotion, and then window, windowset and wrapping
        /// arguments, of which only the one matching the target's level is filled. Throws
        /// NotImplementedException when the library version is below the threshold.
        /// </summary>
        private void GeneratePromotionDiscountLookupAction(StringBuilder sb, PriceMod targetPriceMod, PromotionMultipleDiscountOptions multipleDiscountOption,
            String discountName, double defaultValue, Version standardPKVersion)
        {
            if (ZALDETIA.Versioning.ApplicationVersioning.VersionGreaterThanOrEqualTo(standardPKVersion, ApplicationVersioning.CreateVersionFromText("1035.0.0.0")))
            {
                sb.Append(m_sIndent + "fVal = GetPromotionalLookupByDiscount(\"" + discountName + "\"," + defaultValue.ToString()+ ",");
                // True only for TakeFirstActivated; every other multiple-discount option writes
                // false.
                if(multipleDiscountOption == PromotionMultipleDiscountOptions.TakeFirstActivated)
                {
                    sb.Append("true,");
                }
                else
                {
                    sb.Append("false,");
                }
                switch (targetPriceMod.Type)
                {
                    case PriceModTypes.Mull:
                        break;
                    case PriceModTypes.UnitToUnitMull:
                        break;
                    case PriceModTypes.StandardMull:
                        break;
                    case PriceModTypes.Unit:
                        sb.AppendLine("winProps.oWindow,Nothing,Nothing)");
                        break;
                    case PriceModTypes.Windowset:
                        sb.AppendLine("Nothing,wsProps.windowSet,Nothing)");
                        break;
                    case PriceModTypes.Common:
                        // The wrapping argument reads wrapProps, so the wrap class is marked Used
                        // to make sure wrapProps is declared.
                        m_WrapVariables.Used = true;
                        sb.AppendLine("Nothing,Nothing,wrapProps.oWrap)");
                        break;
                    case PriceModTypes.Glass:
                    case PriceModTypes.Slab:
                    case PriceModTypes.Stile:
                    case PriceModTypes.Rail:
                    case PriceModTypes.IntermediateStile:
                    case PriceModTypes.IntermediateRail:
                    case PriceModTypes.WoodPanel:
                        // Subunit targets pass the current subunit's property object in the window
                        // position.
                        sb.AppendLine("subunitProps.oWindow,Nothing,Nothing)");
                        break;

                }
                
            }
            else
            {
                throw new NotImplementedException("Promotion discount lookups are only available in standard PK version 1035 and greater.");
            }
        } // end GeneratePromotionDiscountLookupAction

        /// <summary>
        /// Writes a Me.AddPricingHistory call with, in order: target name, value expression, unit
        /// index, subunit index, subunit type, mull index, operator label, rule ID, rule value and
        /// temporary flag. Indexes not in scope are written as -1, using the loop-index fields set
        /// by SwitchLoops and WriteStartLoop. No loop gives four -1s, a unit loop fills the unit
        /// index, a subunit loop fills unit, subunit and type, and a mull loop fills the mull
        /// index.
        /// </summary>
        private void AddPricingHisotry(StringBuilder sb, RuleDefinition ruleDef, String sOperator, String sPMC, Boolean bIsCustom)
        {
            Int32 iRuleID = ruleDef.RuleID;
            String sIsTemp = "false";
            String sPricingVariable = "";
            // This assumes that we are always the last thing to set a value and that the other rule builds the value up
            PricingRuleAction ruleAction = ruleDef.ActionInformation as PricingRuleAction;
            // The flag is written as the VB literal true or false.
            if (ruleAction.TargetPriceMod.Temporary) sIsTemp = "true";
            String sMyOperator = "";
            // * is recorded as x and a null operator as =; any other text, including a custom
            // action name, is recorded as given.
            if (sOperator == "*") sMyOperator = "x";
            else if (sOperator == null) sMyOperator = VAR_SETVALUE;
            else sMyOperator = sOperator;

            // For a custom action, fVal was not computed, so the history value is read back from
            // the container after the action's call.
            if (bIsCustom)
            {
                sPricingVariable = sPMC + ".GetPriceModValue(" + StringInQuotes(ruleAction.TargetPriceMod.Name) + ")";
            }
            else
            {
                sPricingVariable = VAR_PRICEVAL;
                VAR_RULEVAL = "fRuleVal";
            } // End if

            // Branch order matters: both unit branches come before the mull one, so the mull index
            // is written only when no unit index is in scope.
            if ((m_sIUnit == "") && (m_sIMull == ""))
            {
                sb.Append(m_sIndent + "Me.AddPricingHistory(" + StringInQuotes(ruleAction.TargetPriceMod.Name));   
                sb.Append(", " + sPricingVariable + ", " + (-1).ToString() + ", " + (-1).ToString() + ", " + (-1).ToString() + ", " + (-1).ToString() + ", " + StringInQuotes(sMyOperator)); 
                sb.AppendLine(", " + iRuleID.ToString() + ", " + VAR_RULEVAL + ", " + sIsTemp + ")");
            }
            else if ((m_sIUnit != "") && (m_sISubUnit == ""))
            {
                sb.Append(m_sIndent + "Me.AddPricingHistory(" + StringInQuotes(ruleAction.TargetPriceMod.Name));
                sb.Append(", "+ sPricingVariable + ", " + m_sIUnit + ", " + (-1).ToString() + ", " + (-1).ToString() + ", " + (-1).ToString() + ", " + StringInQuotes(sMyOperator));
                sb.AppendLine(", " + iRuleID.ToString() + ", " + VAR_RULEVAL + ", " + sIsTemp + ")");
            }
            else if ((m_sIUnit != "") && (m_sISubUnit != ""))
            {
                sb.Append(m_sIndent + "Me.AddPricingHistory(" + StringInQuotes(ruleAction.TargetPriceMod.Name));
                sb.Append(", " + sPricingVariable + ", " + m_sIUnit + ", " + m_sISubUnit + ", " + m_sSubUnitType + ", " + (-1).ToString() + ", " + StringInQuotes(sMyOperator));
                sb.AppendLine(", " + iRuleID.ToString() + ", " + VAR_RULEVAL + ", " + sIsTemp + ")");
            }
            else if (m_sIMull != "")
            {
                sb.Append(m_sIndent + "Me.AddPricingHistory(" + StringInQuotes(ruleAction.TargetPriceMod.Name));
                sb.Append(", " + sPricingVariable + ", " + (-1).ToString() + ", " + (-1).ToString() + ", " + (-1).ToString() + ", " + m_sIMull + ", " + StringInQuotes(sMyOperator));
                sb.AppendLine(", " + iRuleID.ToString() + ", " + VAR_RULEVAL + ", " + sIsTemp + ")");
            }
        } // End AddPricingHistory
        #endregion

        /// <summary>
        /// Maps a price mod type to the script variable that holds its current container: mull
        /// types to the mull container, subunit types to the subunit container, common to the
        /// wrapping container, and windowset and unit to their loop variables. The mull and subunit
        /// tests come first, so every mull and subunit type is covered without listing them; any
        /// other type throws NotImplementedException.
        /// </summary>
        private String GetPriceModContainerName(PriceModTypes PMType)
        {
            String sVarName = null;

            if (PriceMod.IsMullModType(PMType))
            {
                sVarName = VAR_PMC_MULL;
            }
            else if (PriceMod.IsSubUnitMod(PMType))
            {
                sVarName = VAR_PMC_SUBUNIT;
            }
            else
            {
                switch (PMType)
                {
                    case PriceModTypes.Common:
                        sVarName = VAR_PMC_WRAP;
                        break;
                    case PriceModTypes.Windowset:
                        sVarName = VAR_PMC_WINDOWSET;
                        break;
                    case PriceModTypes.Unit:
                        sVarName = VAR_PMC_WIN;
                        break;
                    default:
                        throw new NotImplementedException("Price mod type "
                                                    + PriceMod.GetPriceModTypeDisplayNameLowerCase(PMType)
                                                    + " has not been implemented");
                } // End switch
            } // End else

            return sVarName;
        } // End private String GetPriceModContainerName
        

        /// <summary>
        /// Writes statements that set fVal to a built-in measurement for the rule's target level,
        /// reading from whichever container is current in the loop the rule runs in. Each
        /// measurement checks the target type and throws NotSupportedException or
        /// NotImplementedException for levels it cannot serve, and several of them also require
        /// library support or a minimum version.
        /// </summary>
        private void GeneratePricingActionStandardValue(StringBuilder sb, StandardCalculations psv, PriceMod TargetPriceMod, Version standardPKVersion)
        {
            switch (psv)
            {
                case StandardCalculations.MullThickness:
                    if (!PriceMod.IsMullModType(TargetPriceMod.Type))
                        throw new NotSupportedException("Mull thickness is only available for rules that set a per mull price modifier");
                    // Mull targets run inside the mull loop, where mullProps holds the current
                    // mull.
                    sb.AppendLine(m_sIndent + VAR_PRICEVAL + " = mullProps.mull.Value");
                    break;
                case StandardCalculations.WindowsetWidth:
                case StandardCalculations.WindowsetHeight:
                    // Only a windowset target gets a line written here.
                    if (TargetPriceMod.Type == PriceModTypes.Windowset)
                    {
                        String sValue = "windowsetPMC.ContainingWindowset.";
                        if (psv == StandardCalculations.WindowsetWidth)
                            sValue += "Width";
                        else
                            sValue += "Height";
                        sb.AppendLine(m_sIndent + VAR_PRICEVAL + " = " + sValue);
                    }
                    break;
                case StandardCalculations.UnitWidth:
                case StandardCalculations.UnitHeight:
                    if (PriceMod.IsMullModType(TargetPriceMod.Type))
                    {
                        throw new NotSupportedException("Call width and height cannot be used to set mull price mod " + TargetPriceMod.Name);
                    }
                    else if (TargetPriceMod.Type == PriceModTypes.Common)
                    {
                        throw new NotImplementedException("Call width and height have not been implemented for Per Wrapping price mods");
                    }
                    else if ((TargetPriceMod.Type == PriceModTypes.Unit) || PriceMod.IsSubUnitMod(TargetPriceMod.Type))
                    {
                        // fVal is zeroed first, so a unit without the dimension yields 0 instead
                        // of an earlier rule's value.
                        sb.AppendLine( m_sIndent + VAR_PRICEVAL + " = 0.0F" );
                        // Subunit targets also read winPMC: subunit loops always run inside a unit
                        // loop, where winPMC holds the enclosing unit.
                        sb.Append(m_sIndent + m_TmpDim.FullVariableName + " = winPMC.ContainingUnit.Dimensions(");
                        // Marking the temporary Used makes SetupVariablesForPricing declare it in
                        // the main sub and in every subroutine.
                        m_TmpDim.Used = true;
                        if (psv == StandardCalculations.UnitWidth)
                            sb.AppendLine("CallWidthDimensionName)");
                        else
                            sb.AppendLine("CallHeightDimensionName)");
                        // Only use the dimension when the unit has it
                        sb.AppendLine(m_sIndent + "If Not " + m_TmpDim.FullVariableName + " Is Nothing Then " + VAR_PRICEVAL + " = " + m_TmpDim.FullVariableName + ".Value");
                    }
                    else
                    {
                        throw new NotImplementedException("Call width and height have not been implemented for price mod type " + TargetPriceMod.Type.ToString());
                    } // End else
                    break;
                case StandardCalculations.FrameWidth:
                case StandardCalculations.FrameHeight:
                    if (PriceMod.IsMullModType(TargetPriceMod.Type))
                    {
                        throw new NotSupportedException("Frame width and height cannot be used to set mull price mod " + TargetPriceMod.Name);
                    }
                    else if (TargetPriceMod.Type == PriceModTypes.Common)
                    {
                        throw new NotImplementedException("Frame width and height have not been implemented for Per Wrapping price mods");
                    }
                    else if ((TargetPriceMod.Type == PriceModTypes.Unit) || PriceMod.IsSubUnitMod(TargetPriceMod.Type))
                    {
                        sb.Append(m_sIndent + "fVal = winPMC.ContainingUnit");
                        if (psv == StandardCalculations.FrameWidth)
                            sb.AppendLine(".Width");
                        else
                            sb.AppendLine(".Height");
                    }
                    else
                    {
                        throw new NotImplementedException("Frame width and height have not been implemented for price mod type " + TargetPriceMod.Type.ToString());
                    } // End else
                    break;
                case StandardCalculations.GlassWidth:
                case StandardCalculations.GlassHeight:
                    if (PriceMod.IsMullModType(TargetPriceMod.Type))
                    {
                        throw new NotSupportedException("Glass width and height cannot be used to set mull price mod " + TargetPriceMod.Name);
                    }
                    else if (TargetPriceMod.Type == PriceModTypes.Common)
                    {
                        throw new NotImplementedException("Glass width and height have not been implemented for Per Wrapping price mods");
                    }
                    else if (TargetPriceMod.Type == PriceModTypes.Glass)
                    {
                        sb.Append(m_sIndent + "fVal = subPMC.ContainingGlass");
                        if (psv == StandardCalculations.GlassWidth)
                            sb.AppendLine(".Width");
                        else
                            sb.AppendLine(".Height");
                    }
                    else if ((TargetPriceMod.Type == PriceModTypes.Unit) || PriceMod.IsSubUnitMod(TargetPriceMod.Type))
                    {
                        // Unit and non-glass subunit targets add up every glass in the current
                        // glass list: two glasses 20 and 30 wide give fVal = 50, and no glass
                        // gives 0.
                        ScriptVariable svarGlass = m_UnitOrSubunitVariables.FindVariable(VAR_GLASS_LIST);
                        svarGlass.Used = true;
                        sb.AppendLine( m_sIndent + VAR_PRICEVAL + " = 0.0F" );
                        sb.AppendLine(m_sIndent + "For Each tmpGlass As Glass In " + svarGlass.FullVariableName);
                        sb.Append(m_sIndent + "    fVal += tmpGlass");
                        if (psv == StandardCalculations.GlassWidth)
                            sb.AppendLine(".Width");
                        else
                            sb.AppendLine(".Height");
                        sb.AppendLine(m_sIndent + "Next tmpGlass");
                    }
                    else
                    {
                        throw new NotImplementedException("Glass width and height have not been implemented for price mod type " + TargetPriceMod.Type.ToString());
                    } // End else
                    break;
                case StandardCalculations.SubUnitWidth:
                    if (!PriceMod.IsSubUnitMod(TargetPriceMod.Type))
                        throw new NotSupportedException("Subunit width cannot be used to set a " + PriceMod.GetPriceModTypeDisplayNameLowerCase(TargetPriceMod.Type) + " price modifier " + TargetPriceMod.Name);
                    // Subunit dimension reads need library support; the answer is cached after the
                    // first check.
                    if (!this.SupportsSubUnitDimensions())
                        throw new NotSupportedException("Subunit dimensions are not supported by your version of the standard PK libraries. Contact FENMERO to get an updated version of the standard PK.");
                    // Subunit width reads the current subunit container's own unit, not the
                    // enclosing unit that call width uses.
                    sb.AppendLine(m_sIndent + VAR_PRICEVAL + " = subPMC.ContainingUnit.Width");
                    break;
                case StandardCalculations.SubUnitHeight:
                    if (!PriceMod.IsSubUnitMod(TargetPriceMod.Type))
                        throw new NotSupportedException("Subunit height cannot be used to set a " + PriceMod.GetPriceModTypeDisplayNameLowerCase(TargetPriceMod.Type) + " price modifier " + TargetPriceMod.Name);
                    if (!this.SupportsSubUnitDimensions())
                        throw new NotSupportedException("Subunit dimensions are not supported by your version of the standard PK libraries. Contact FENMERO to get an updated version of the standard PK.");
                    sb.AppendLine(m_sIndent + VAR_PRICEVAL + " = subPMC.ContainingUnit.Height");
                    break;
                case StandardCalculations.SubUnitFace:
                    if (!PriceMod.IsSubUnitMod(TargetPriceMod.Type))
                        throw new NotSupportedException("Subunit face dimension cannot be used to set a " + PriceMod.GetPriceModTypeDisplayNameLowerCase(TargetPriceMod.Type) + " price modifier " + TargetPriceMod.Name);
                    if (!this.SupportsSubUnitDimensions())
                        throw new NotSupportedException("Subunit dimensions are not supported by your version of the standard PK libraries. Contact FENMERO to get an updated version of the standard PK.");
                    sb.AppendLine(m_sIndent + VAR_PRICEVAL + " = 0.0F");
                    // The face dimension is looked up by measurement type after fVal is zeroed, so
                    // a subunit without one yields 0.
                    sb.AppendLine(m_sIndent + m_TmpDim.FullVariableName + " = subPMC.ContainingUnit.Dimensions.FindByType(MeasurementTypes.Face)");
                    m_TmpDim.Used = true;
                    // Only use the dimension when the subunit has it
                    sb.AppendLine(m_sIndent + "If Not " + m_TmpDim.FullVariableName + " Is Nothing Then " + VAR_PRICEVAL + " = " + m_TmpDim.FullVariableName + ".Value");
                    break;
                case StandardCalculations.WindowGroupWidth:
                    if (!this.SupportsWindowGroupDimensions())
                        throw new NotSupportedException("Full wrapping / window group dimensions are not supported by your version of the standard PK libraries. Contact FENMERO to get an updated version of the standard PK.");
                    // Window group sizes come from library functions that take no arguments, so
                    // the value is the same inside any loop.
                    sb.AppendLine(m_sIndent + VAR_PRICEVAL + " = GetWindowGroupWidth()");
                    break;
                case StandardCalculations.WindowGroupHeight:
                    if (!this.SupportsWindowGroupDimensions())
                        throw new NotSupportedException("Full wrapping / window group dimensions are not supported by your version of the standard PK libraries. Contact FENMERO to get an updated version of the standard PK.");
                    sb.AppendLine(m_sIndent + VAR_PRICEVAL + " = GetWindowGroupHeight()");
                    break;
                case StandardCalculations.ROHeight:
                    throw new NotImplementedException("Rough opening width and height have not been implemented.");
                case StandardCalculations.ROWidth:
                    throw new NotImplementedException("Rough opening width and height have not been implemented.");
                case StandardCalculations.NumberOfLites:
                case StandardCalculations.NumberOfRectangleLites:
                case StandardCalculations.NumberOfRadiusLites:
                case StandardCalculations.NumberOfSpokeLites:
                case StandardCalculations.NumberOfGothicLites:
                case StandardCalculations.NumberOfSpiderLites:
                    if (PriceMod.IsMullModType(TargetPriceMod.Type))
                        throw new NotSupportedException("Lite count pricing variables are not supported when setting a per mull price mod.");
                    // Figure out which method to call
                    String sLitesMethodCall = null;
                    switch (psv)
                    {
                        case StandardCalculations.NumberOfLites:
                            sLitesMethodCall = "GetNumberOfLites(";
                            break;
                        case StandardCalculations.NumberOfRectangleLites:
                            sLitesMethodCall = "GetNumberOfLitesRectangle(";
                            break;
                        case StandardCalculations.NumberOfRadiusLites:
                            sLitesMethodCall = "GetNumberOfLitesRadius(";
                            break;
                        case StandardCalculations.NumberOfSpokeLites:
                            sLitesMethodCall = "GetNumberOfLitesSpoke(";
                            break;
                        case StandardCalculations.NumberOfGothicLites:
                            sLitesMethodCall = "GetNumberOfLitesGothic(";
                            break;
                        case StandardCalculations.NumberOfSpiderLites:
                            sLitesMethodCall = "GetNumberOfLitesSpider(";
                            break;
                    } // End switch

                    // A glass target counts the lites of the current glass only.
                    if (TargetPriceMod.Type == PriceModTypes.Glass)
                    {
                        sb.Append(m_sIndent + VAR_PRICEVAL + " = " + sLitesMethodCall + VAR_PMC_SUBUNIT);

                        sb.AppendLine( ".ContainingUnit, subPMC.ContainingGlass)" );
                    }
                    else if (TargetPriceMod.Type == PriceModTypes.Common)
                    {
                        // We need to cycle through all windows and get a list of all glasses, then add up the hardware
                        // for each one
                        ScriptVariable svarGlass = m_WindowVariables.FindVariable(VAR_GLASS_LIST);
                        // Common targets have no enclosing loop, so the generated code walks every
                        // window by index and every glass of each window, summing lites across the
                        // whole order.
                        svarGlass.Used = true;
                        sb.AppendLine( m_sIndent + VAR_PRICEVAL + " = 0.0F" );
                        sb.AppendLine( m_sIndent + "For iUnit As Integer = 0 To iWindowCount - 1" );
                        IncreaseIndent();
                        sb.AppendLine(m_sIndent + "For Each tmpGlass As Glass In lWinInfos(iUnit)." + svarGlass.VariableName);
                        sb.AppendLine(m_sIndent + "    " + VAR_PRICEVAL + " += " + sLitesMethodCall + "lWinInfos(iUnit)." + m_WindowVariables.ContextVariable.VariableName + ", tmpGlass)");
                        sb.AppendLine(m_sIndent + "Next tmpGlass");
                        DecreaseIndent();
                        sb.AppendLine( m_sIndent + "Next iUnit" );
                    }
                    else if (TargetPriceMod.Type == PriceModTypes.Unit || PriceMod.IsSubUnitMod(TargetPriceMod.Type))
                    {
                        // We need to make a list of all subunit of the given type, then add up lites for each one
                        ScriptVariable svarGlass = m_UnitOrSubunitVariables.FindVariable(VAR_GLASS_LIST);
                        // The glass list of the current unit or subunit is marked Used so it is
                        // emitted for this loop level.
                        svarGlass.Used = true;
                        sb.AppendLine( m_sIndent + VAR_PRICEVAL + " = 0.0F" );
                        sb.AppendLine(m_sIndent + "For Each tmpGlass As Glass In " + svarGlass.FullVariableName);
                        // The unit or subunit context variable is passed with each glass, so lites
                        // are counted glass by glass and summed.
                        sb.AppendLine(m_sIndent + "    " + VAR_PRICEVAL + " += " + sLitesMethodCall + m_UnitOrSubunitVariables.ContextVariable.FullVariableName + ", tmpGlass)");
                        sb.AppendLine(m_sIndent + "Next tmpGlass");
                    }
                    else
                    {
                        // Windowset targets end up in this branch.
                        throw new NotImplementedException("Lite counts have not been implemented for price mod type " + TargetPriceMod.Type.ToString());
                    } // End else
                    break;
                case StandardCalculations.SumCatalogListPriceMods:
                    // This sum needs the library version threshold in the code; below it,
                    // generation stops.
                    if (ApplicationVersioning.VersionGreaterThanOrEqualTo(standardPKVersion, ApplicationVersioning.CreateVersionFromText("1035.0.0.0")))
                    {
                        sb.AppendLine(m_sIndent + VAR_PRICEVAL + " = SumCatalogListPriceMods()");
                    }
                    else
                    {
                        throw new NotImplementedException("The sum catalog list price mods variable is only available in standard PK version 1035 and greater.");
                    }
                    break;
                default:
                    throw new NotImplementedException("Pricing variable " + psv.ToString() + " has not been implemented.");
            } // End switch
        } // End GeneratePricingActionStandardValue

        /// <summary>
        /// Writes statements that set fVal from a lookup table, chosen by lookup type. Dimensional
        /// lookups validate the target level and library support, then call DimensionalLookup.
        /// Range lookups first compute their input into fVal and then replace it with the table
        /// result. Non-dimensional lookups build attribute keys, and a lookup without a type throws
        /// ApplicationException.
        /// </summary>
        private void GeneratePricingActionLookup(StringBuilder sb, RuleLookup pl, PriceMod TargetPriceMod, Version standardPKVersion)
        {
            switch (pl.LookupType)
            {
                case RuleLookupTypes.Dimensional:
                    // Window group dimensions are the only ones allowed for mull targets, and
                    // subunit dimensions need a subunit target.
                    if (pl.CalcDimension != CustomCalculationDimensions.WindowGroup && PriceMod.IsMullModType(TargetPriceMod.Type))
                        throw new NotSupportedException(pl.Name + " cannot be used to set a per mull price modifier " + TargetPriceMod.Name);
                    if (pl.CalcDimension == CustomCalculationDimensions.SubUnit && !PriceMod.IsSubUnitMod(TargetPriceMod.Type))
                        throw new NotSupportedException(pl.Name + " cannot be used to set a " + PriceMod.GetPriceModTypeDisplayNameLowerCase(TargetPriceMod.Type) + " price modifier " + TargetPriceMod.Name);
                    if (pl.CalcDimension == CustomCalculationDimensions.WindowGroup && !this.SupportsWindowGroupDimensions())
                        throw new NotSupportedException("Full wrapping / window group dimensions are not supported by your version of the standard PK libraries. Contact FENMERO to get an updated version of the standard PK. (pricing lookup " + pl.Name + ")");
                    if (pl.CalcDimension == CustomCalculationDimensions.SubUnit && !this.SupportsSubUnitDimensions())
                        throw new NotSupportedException("Subunit dimensions are not supported by your version of the standard PK libraries. Contact FENMERO to get an updated version of the standard PK. (pricing lookup " + pl.Name + ")");
                    GetDimensionParameterString(sb, pl, TargetPriceMod.Type);
                    break;
                case RuleLookupTypes.Range:
                    // The input value comes from the first configured source in this order:
                    // standard calculation, custom calculation, price mod. A configured ID whose
                    // record did not load throws ApplicationException.
                    if (pl.StandardCalculation != StandardCalculations.NotSet)
                    {
                        GeneratePricingActionStandardValue(sb, pl.StandardCalculation, TargetPriceMod, standardPKVersion);
                    } 
                    else if (pl.CustomCalculationID > 0)
                    {
                        if (pl.CustomCalculation == null || pl.CustomCalculation.ID <= 0)
                            throw new ApplicationException(String.Format("The pricing variable used for range lookup table {0} no longer exists.", pl.Name));    
                        GeneratePricingActionCalculation(sb, pl.CustomCalculation, TargetPriceMod);
                    } 
                    else if (pl.PriceModID > 0)
                    {
                        if (pl.PriceMod == null || pl.PriceMod.ID <= 0)
                            throw new ApplicationException(String.Format("The price mod used for range lookup table {0} no longer exists.", pl.Name));    
                        GeneratePricingActionPriceMod(sb, pl.PriceMod, TargetPriceMod);
                    } 
                    else
                    {
                        throw new NotImplementedException(String.Format("The variable used for range lookup table {0} is not recognized.", pl.Name));
                    }
                    // The range input in fVal is the lookup key, and the result overwrites fVal
                    // with no rounding.
                    sb.Append(m_sIndent + VAR_PRICEVAL + " = DataAccess.LookupPricingDim(" + StringInQuotes(pl.Name));
                    sb.Append(", " + StringInQuotes("0") + ", " + VAR_PRICEVAL);
                    sb.AppendLine(", 0.0F, WeltaRia.Data.PricingReturnCodes.NoRound, m_iPriceBookID)");
                    break;
                case RuleLookupTypes.NonDimensional:
                    GeneratePricingActionLookupAttr(sb, pl, TargetPriceMod, standardPKVersion);
                    break;
                case RuleLookupTypes.None:
                    throw new ApplicationException("Lookup table " + pl.Name + " does not have a lookup type");
                default:
                    throw new NotImplementedException("Unrecognized pricing table lookup type " + pl.LookupType.ToString());
            } // End switch
        } // End GeneratePricingActionLookup

        /// <summary>
        /// Builds the three attribute strings for a non-dimensional lookup and writes a
        /// LookupPricingAttr call with them. Columns are assigned round-robin: 1, 2, 3, 1 and so on
        /// for a grouped lookup (GroupID above zero), otherwise 1, 2, 1, 2 with attribute 3 fixed
        /// to the lookup name. Several columns in one attribute are joined with "||". For example,
        /// ungrouped columns A, B, C give sAttr1 = A &amp; "||" &amp; C, sAttr2 = B, and sAttr3 =
        /// the table name.
        /// </summary>
        private void GeneratePricingActionLookupAttr(StringBuilder sb, RuleLookup pl, PriceMod TargetPriceMod, Version standardPKVersion)
        {
            // There can be between 1 and 3 non-dimensional lookups rolled up into a single lookup. If using
            // just one lookup, the "roll up count", i.e. column number is 1
            // With two lookups, the roll up count would be 1 and then 2
            // With 3 lookups it would be 1, then 2, then 3

            if (!PriceMod.IsMullModType(TargetPriceMod.Type))
            {
                // Mull value columns only make sense inside the mull loop, so they are rejected
                // for any other target before anything is written.
                foreach (RuleLookupColumn rlc in pl.Columns)
                {
                    if (rlc.ColumnType == RuleLookupColumnTypes.MullATK)
                        throw new NotSupportedException("Pricing lookup " + pl.Name + " uses the mull value, but is used to set a non-mull price modifier " + TargetPriceMod.Name + ". This is not supported.");
                }
            }

            foreach(RuleLookupColumn rlc in pl.Columns)
            {
                // A column whose question failed to load stops generation; the message numbers
                // columns from 1.
                if (rlc.SRQ != null && rlc.SRQ.ErrorOnLookup)
                {
                    throw new ApplicationException("Lookup table " + pl.Name + " column " + (pl.Columns.IndexOf(rlc) + 1).ToString() + " failed to load. " + rlc.SRQ.LookupErrorMessage);
                }
            }

            Boolean bPLGroup = pl.GroupID > 0;
            // Script text placed between two column values in one attribute: a VB concatenation
            // with the "||" separator.
            String sDelimiter = " & " + StringInQuotes("||") + " & ";
            String sConcat = "";
            String sConcat1 = "";
            String sConcat2 = "";
            String sConcat3 = "";
            Boolean bUsed1 = false;
            Boolean bUsed2 = false;
            Boolean bUsed3 = false;
            StringBuilder sbLine1 = new StringBuilder();
            StringBuilder sbLine2 = new StringBuilder();
            StringBuilder sbLine3 = new StringBuilder();
            StringBuilder sbCustomCalcs = new StringBuilder();

            // Index of the attribute that receives the next column; it reaches 2 only for grouped
            // lookups.
            byte iAttr = 0; // 0=attr1, 1=attr2, 2=attr3
            if (!bPLGroup)
            {
                // Ungrouped lookups identify the table by name through sAttr3, so no column is
                // ever assigned to it.
                sbLine3.AppendLine(m_sIndent + "sAttr3 = " + StringInQuotes(pl.Name));
            }

            foreach (RuleLookupColumn rlc in pl.Columns)
            {
                String sLText = null;
                ScriptVariable svarUsed = null;
                // Reset for each column; a non-empty builder afterwards means the column was a
                // range lookup whose calculation lines must be written before its value is used.
                sbCustomCalcs = new StringBuilder();

                switch (rlc.ColumnType)
                {
                    case RuleLookupColumnTypes.MullATK:
                        // Get the mull thickness user property
                        sLText = "mullProps.mull.CurrentAnswerBackendName";
                        break;
                    case RuleLookupColumnTypes.PropertyIndex:
                        switch (rlc.TemplateType)
                        {
                            case TemplateTypes.BasePriceType:
                                sLText = VAR_BASEPTYPE;
                                break;
                            case TemplateTypes.Series:
                                sLText = VAR_SERIES;
                                break;
                            case TemplateTypes.ProductConfiguration:
                                sLText = VAR_PCONF;
                                break;
                            case TemplateTypes.ProductType:
                                sLText = VAR_PTYPE;
                                break;
                            case TemplateTypes.Shape:
                                sLText = VAR_SHAPE;
                                break;
                            case TemplateTypes.StyleType:
                                sLText = VAR_SUTYPE;
                                break;
                        } // End switch
                        // The template value comes from the current unit or subunit variables, and
                        // marking it Used makes sure it is emitted.
                        svarUsed = m_UnitOrSubunitVariables.FindVariable(sLText);
                        svarUsed.Used = true;
                        sLText = "CStr(" + svarUsed.FullVariableName + ")";
                        break;
                    case RuleLookupColumnTypes.GAIDX:
                        svarUsed = m_GAVariables.FindVariable(VAR_GAI);
                        svarUsed.Used = true;
                        sLText = "CStr(" + svarUsed.FullVariableName + ")";
                        break;
                    case RuleLookupColumnTypes.GPIDX:
                        svarUsed = m_UnitOrSubunitVariables.FindVariable(VAR_GPI);
                        svarUsed.Used = true;
                        sLText = "CStr(" + svarUsed.FullVariableName + ")";
                        break;
                    case RuleLookupColumnTypes.Question:
                        switch (rlc.SRQ.Type)
                        {
                            case SimpleRuleQuestionTypes.GrilleApp:
                                svarUsed = m_GAVariables.FindVariable(VAR_GAI);
                                svarUsed.Used = true;
                                sLText = "CStr(" + svarUsed.FullVariableName + ")";
                                break;
                            case SimpleRuleQuestionTypes.GrilleAppPos:
                                svarUsed = m_UnitOrSubunitVariables.FindVariable(VAR_GPI);
                                svarUsed.Used = true;
                                sLText = "CStr(" + svarUsed.FullVariableName + ")";
                                break;
                            case SimpleRuleQuestionTypes.Wrapping:
                            case SimpleRuleQuestionTypes.Window:
                            case SimpleRuleQuestionTypes.Mull:
                            case SimpleRuleQuestionTypes.WindowSet:
                                // Question values come from question-list variables created on
                                // demand; a group or question that cannot be found throws
                                // ApplicationException.
                                QuestionListVariable qlVariable = FindOrCreateQuestionList(rlc.SRQ);
                                if (qlVariable == null)
                                    throw new ApplicationException("Pricing lookup " + pl.Name + " does not specify a question group");

                                QuestionVariable<Guid> qVariable = FindOrCreateQuestion(rlc.SRQ, qlVariable);

                                if (qVariable == null)
                                    throw new ApplicationException("Pricing lookup " + pl.Name + " does not specify a question within question group " + qlVariable.GroupBackendName);

                                QuestionValueVariable vValueVariable = qVariable.ValueVariable;

                                vValueVariable.Used = true;

                                sLText = vValueVariable.FullVariableName;

                                if (vValueVariable.QuestionConditionType == QuestionConditionTypes.FreeNumeric)
                                {
                                    // Make sure this converts numbers from regional settings back to invariant before comparison.
                                    sLText += ".ToString(\"R\", System.Globalization.CultureInfo.InvariantCulture)";
                                }

                                break;
                            case SimpleRuleQuestionTypes.Dimension:
                                sLText = GetRuleLookupColumnDimensionValue(pl, rlc);
                                break;
                            case SimpleRuleQuestionTypes.None:
                                throw new ApplicationException("Pricing lookup " + pl.Name + " does not have a question");
                            default:
                                throw new NotImplementedException("Pricing lookup " + pl.Name + " has an unrecognized question type " + rlc.SRQ.Type.ToString());
                        } // End switch
                        break;
                    case RuleLookupColumnTypes.RangeLookup:
                        if (rlc.RangeLookup.LookupType == RuleLookupTypes.NonDimensional)
                            throw new NotSupportedException("Non-dimensional pricing lookup table " + pl.Name + " may not use another non-dimensional pricing lookup table " + rlc.RangeLookup.Name);
                        // Range lookup columns compute into fVal through their own statements,
                        // written into sbCustomCalcs. Only range and dimensional tables may appear
                        // here, which keeps this recursion to one level.
                        GeneratePricingActionLookup(sbCustomCalcs, rlc.RangeLookup, TargetPriceMod, standardPKVersion);
                        // We will want to convert numbers into "R" format, which converts numbers from
                        // regional settings into US formatted strings 
                        sLText = VAR_PRICEVAL + ".ToString(\"R\", System.Globalization.CultureInfo.InvariantCulture)";
                        break;
                    default:
                        throw new NotImplementedException("Pricing lookup " + pl.Name + " has an unrecognized type " + rlc.ColumnType.ToString());
                } // End switch

                // For attribute 1, a range column first ends any pending assignment, writes its
                // calculation lines, and then continues the attribute with &= so the value in fVal
                // is appended. A plain column joins the open expression with the delimiter. For
                // ungrouped columns Q, X and range R, R lands in attribute 1, giving "sAttr1 = Q",
                // the calculation lines, then "sAttr1 &= "||" & fVal.ToString(...)".
                switch (iAttr)
                {
                    case 0:
                        sConcat = string.Empty;
                        if (sbCustomCalcs.Length > 0)
                        {
                            if (bUsed1) sbLine1.AppendLine();
                            sbLine1.AppendLine(sbCustomCalcs.ToString());
                            
                            if (bUsed1) sbLine1.Append(m_sIndent + "sAttr1 &= " + StringInQuotes("||") + " & ");
                        }
                        else if (bUsed1)
                        {
                            sConcat = sDelimiter;
                        }


                        if (!bUsed1) sbLine1.Append(m_sIndent + "sAttr1 = ");
                        sConcat1 += sLText;
                        bUsed1 = true;
                        sbLine1.Append(sConcat + sLText);
                        iAttr++;
                        break;
                    case 1:
                        sConcat = string.Empty;
                        if (sbCustomCalcs.Length > 0)
                        {
                            if (bUsed2) sbLine2.AppendLine();
                            sbLine2.AppendLine(sbCustomCalcs.ToString());

                            if (bUsed2) sbLine2.Append(m_sIndent + "sAttr2 &= " + StringInQuotes("||") + " & ");
                        }
                        else if (bUsed2)
                        {
                            sConcat = sDelimiter;
                        }

                        if (!bUsed2) sbLine2.Append(m_sIndent + "sAttr2 = ");
                        sConcat2 += sLText;
                        bUsed2 = true;
                        sbLine2.Append(sConcat + sLText);
                        // Only grouped lookups move on to attribute 3; ungrouped ones wrap back to
                        // attribute 1.
                        if (bPLGroup)
                            iAttr++;
                        else
                            iAttr = 0;
                        break;
                    case 2:
                        sConcat = string.Empty;
                        if (sbCustomCalcs.Length > 0)
                        {
                            if (bUsed3) sbLine3.AppendLine();
                            sbLine3.AppendLine(sbCustomCalcs.ToString());

                            if (bUsed3) sbLine3.Append(m_sIndent + "sAttr3 &= " + StringInQuotes("||") + " & ");
                        }
                        else if (bUsed3)
                        {
                            sConcat = sDelimiter;
                        }

                        if (!bUsed3) sbLine3.Append(m_sIndent + "sAttr3 = ");
                        sConcat3 += sLText;
                        bUsed3 = true;
                        sbLine3.Append(sConcat + sLText);
                        iAttr = 0;
                        break;
                } // End switch
            } // End foreach
            // An attribute that no column reached is set to an empty string, so all three are
            // assigned before the lookup.
            if (sbLine1.Length == 0) sbLine1.Append(m_sIndent + "sAttr1 = string.Empty");
            if (sbLine2.Length == 0) sbLine2.Append(m_sIndent + "sAttr2 = string.Empty");
            if (sbLine3.Length == 0) sbLine3.Append(m_sIndent + "sAttr3 = string.Empty");
            sb.AppendLine(sbLine1.ToString());
            sb.AppendLine(sbLine2.ToString());
            sb.AppendLine(sbLine3.ToString());
            // Ungrouped lookups also pass their GroupID, which is zero or less, as text.
            sb.Append(m_sIndent + VAR_PRICEVAL + " = DataAccess.LookupPricingAttr(sAttr3");
            sb.Append(", " + StringInQuotes(pl.GroupID.ToString()) + ", sAttr1, sAttr2");
            sb.AppendLine(", m_iPriceBookID)");
            // We need m_Attr1 and m_Attr2 variables to be declared in the header of GeneratePriceMods, because the
            // small subroutines declare subsets of the attribute values, not all of them together.
            m_Attr1.Used = true;
            m_Attr2.Used = true;
            m_Attr3.Used = true;
        } // End GeneratePricingActionLookupAttr

        /// <summary>
        /// Returns the two script arguments for the interpolate flag and the RoundFirst mode of a
        /// dimensional lookup. Only InterpolateFirst and unrecognized orders set the flag to True,
        /// both with the Height mode.
        /// </summary>
        private String GetRoundFirstParams(RuleDimLookupRoundingOrders LookupMethod)
        {
            String sParams = null;

            switch (LookupMethod)
            {
                case RuleDimLookupRoundingOrders.InterpolateFirst:
                    sParams = "True, WeltaRia.Data.RoundFirst.Height"; // fInterpolate, eRoundFirst
                    break;
                case RuleDimLookupRoundingOrders.WidthThenInterpolate:
                    sParams = "False, WeltaRia.Data.RoundFirst.WidthRoundAll";
                    break;
                case RuleDimLookupRoundingOrders.HeightThenInterpolate:
                    sParams = "False, WeltaRia.Data.RoundFirst.Height";
                    break;
                case RuleDimLookupRoundingOrders.InterpolateThenHeight:
                    sParams = "False, WeltaRia.Data.RoundFirst.HeightRoundAll";
                    break;
                case RuleDimLookupRoundingOrders.InterpolateThenWidth:
                    sParams = "False, WeltaRia.Data.RoundFirst.Width";
                    break;
                case RuleDimLookupRoundingOrders.InterpolateAll:
                    sParams = "False, WeltaRia.Data.RoundFirst.InterpolateAll";
                    break;
                default:
                    sParams = "True, WeltaRia.Data.RoundFirst.Height";
                    break;
            } // End switch
            return sParams;
        } // End private String GetRoundFirstParams

        /// <summary>
        /// Writes a call of a custom calculation function into fVal in one of three forms.
        /// Windowset targets wrap their arguments in a WindowsetPricingCalculationParams object.
        /// Cases selected by UseGlassLoopForCustomCalculation sum the function over every glass in
        /// the current glass list. All others pass the current unit and glass directly. The
        /// calculation's own parameters follow the unit arguments in each form.
        /// </summary>
        private void GetCalculationParameterString(StringBuilder sb, CustomCalculation pv, PriceModTypes TargetModType, String FunctionName)
        {
            if (TargetModType == PriceModTypes.Windowset)
            {
                sb.Append(m_sIndent + "fVal = " + FunctionName + "(New WindowsetPricingCalculationParams(" + this.GetUnitAndGlassParams(TargetModType));
                this.AppendCustomCalculationParametersAfterUnit(sb, pv, TargetModType);
                sb.AppendLine( "))" );
                return;
            }
            else if (this.UseGlassLoopForCustomCalculation(pv, TargetModType))
            {
                ScriptVariable svarGlass = m_UnitOrSubunitVariables.FindVariable(VAR_GLASS_LIST);
                svarGlass.Used = true;
                sb.AppendLine( m_sIndent + VAR_PRICEVAL + " = 0.0F" );
                sb.AppendLine(m_sIndent + "For Each tmpGlass As Glass In " + svarGlass.FullVariableName);
                // The sum starts from zero, so an empty glass list yields 0.
                sb.Append(m_sIndent + "    " + VAR_PRICEVAL + " += " + FunctionName + "(subPMC.ContainingUnit, tmpGlass");
                this.AppendCustomCalculationParametersAfterUnit(sb, pv, TargetModType);
                sb.AppendLine( ")" );
                sb.AppendLine(m_sIndent + "Next tmpGlass");
                return;
            } // End if
            
            sb.Append(m_sIndent + "fVal = " + FunctionName + "(" + this.GetUnitAndGlassParams(TargetModType));
            this.AppendCustomCalculationParametersAfterUnit(sb, pv, TargetModType);
            sb.AppendLine( ")" );
        } // End private String GetCalculationParameterString

        /// <summary>
        /// Writes a DimensionalLookup call into fVal with the dimension set, the interpolation and
        /// rounding arguments, the table name and 0. Windowset targets use a parameter object that
        /// also takes the price book ID and data access. Non-glass subunit targets looking up
        /// overall rough opening with unit grilles loop over the glass list. All others pass the
        /// current unit and glass.
        /// </summary>
        private void GetDimensionParameterString(StringBuilder sb, RuleLookup pl, PriceModTypes TargetModType)
        {
            if (TargetModType == PriceModTypes.Windowset)
            {
                sb.Append(m_sIndent + "fVal = DimensionalLookup(New WindowsetPricingDimensionLookupParams(" + this.GetUnitAndGlassParams(TargetModType));
                sb.Append(", DimensionSets." + pl.CalcDimension.ToString() + ", " + this.GetRoundFirstParams(pl.LookupMethod));
                sb.AppendLine(", " + StringInQuotes(pl.Name) + ", 0, m_iPriceBookID, Me.DataAccess))");
                return;
            } // End if
            // In most circumstances we don't want to look up the subunit dimensions based on the
            // subunit grille, but for certain price mods SubUnitConditionUsesUnitGrilles is turned to true
            if ((SubUnitConditionUsesUnitGrilles) && (pl.CalcDimension == CustomCalculationDimensions.OverallRoughOpening)
                && PriceMod.IsSubUnitMod(TargetModType) && TargetModType != PriceModTypes.Glass)
            {
                // Sums the lookup over every glass of the current list instead of using the
                // subunit's own glass; the total starts at zero.
                ScriptVariable svarGlass = m_UnitOrSubunitVariables.FindVariable(VAR_GLASS_LIST);
                svarGlass.Used = true;
                sb.AppendLine( m_sIndent + VAR_PRICEVAL + " = 0.0F" );
                sb.AppendLine(m_sIndent + "For Each tmpGlass As Glass In " + svarGlass.FullVariableName);
                sb.Append(m_sIndent + "    " + VAR_PRICEVAL + " += DimensionalLookup(subPMC.ContainingUnit, tmpGlass");
                sb.Append(", DimensionSets." + pl.CalcDimension.ToString() + ", " + this.GetRoundFirstParams(pl.LookupMethod));
                sb.AppendLine(", " + StringInQuotes(pl.Name) + ", 0)");
                sb.AppendLine(m_sIndent + "Next tmpGlass");
            }
            else
            {
                sb.Append(m_sIndent + "fVal = DimensionalLookup(" + this.GetUnitAndGlassParams(TargetModType));
                sb.Append(", DimensionSets." + pl.CalcDimension.ToString() + ", " + this.GetRoundFirstParams(pl.LookupMethod));
                sb.AppendLine(", " + StringInQuotes(pl.Name) + ", 0)");
            }
        } // End private String GetDimensionParameterString

        /// <summary>
        /// Returns the unit and glass arguments for the current loop. A unit target passes its unit
        /// and Nothing, a subunit target its containing unit and glass, a windowset target a single
        /// windowset argument, and common or mull targets Nothing, Nothing.
        /// </summary>
        private String GetUnitAndGlassParams(PriceModTypes TargetModType)
        {
            String sUnit = "Nothing";
            String sGlass = "Nothing";

            if (TargetModType == PriceModTypes.Unit)
            {
                sUnit = "winPMC.ContainingUnit";
            }
            else if (PriceMod.IsSubUnitMod(TargetModType))
            {
                sUnit = "subPMC.ContainingUnit";
                sGlass = "subPMC.ContainingGlass";
            }
            else if (TargetModType == PriceModTypes.Windowset)
            {
                return "windowsetPMC.ContainingWindowset";
            } // End else
            return sUnit + ", " + sGlass;
        } // End GetUnitAndGlassParams

        /// <summary>
        /// Checks that a custom calculation fits the target level and the library, picks the script
        /// function for its variable kind, and writes the call through
        /// GetCalculationParameterString. Area, united inch and diagonal accept six dimension
        /// kinds, and radius united inch accepts only the unit dimension; perimeter kinds and unset
        /// variables throw.
        /// </summary>
        private void GeneratePricingActionCalculation(StringBuilder sb, CustomCalculation pv, PriceMod TargetPriceMod)
        {
            if (pv.Dimension != CustomCalculationDimensions.WindowGroup && PriceMod.IsMullModType(TargetPriceMod.Type))
                throw new NotSupportedException(pv.Name + " cannot be used to set a per mull price modifier " + TargetPriceMod.Name);
            if (pv.Dimension == CustomCalculationDimensions.SubUnit && !PriceMod.IsSubUnitMod(TargetPriceMod.Type))
                throw new NotSupportedException(pv.Name + " cannot be used to set a " + PriceMod.GetPriceModTypeDisplayNameLowerCase(TargetPriceMod.Type) + " price modifier " + TargetPriceMod.Name);

            String sFuncName = null;
            switch (pv.Variable)
            {
                case CustomCalculationVariables.Area:
                    if ((pv.Dimension == CustomCalculationDimensions.Unit) || (pv.Dimension == CustomCalculationDimensions.OverallRoughOpening) ||
                        (pv.Dimension == CustomCalculationDimensions.WindowGroup) || (pv.Dimension == CustomCalculationDimensions.SubUnit) ||
                        (pv.Dimension == CustomCalculationDimensions.WindowSet) || (pv.Dimension == CustomCalculationDimensions.OverallUnit))
                    {
                        sFuncName = "CalculateArea";
                    }
                    else
                        throw new NotImplementedException("Area calculations have not been implemented for the dimension type " + pv.Dimension);

                    break;
                case CustomCalculationVariables.UnitedInch:
                    if ((pv.Dimension == CustomCalculationDimensions.Unit) || (pv.Dimension == CustomCalculationDimensions.OverallRoughOpening) ||
                        (pv.Dimension == CustomCalculationDimensions.WindowGroup) || (pv.Dimension == CustomCalculationDimensions.SubUnit) ||
                        (pv.Dimension == CustomCalculationDimensions.WindowSet) || (pv.Dimension == CustomCalculationDimensions.OverallUnit))
                    {
                        sFuncName = "CalculateUnitedInch";
                    }
                    else
                        throw new NotImplementedException("United inch calculations have not been implemented for the dimension type " + pv.Dimension);

                    break;
                case CustomCalculationVariables.UnitedInchRadius:
                    if (pv.Dimension == CustomCalculationDimensions.Unit)
                    {
                        sFuncName = "CalculateRadiusUnitedInch";
                    }
                    else
                        throw new NotImplementedException("Radius united inch calculations have not been implemented for the dimension type " + pv.Dimension);

                    break;
                case CustomCalculationVariables.PerimeterLineal:
                    sFuncName = "CalculatePerimeterLineal";
                    throw new NotImplementedException("Perimeter lineal calculations are not yet implemented.");
                case CustomCalculationVariables.PerimeterRadius:
                    sFuncName = "CalculatePerimeterRadius";
                    throw new NotImplementedException("Perimeter radius calculations are not yet implemented.");
                case CustomCalculationVariables.None:
                    throw new NotImplementedException(pv.Name + " does not have its variable type set.");
                    #region "Diagonal pricing variable"
                case CustomCalculationVariables.Diagonal:
                    if (!this.SupportsDiagonalPricingVariable())
                        throw new NotSupportedException("Diagonal dimensions are not supported by your version of the standard PK libraries. Contact FENMERO to get an updated version of the standard PK. (pricing variable " + pv.Name + ")");
                    if ((pv.Dimension == CustomCalculationDimensions.Unit) || (pv.Dimension == CustomCalculationDimensions.OverallRoughOpening) ||
                        (pv.Dimension == CustomCalculationDimensions.WindowGroup) || (pv.Dimension == CustomCalculationDimensions.SubUnit) ||
                        (pv.Dimension == CustomCalculationDimensions.WindowSet) || (pv.Dimension == CustomCalculationDimensions.OverallUnit))
                    {
                        sFuncName = "CalculateDiagonal";
                    }
                    else
                        throw new NotImplementedException("Diagonal calculations have not been implemented for the dimension type " + pv.Dimension);

                    break;
                    #endregion
                    #region "Other pricing variables - For now the dimensions don't matter at all, just the parameters"
                case CustomCalculationVariables.OtherPricingVariable:
                    // Uses the same library support check as the diagonal variable.
                    if (!this.SupportsDiagonalPricingVariable())
                        throw new NotSupportedException("Other dimensional variables are not supported by your version of the standard PK libraries. Contact FENMERO to get an updated version of the standard PK. (pricing variable " + pv.Name + ")");
                    sFuncName = "CalculateOtherPricingVariable";
                    break;
                #endregion
                default:
                    throw new NotImplementedException("Unrecognized pricing variable type " + pv.Variable.ToString());
            } // End switch
            // The library checks for the dimension run after the function is chosen, so an
            // unsupported variable kind is reported before an unsupported dimension.
            if (pv.Dimension == CustomCalculationDimensions.WindowGroup && !this.SupportsWindowGroupDimensions())
                throw new NotSupportedException("Full wrapping / window group dimensions are not supported by your version of the standard PK libraries. Contact FENMERO to get an updated version of the standard PK. (pricing variable " + pv.Name + ")");
            if (pv.Dimension == CustomCalculationDimensions.SubUnit && !this.SupportsSubUnitDimensions())
                throw new NotSupportedException("Subunit dimensions are not supported by your version of the standard PK libraries. Contact FENMERO to get an updated version of the standard PK. (pricing variable " + pv.Name + ")");

            GetCalculationParameterString(sb, pv, TargetPriceMod.Type, sFuncName);
        } // End GeneratePricingActionCalculation

        #region "Generate Pricing Action Price Mod"
        /// <summary>
        /// Shortcut that reads the Value property of the source and targets the Value property.
        /// </summary>
        private void GeneratePricingActionPriceMod(StringBuilder sb, PriceMod ValuePriceMod, PriceMod TargetPriceMod)
        {
            GeneratePricingActionPriceMod(sb, ValuePriceMod, PriceModProperties.Value, TargetPriceMod, PriceModProperties.Value);    
        } // End GeneratePricingActionPriceMod
        /// <summary>
        /// Writes a line setting fVal from another price mod, using an expression that reaches the
        /// source from the target's loop. That is the same container when both share a type, a
        /// container list for a common target, the windowset's unit containers for a windowset
        /// target, and the enclosing unit or subunit container for unit and subunit targets.
        /// Subunit sources add their subunit type argument. Mull sources may feed only mull or
        /// common targets, and non-mull sources may not feed mull targets.
        /// </summary>
        private void GeneratePricingActionPriceMod(StringBuilder sb, PriceMod ValuePriceMod, PriceModProperties ValuePriceModProperty, PriceMod TargetPriceMod, PriceModProperties TargetPriceModProperty)
        {
            String sBody = String.Empty;
            // Common sources are read from the single wrapping container whatever the target is,
            // and always by value.
            if (ValuePriceMod.Type == PriceModTypes.Common)
            {
                sb.AppendLine(m_sIndent + VAR_PRICEVAL + " = m_CommonPriceMods.GetPriceModValue(" + StringInQuotes(ValuePriceMod.Name) + ")");
            }
            else if (PriceMod.IsMullModType(ValuePriceMod.Type))
            {
                // Same mull type: the value is read from the current mull container inside the
                // mull loop.
                if (TargetPriceMod.Type == ValuePriceMod.Type)
                {
                    sb.AppendLine(m_sIndent + VAR_PRICEVAL + " = mullPMC.GetPriceModValue(" + StringInQuotes(ValuePriceMod.Name) + ")");
                }
                else if (TargetPriceMod.Type == PriceModTypes.Common)
                {
                    // Common target: the value is read through the list of all mull containers,
                    // since common rules run outside any mull loop.
                    sb.AppendLine(m_sIndent + VAR_PRICEVAL + " = m_lMullPriceMods.GetPriceModValue(" + StringInQuotes(ValuePriceMod.Name) + ")");
                } // End else
                else
                {
                    throw new NotSupportedException("Mull price mod " + ValuePriceMod.Name + " may not be used to set unit/subunit price mod " + TargetPriceMod.Name);
                } // End else
            }
            else
            {
                if (PriceMod.IsMullModType(TargetPriceMod.Type))
                {
                    throw new NotSupportedException("Unit/subunit price mod " + ValuePriceMod.Name + " may not be used to set mull price mod " + TargetPriceMod.Name);
                } // End
                else if (TargetPriceMod.Type == ValuePriceMod.Type)
                {
                    // Source and target live in the same container
                    String sContainer = null;
                    // The container is chosen by the shared type: subunit, windowset, or unit for
                    // everything else.
                    if (PriceMod.IsSubUnitMod(ValuePriceMod.Type))
                        sContainer = VAR_PMC_SUBUNIT;
                    else if (ValuePriceMod.Type == PriceModTypes.Windowset)
                        sContainer = VAR_PMC_WINDOWSET;
                    else
                        sContainer = VAR_PMC_WIN;
                    // The {0} slot is filled with the getter for the requested property.
                    sBody = m_sIndent + VAR_PRICEVAL + " = " + sContainer + ".{0}(" + StringInQuotes(ValuePriceMod.Name) + ")";
                    switch (ValuePriceModProperty)
                    {
                        case PriceModProperties.ItemNumber:
                            sBody = String.Format(sBody, "GetPriceModItemNumber");
                            break;
                        case PriceModProperties.Quantity:
                            sBody = String.Format(sBody, "GetPriceModQuantity");
                            break;
                        case PriceModProperties.Value:
                            sBody = String.Format(sBody, "GetPriceModValue");
                            break;
                    }
                    sb.AppendLine(sBody);
                }
                else
                {
                    String sMethod = null;
                    String sSubUnitString = null;
                    // ValuePriceMod is not the same type as TargetPriceMod
                    if (TargetPriceMod.Type == PriceModTypes.Common)
                    {
                        // Common rules read unit and subunit mods through the list of all unit
                        // containers, and windowset mods through the list of windowset containers.
                        if (PriceMod.IsSubUnitMod(ValuePriceMod.Type))
                        {
                            // Source Is SubUnit
                            sMethod = VAR_PMCLIST_WIN;
                            sSubUnitString = GetSubUnitTypeString(ValuePriceMod.Type);
                        }
                        else if (ValuePriceMod.Type == PriceModTypes.Unit)
                        {
                            // Source Is Window
                            sMethod = VAR_PMCLIST_WIN;
                        }
                        else if (ValuePriceMod.Type == PriceModTypes.Windowset)
                        {
                            // Source Is Windowset
                            sMethod = VAR_PMCLIST_WINDOWSET;
                        } // End if
                    }
                    else if (TargetPriceMod.Type == PriceModTypes.Windowset)
                    {
                        // Windowset rules read unit and subunit mods through lwindowsetUnitPMC,
                        // the unit containers of the current windowset.
                        if (PriceMod.IsSubUnitMod(ValuePriceMod.Type))
                        {
                            // Source Is SubUnit
                            sMethod = VAR_PMC_WSWIN;
                            sSubUnitString = GetSubUnitTypeString(ValuePriceMod.Type);
                        }
                        else if (ValuePriceMod.Type == PriceModTypes.Unit)
                        {
                            // Source Is Window
                            sMethod = VAR_PMC_WSWIN;
                        }
                        else if (ValuePriceMod.Type == PriceModTypes.Windowset)
                        {
                            // Source Is Windowset
                            sMethod = VAR_PMCLIST_WINDOWSET;
                        } // End if
                    }
                    else if (TargetPriceMod.Type == PriceModTypes.Unit)
                    {
                        // We know the source is not a mull price mod
                        // We know that the source is not a common price mod, since that is handled above
                        if (PriceMod.IsSubUnitMod(ValuePriceMod.Type))
                        {
                            // Source Is SubUnit
                            sMethod = VAR_PMC_WIN;
                            // Unit rules read subunit mods through their own unit container
                            // together with the subunit type; any other source type reaching this
                            // branch throws.
                            sSubUnitString = GetSubUnitTypeString(ValuePriceMod.Type);
                        }
                        else
                        {
                            throw new NotImplementedException("Unrecognized price mod type for mod " + ValuePriceMod.Name);
                        } // End else
                    }
                    else
                    {
                        if (PriceMod.IsSubUnitMod(TargetPriceMod.Type))
                        {
                            // Subunit rules read unit mods from the enclosing unit container, and
                            // other subunit mods from the current subunit container with the
                            // source's subunit type.
                            if (ValuePriceMod.Type == PriceModTypes.Unit)
                            {
                                // Source Is Window
                                sMethod = VAR_PMC_WIN;
                            }
                            else
                            {
                                // Source Is SubUnit
                                sMethod = VAR_PMC_SUBUNIT;
                                sSubUnitString = GetSubUnitTypeString(ValuePriceMod.Type);
                            } // End else
                        }
                        else
                        {
                            throw new NotImplementedException("Unrecognized price mod type for mod " + TargetPriceMod.Name);
                        } // End else
                    } // End else
                    // For example, a common target reading the Value of glass mod G gives fVal =
                    // m_lUnitPriceMods.GetPriceModValue("G", SubUnitTypes.Glass).
                    sBody = m_sIndent + VAR_PRICEVAL + " = " + sMethod + ".{0}(" + StringInQuotes(ValuePriceMod.Name) + "{1})";
                    String sParams = sSubUnitString != null ? ", " + sSubUnitString : String.Empty;
                    switch (ValuePriceModProperty)
                    {
                        case PriceModProperties.ItemNumber:
                            // Item number reads leave out the subunit type argument.
                            sBody = String.Format(sBody, "GetPriceModItemNumber", String.Empty);
                            break;
                        case PriceModProperties.Quantity:
                            sBody = String.Format(sBody, "GetPriceModQuantity", sParams);
                            break;
                        case PriceModProperties.Value:
                            sBody = String.Format(sBody, "GetPriceModValue", sParams);
                            break;
                    }
                    sb.AppendLine(sBody);
                } //  End else
            } // End else
        } // End GeneratePricingActionPriceMod
        #endregion

        #region GeneratePriceMods Script Generation

        /// <summary>
        /// Number of generated For loops that enclose rules of a type: none for common or typeless,
        /// two for subunits (unit plus subunit loop), one for everything else. It decides how many
        /// Next lines close a level.
        /// </summary>
        private int LoopDepth(PriceModTypes Type)
        {
            int iDepth = 1;
            if (Type == PriceModTypes.Common || Type == PriceModTypes.None)
            {
                iDepth = 0;
            }
            else if (PriceMod.IsSubUnitMod(Type))
            {
                iDepth = 2;
            } // End else
            return iDepth;
        } // End private int LoopDepth

        /// <summary>
        /// Script expression for a subunit type; returns null for non-subunit types.
        /// </summary>
        private String GetSubUnitTypeString(PriceModTypes PMType)
        {
            String sSubUnitType = null;

            switch (PMType)
            {
                case PriceModTypes.Glass:
                    sSubUnitType = "SubUnitTypes.Glass";
                    break;
                case PriceModTypes.Slab:
                    sSubUnitType = "SubUnitTypes.Slab";
                    break;
                case PriceModTypes.Stile:
                    sSubUnitType = "SubUnitTypes.Stile";
                    break;
                case PriceModTypes.IntermediateStile:
                    sSubUnitType = "SubUnitTypes.IntermediateStile";
                    break;
                case PriceModTypes.Rail:
                    sSubUnitType = "SubUnitTypes.Rail";
                    break;
                case PriceModTypes.IntermediateRail:
                    sSubUnitType = "SubUnitTypes.IntermediateRail";
                    break;
                case PriceModTypes.WoodPanel:
                    sSubUnitType = "SubUnitTypes.WoodPanel";
                    break;
                case PriceModTypes.Sash:
                    sSubUnitType = "SubUnitTypes.Sash";
                    break;
            } // End switch
            return sSubUnitType;
        } // End private String GetSubUnitTypeString

        /// <summary>
        /// Name of the jagged property array for a subunit type, or null for other types.
        /// </summary>
        private String GetSubUnitPropsList(PriceModTypes PMType)
        {
            String sSubUnitPropsList = null;

            switch (PMType)
            {
                case PriceModTypes.Glass:
                    sSubUnitPropsList = VAR_PROPSLIST_GLASS;
                    break;
                case PriceModTypes.Slab:
                    sSubUnitPropsList = VAR_PROPSLIST_SLAB;
                    break;
                case PriceModTypes.Stile:
                    sSubUnitPropsList = VAR_PROPSLIST_STILE;
                    break;
                case PriceModTypes.IntermediateStile:
                    sSubUnitPropsList = VAR_PROPSLIST_INTSTILE;
                    break;
                case PriceModTypes.Rail:
                    sSubUnitPropsList = VAR_PROPSLIST_RAIL;
                    break;
                case PriceModTypes.IntermediateRail:
                    sSubUnitPropsList = VAR_PROPSLIST_INTRAIL;
                    break;
                case PriceModTypes.WoodPanel:
                    sSubUnitPropsList = VAR_PROPSLIST_WOODPANEL;
                    break;
                case PriceModTypes.Sash:
                    sSubUnitPropsList = VAR_PROPSLIST_SASH;
                    break;
            } // End switch

            return sSubUnitPropsList;
        } // End private String GetSubUnitPropsList

        /// <summary>
        /// Writes the Next lines and new For loops needed when consecutive rules change target
        /// type, then points the shared condition and history state at the new level. By default it
        /// closes every loop of the previous type and opens one for the new type. The exceptions:
        /// unit to subunit closes nothing; subunit to unit closes the subunit loop and opens
        /// nothing; subunit to another subunit replaces only the subunit loop; entering a subunit
        /// from any other type opens the unit loop first.
        /// </summary>
        private void SwitchLoops(PriceModTypes prevLoop, PriceModTypes thisLoop, StringBuilder sb, Version oStandardPKVersion, Boolean firstRule)
        {
            int iPrevLoopDepth = LoopDepth(prevLoop);
            Boolean bNewInnerLoop = true;
            Boolean bNewOuterLoop = false;

            Boolean thisLoopIsSubUnit = PriceMod.IsSubUnitMod(thisLoop);
            Boolean prevLoopIsSubUnit = PriceMod.IsSubUnitMod(prevLoop);

            Boolean thisLoopIsUnit = (thisLoop == PriceModTypes.Unit);

            if (prevLoop == PriceModTypes.Unit & thisLoopIsSubUnit)
            {
                // No loops need closing at all if we are going from unit loop to subunit loop
                iPrevLoopDepth = 0;
            }
            else if (prevLoopIsSubUnit & thisLoopIsUnit)
            {
                // Close one loop if we are going from subunit loop to unit loop
                iPrevLoopDepth = 1;
                // No new loop: the unit loop that stayed open becomes the current loop again.
                bNewInnerLoop = false;
            }
            else if (prevLoopIsSubUnit & thisLoopIsSubUnit)
            {
                // If both types are subunit loops, close one loop, but start two new loops
                iPrevLoopDepth = 1;
            }
            else if (thisLoopIsSubUnit)
            {
                // Start an extra enclosing loop if we are going into a subunit loop, but not from one
                bNewOuterLoop = true;
            }
            // For example, Glass followed by Windowset matches none of the cases above, so both
            // glass-level loops close and one windowset loop opens.
            for (int i = 0; i < iPrevLoopDepth; i++)
            {
                DecreaseIndent();
                sb.AppendLine(m_sIndent + "Next");
            } // End for
            // The first rule gets no leading blank line.
            if (!firstRule)
                sb.AppendLine();
            if (bNewOuterLoop)
                WriteStartLoop(PriceModTypes.Unit, sb, oStandardPKVersion);
            if (bNewInnerLoop)
                WriteStartLoop(thisLoop, sb, oStandardPKVersion);

            // Non-subunit types map to the window variables, so unit, windowset, common and mull
            // rules all use them for unit-level conditions.
            m_UnitOrSubunitVariables = GetWindowInfo(thisLoop);

            // Custom condition parameters name the container of the new level. The unit and mull
            // cases also reset the history index names, which matters when no new loop is written,
            // as in the subunit-to-unit switch.
            switch (thisLoop)
            {
                case PriceModTypes.None:
                    m_sCustomConditionParams = null;
                    m_CustomConditionContainer = null;
                    break;
                case PriceModTypes.Common:
                    m_sCustomConditionParams = "new CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID)";
                    m_CustomConditionContainer = m_WrapVariables;
                    break;
                case PriceModTypes.Windowset:
                    m_sCustomConditionParams = "new CustomPricingConditionParam(windowsetPMC, m_iPriceBookID)";
                    m_CustomConditionContainer = m_WindowSetVariables;
                    break;
                case PriceModTypes.Unit:
                    m_sCustomConditionParams = "new CustomPricingConditionParam(winPMC, m_iPriceBookID)";
                    m_CustomConditionContainer = m_WindowVariables;
                    m_sIUnit = VAR_UNITNUMBER;
                    m_sSubUnitType = "";
                    m_sISubUnit = "";
                    m_sIMull = "";
                    break;
                case PriceModTypes.Mull:
                case PriceModTypes.UnitToUnitMull:
                case PriceModTypes.StandardMull:
                    m_sCustomConditionParams = "new CustomPricingConditionParam(mullPMC, m_iPriceBookID)";
                    m_CustomConditionContainer = m_MullVariables;
                    m_sIUnit = "";
                    m_sSubUnitType = "";
                    m_sISubUnit = "";
                    m_sIMull = VAR_MULLNUMBER;
                    break;
                default:
                    if(PriceMod.IsSubUnitMod(thisLoop))
                    {
                        m_sCustomConditionParams = "new CustomPricingConditionParam(subPMC, m_iPriceBookID)";
                        m_CustomConditionContainer = m_UnitOrSubunitVariables;
                        m_sIUnit = VAR_UNITNUMBER;
                        m_sISubUnit = VAR_SUBUNITNUMBER;
                        m_sIMull = "";
                    } // End if
                    else
                        throw new NotImplementedException("Price modifier type " + thisLoop.ToString() + " is not supported by this version of the script generator.");
                    break;
            } // End switch (thisLoop
        } // End private void SwitchLoops

        /// <summary>
        /// Returns the property-class holder for a subunit type, or the window holder for every
        /// other type.
        /// </summary>
        private WindowInfo GetWindowInfo(PriceModTypes PMType)
        {
            WindowInfo wiVars = null;

            switch (PMType)
            {
                case PriceModTypes.Glass:
                    wiVars = m_GlassVariables;
                    break;
                case PriceModTypes.Slab:
                    wiVars = m_SlabVariables;
                    break;
                case PriceModTypes.Stile:
                    wiVars = m_StileVariables;
                    break;
                case PriceModTypes.Rail:
                    wiVars = m_RailVariables;
                    break;
                case PriceModTypes.IntermediateStile:
                    wiVars = m_IntStileVariables;
                    break;
                case PriceModTypes.IntermediateRail:
                    wiVars = m_IntRailVariables;
                    break;
                case PriceModTypes.WoodPanel:
                    wiVars = m_WoodPanelVariables;
                    break;
                case PriceModTypes.Sash:
                    wiVars = m_SashVariables;
                    break;
                default:
                    wiVars = m_WindowVariables;
                    break;
                } // End switch

            return wiVars;
        } // End private WindowInfo GetWindowInfo

        /// <summary>
        /// Writes the opening of the loop for one price mod type and the assignments of the current
        /// container and property variables, then records which loop indexes are in scope for
        /// history calls. A blank line ends every opening, and mull or unit-to-unit mull loops
        /// throw NotImplementedException.
        /// </summary>
        private void WriteStartLoop(PriceModTypes LoopType, StringBuilder sb, Version oStandardPKVersion)
        {
            switch (LoopType)
            {
                case PriceModTypes.None:
                    m_sIUnit = "";
                    m_sISubUnit = "";
                    m_sSubUnitType = "";
                    m_sIMull = "";
                    break;
                case PriceModTypes.Unit:
                    // VB For bounds are inclusive, so 0 To iWindowCount - 1 visits each window
                    // once and none when the count is 0.
                    sb.AppendLine(m_sIndent + "For iUnit As Integer = 0 To iWindowCount - 1");
                    IncreaseIndent();
                    sb.AppendLine(m_sIndent + "winPMC = m_lUnitPriceMods(iUnit)");
                    sb.AppendLine(m_sIndent + "winProps = lWinInfos(iUnit)");
                    sb.AppendLine(m_sIndent + "gaProps = lGaInfos(iUnit)");
                    // It is okay for a window to not be part of any windowset, but have a window set loop
                    // attached to it. This makes windowset-dependent pricing rules work.
                    if (this.SupportsWindowsetPriceMods())
                    {
                        // Finds the first windowset that contains the window; if none does,
                        // wsProps keeps the value it had before.
                        sb.AppendLine(m_sIndent + "For iWindowset As Integer = 0 To iWindowsetCount - 1");
                        IncreaseIndent();
                        // if this window is part of this windowset, then break out of the loop and
                        // keep the properties of the windowset that contains it
                        sb.AppendLine(m_sIndent + "If (lWsInfos(iWindowset).windowSet.Windows.Contains(winProps.oWindow))");
                        IncreaseIndent();
                        sb.AppendLine(m_sIndent + "wsProps = lWsInfos(iWindowset)");
                        sb.AppendLine(m_sIndent + "Exit For");
                        DecreaseIndent();
                        sb.AppendLine(m_sIndent + "End If");
                        DecreaseIndent();
                        sb.AppendLine(m_sIndent + "Next iWindowset");
                    } // End if SupportsWindowsetPriceMods()
                    // The unit index stays in scope for history until a later loop opening resets
                    // it.
                    m_sIUnit = VAR_UNITNUMBER;
                    m_sIMull = "";
                    break;
                case PriceModTypes.Windowset:
                    sb.AppendLine(m_sIndent + "For iWindowset As Integer = 0 To iWindowsetCount - 1");
                    IncreaseIndent();
                    sb.AppendLine(m_sIndent + "windowsetPMC = m_lWindowsetPriceMods(iWindowset)");
                    // From the threshold version on, the library supplies each windowset's unit
                    // containers; for older versions a list is built here by testing every window
                    // for membership.
                    if (ApplicationVersioning.VersionGreaterThanOrEqualTo(oStandardPKVersion,
                        ApplicationVersioning.CreateVersionFromText("3.5.1018.24")))
                    {
                        sb.AppendLine(m_sIndent + "lwindowsetUnitPMC = m_lWindowsetUnitPriceMods(iWindowset)");
                    }
                    else
                    {
                        sb.AppendLine(m_sIndent + "lwindowsetUnitPMC = New PriceModContainerList");
                        sb.AppendLine(m_sIndent + "For iUnit As Integer = 0 To iWindowCount - 1");
                        IncreaseIndent();
                        sb.AppendLine(m_sIndent + "If windowsetPMC.ContainingWindowset.Windows.Contains(lWinInfos(iUnit).oWindow) Then");
                        IncreaseIndent();
                        sb.AppendLine(m_sIndent + "lwindowsetUnitPMC.Add(m_lUnitPriceMods(iUnit))");
                        DecreaseIndent();
                        sb.AppendLine(m_sIndent + "End If");
                        DecreaseIndent();
                        sb.AppendLine(m_sIndent + "Next iUnit");
                    }
                    sb.AppendLine();

                    // Windowset rules may test window-level properties, so winProps and gaProps
                    // are set from the first window found in this windowset, and the flag breaks
                    // out of the outer loop once a match is found. With no match, both keep their
                    // earlier values.
                    sb.AppendLine(m_sIndent + "Dim bWinPropsFound As Boolean = False");
                    sb.AppendLine(m_sIndent + "For iUnit As Integer = 0 To iWindowCount - 1");
                    IncreaseIndent();
                    sb.AppendLine(m_sIndent + "For Each oEachWindow As AWindow In windowsetPMC.ContainingWindowset.Windows");
                    IncreaseIndent();
                    sb.AppendLine(m_sIndent + "If lWinInfos(iUnit).oWindow.Equals(oEachWindow) Then");
                    IncreaseIndent();
                    sb.AppendLine(m_sIndent + "winProps = lWinInfos(iUnit)");
                    sb.AppendLine(m_sIndent + "gaProps = lGaInfos(iUnit)");
                    sb.AppendLine(m_sIndent + "bWinPropsFound = True");
                    sb.AppendLine(m_sIndent + "Exit For");
                    DecreaseIndent();
                    sb.AppendLine(m_sIndent + "End If");
                    DecreaseIndent();
                    sb.AppendLine(m_sIndent + "Next");

                    sb.AppendLine(m_sIndent + "If bWinPropsFound Then");
                    IncreaseIndent();
                    sb.AppendLine(m_sIndent + "Exit For");
                    DecreaseIndent();
                    sb.AppendLine(m_sIndent + "End If");
                    DecreaseIndent();
                    sb.AppendLine(m_sIndent + "Next iUnit");

                    // Indexed by the same iWindowset as the windowset container list.
                    sb.AppendLine(m_sIndent + "wsProps = lWsInfos(iWindowset)");

                    // Windowset rules record no unit, subunit or mull index.
                    m_sIUnit = "";
                    m_sISubUnit = "";
                    m_sSubUnitType = "";
                    m_sIMull = "";

                    break;
                case PriceModTypes.Mull:
                case PriceModTypes.UnitToUnitMull:
                    throw new NotImplementedException(LoopType.ToString() + " type price mods are not yet supported");
                case PriceModTypes.StandardMull:
                    sb.AppendLine(m_sIndent + "For iMull As Integer = 0 To iMullCount - 1");
                    IncreaseIndent();
                    sb.AppendLine(m_sIndent + "mullPMC = m_lMullPriceMods(iMull)");
                    sb.AppendLine(m_sIndent + "mullProps = lMullInfos(iMull)");
                    // Mull and common rules have no unit loop, so window, grille and windowset
                    // properties come from the first entries; GeneratePriceMods exits early when
                    // there are no windows, so lWinInfos(0) exists.
                    sb.AppendLine(m_sIndent + "winProps = lWinInfos(0)");
                    sb.AppendLine(m_sIndent + "gaProps = lGaInfos(0)");
                    sb.AppendLine(m_sIndent + "wsProps = lWsInfos(0)");
                    // Marks the mull class Used so that mullProps and the mull property array are
                    // declared.
                    m_MullVariables.Used = true;
                    m_sIUnit = "";
                    m_sISubUnit = "";
                    m_sSubUnitType = "";
                    m_sIMull = VAR_MULLNUMBER;
                    break;
                case PriceModTypes.Common:
                    sb.AppendLine(m_sIndent + "winProps = lWinInfos(0)");
                    sb.AppendLine(m_sIndent + "gaProps = lGaInfos(0)");
                    sb.AppendLine(m_sIndent + "wsProps = lWsInfos(0)");
                    m_sIUnit = "";
                    m_sISubUnit = "";
                    m_sSubUnitType = "";
                    m_sIMull = "";
                    break;
                default:
                    // Subunit loops index winPMC and iUnit, so they must sit inside a unit loop;
                    // SwitchLoops opens one first when needed.
                    if (PriceMod.IsSubUnitMod(LoopType))
                    {
                        String sSubUnitType = GetSubUnitTypeString(LoopType);
                        WindowInfo wininfo = GetWindowInfo(LoopType);
                        String sSubUnitProps = GetSubUnitPropsList(LoopType);
                        sb.AppendLine(m_sIndent + "For iSubUnit As Integer = 0 To winPMC.lSubUnits(" + sSubUnitType + ").Count - 1");
                        IncreaseIndent();
                        // subunitProps is declared inside the loop with the class of this subunit
                        // type, so each subunit loop has its own typed variable.
                        sb.AppendLine(m_sIndent + "Dim subunitProps As " + wininfo.ClassName);
                        sb.AppendLine(m_sIndent + "subPMC = winPMC.lSubUnits(" + sSubUnitType + ")(iSubUnit)");
                        // Reads the jagged array filled at the top of GeneratePriceMods; marking
                        // the class Used makes SetupVariablesForPricing declare and fill that
                        // array.
                        sb.AppendLine(m_sIndent + "subunitProps = " + sSubUnitProps + "(iUnit)(iSubUnit)");
                        wininfo.Used = true;
                        m_sISubUnit = VAR_SUBUNITNUMBER;
                        m_sSubUnitType = sSubUnitType;
                        m_sIMull = "";
                    }
                    else
                        throw new NotImplementedException("Price modifier type " + LoopType.ToString() + " is not supported by this version of the script generator.");
                    break;
            } // End switch (LoopType
            sb.AppendLine();
        } // End private void WriteStartLoop

        /// <summary>
        /// This will declare all the variables needed to generate the price mod script,
        /// if this is not called during the generation of the scripts then the variable declarative
        /// statements will not be generated.
        /// </summary>
        /// <param name="GeneratePriceModsMainFunctionSB"></param>
        /// <param name="lMods"></param>
        /// <param name="typelessSubFunctionParameters"></param>
        /// <param name="typelessSubFunctionParameterDefinitions"></param>
        /// <param name="typelessSubFunctionVariableDefinitions"></param>
        /// <param name="typeSpecificSubFunctionParameters"></param>
        /// <param name="typeSpecificSubFunctionParameterDefinitions"></param>
        /// <param name="typeSpecificSubFunctionVariableDefinitions"></param>
        private void SetupVariablesForPricing(StringBuilder GeneratePriceModsMainFunctionSB, PriceModList lMods,
                                              out String typelessSubFunctionParameters, out String typelessSubFunctionParameterDefinitions, out String typelessSubFunctionVariableDefinitions,
                                              out String typeSpecificSubFunctionParameters, out String typeSpecificSubFunctionParameterDefinitions, out String typeSpecificSubFunctionVariableDefinitions)
        {
            // Writes the main sub's declarations and property-array setup, and returns six
            // strings: argument list, parameter definitions and local declarations for typeless
            // subroutines, and the same three for type-specific ones. Typeless subroutines get
            // counts and whole arrays because they open their own loops. Type-specific ones get
            // the current property objects, with the current container and index added per group.
            // Must run after the rule body is generated, since it reads the Used flags.
            StringBuilder sbTypelessParams = new StringBuilder();
            StringBuilder sbTypelessParamDefs = new StringBuilder();
            StringBuilder sbTypelessVariableDefs = new StringBuilder();
            StringBuilder sbTypeSpecificParams = new StringBuilder();
            StringBuilder sbTypeSpecificParamDefs = new StringBuilder();
            StringBuilder sbTypeSpecificVariableDefs = new StringBuilder();
            String sVarName;
            String sVarDef;
            String sLine;

            List<PriceModTypes> lPMTypesToUse;

            if (USE_ALL_VARIABLES_IN_GENERATEPRICEMODS)
            {
                lPMTypesToUse = new List<PriceModTypes>();
                // Enum.GetValues returns one entry per name, so a value shared by two names would
                // appear twice; the Contains check keeps each type once.
                foreach (PriceModTypes pmtype in Enum.GetValues(typeof(PriceModTypes)))
                {
                    if (!lPMTypesToUse.Contains(pmtype)) lPMTypesToUse.Add(pmtype);
                } // End foreach
            }
            else
            {
                lPMTypesToUse = lMods.GetTypes();
            } // End else

            // Subunit types are collected separately because each needs its own property array and
            // fill loop below.
            List<PriceModTypes> lSubTypesToUse = new List<PriceModTypes>(lPMTypesToUse.Count);
            Boolean bUseANY_SubTypes = false;

            foreach (PriceModTypes pmt in lPMTypesToUse)
            {
                if (PriceMod.IsSubUnitMod(pmt))
                {
                    bUseANY_SubTypes = true;
                    lSubTypesToUse.Add(pmt);
                } // End if
            } // End foreach
            GeneratePriceModsMainFunctionSB.AppendLine();

            // Variables declared in the main sub and in every sub routine
            sLine = m_sIndent + "Dim tmpCondition As Boolean";
            // tmpCondition, fVal and fRuleVal are declared in the main sub and in both kinds of
            // subroutine, since every rule body uses them.
            GeneratePriceModsMainFunctionSB.AppendLine(sLine);
            sbTypelessVariableDefs.AppendLine(sLine);
            sbTypeSpecificVariableDefs.AppendLine(sLine);
            sLine = m_sIndent + "Dim fVal As Single";
            GeneratePriceModsMainFunctionSB.AppendLine(sLine);
            sbTypelessVariableDefs.AppendLine(sLine);
            sbTypeSpecificVariableDefs.AppendLine(sLine);
            sLine = m_sIndent + "Dim " + VAR_RULEVAL + " As Single";
            GeneratePriceModsMainFunctionSB.AppendLine(sLine);
            sbTypelessVariableDefs.AppendLine(sLine);
            sbTypeSpecificVariableDefs.AppendLine(sLine);
            // Optional temporaries are declared everywhere once any generated line used them,
            // because that line may end up in any subroutine.
            if (USE_ALL_VARIABLES_IN_GENERATEPRICEMODS || m_TmpDim.Used)
            {
                sLine = m_sIndent + m_TmpDim.GetDeclaration();
                GeneratePriceModsMainFunctionSB.AppendLine(sLine);
                sbTypelessVariableDefs.AppendLine(sLine);
                sbTypeSpecificVariableDefs.AppendLine(sLine);
            } // End if
            if (USE_ALL_VARIABLES_IN_GENERATEPRICEMODS || m_Attr1.Used)
            {
                sLine = m_sIndent + m_Attr1.GetDeclaration();
                GeneratePriceModsMainFunctionSB.AppendLine(sLine);
                sbTypelessVariableDefs.AppendLine(sLine);
                sbTypeSpecificVariableDefs.AppendLine(sLine);
            } // End if
            if (USE_ALL_VARIABLES_IN_GENERATEPRICEMODS || m_Attr2.Used)
            {
                sLine = m_sIndent + m_Attr2.GetDeclaration();
                GeneratePriceModsMainFunctionSB.AppendLine(sLine);
                sbTypelessVariableDefs.AppendLine(sLine);
                sbTypeSpecificVariableDefs.AppendLine(sLine);
            } // End if
            if (USE_ALL_VARIABLES_IN_GENERATEPRICEMODS || m_Attr3.Used)
            {
                sLine = m_sIndent + m_Attr3.GetDeclaration();
                GeneratePriceModsMainFunctionSB.AppendLine(sLine);
                sbTypelessVariableDefs.AppendLine(sLine);
                sbTypeSpecificVariableDefs.AppendLine(sLine);
            } // End if

            // Counters
            sVarName = VAR_COUNT_WIN;
            // Each Append adds a trailing ", ", which is trimmed once at the end.
            sVarDef = sVarName + " As Integer";
            // The count is fixed at the start of the sub. For example, 3 windows give 3, and the
            // arrays below are declared with upper bound 2, which in VB means three slots.
            GeneratePriceModsMainFunctionSB.AppendLine(m_sIndent + "Dim " + sVarDef + " = m_Common.Windows.Count");
            sbTypelessParams.Append(sVarName).Append(", ");
            sbTypelessParamDefs.Append(sVarDef).Append(", ");

            sVarName = VAR_COUNT_MULL;
            sVarDef = sVarName + " As Integer";
            GeneratePriceModsMainFunctionSB.AppendLine(m_sIndent + "Dim " + sVarDef + " = m_lMullPriceMods.Count");
            sbTypelessParams.Append(sVarName).Append(", ");
            sbTypelessParamDefs.Append(sVarDef).Append(", ");

            // The windowset count exists only when the library supports windowset price mods,
            // matching the guard in WriteStartLoop.
            if (this.SupportsWindowsetPriceMods())
            {
                sVarName = VAR_COUNT_WINDOWSET;
                sVarDef = sVarName + " As Integer";
                GeneratePriceModsMainFunctionSB.AppendLine(m_sIndent + "Dim " + sVarDef + " = m_lWindowsetPriceMods.Count");
                sbTypelessParams.Append(sVarName).Append(", ");
                sbTypelessParamDefs.Append(sVarDef).Append(", ");
            } // End if

            // Price mod containers
            GeneratePriceModsMainFunctionSB.AppendLine(m_sIndent + "Dim oWindow As AWindow");
            // Container variables are declared in the main sub and in typeless subroutines, which
            // assign them in their own loops; type-specific subroutines receive the ones they need
            // as parameters.
            sLine = m_sIndent + "Dim winPMC As PriceModContainer";
            sbTypelessVariableDefs.AppendLine(sLine);
            GeneratePriceModsMainFunctionSB.AppendLine(sLine);
            sLine = m_sIndent + "Dim windowsetPMC As PriceModContainer";
            sbTypelessVariableDefs.AppendLine(sLine);
            GeneratePriceModsMainFunctionSB.AppendLine(sLine);
            sLine = m_sIndent + "Dim lwindowsetUnitPMC As PriceModContainerList";
            sbTypelessVariableDefs.AppendLine(sLine);
            GeneratePriceModsMainFunctionSB.AppendLine(sLine);
            sLine = m_sIndent + "Dim mullPMC As PriceModContainer";
            sbTypelessVariableDefs.AppendLine(sLine);
            GeneratePriceModsMainFunctionSB.AppendLine(sLine);
            // subPMC is needed only when some subunit type is present, by the fill loop below and
            // by the subunit loops.
            if (USE_ALL_VARIABLES_IN_GENERATEPRICEMODS | bUseANY_SubTypes)
            {
                sLine = m_sIndent + "Dim subPMC As PriceModContainer";
                sbTypelessVariableDefs.AppendLine(sLine);
                GeneratePriceModsMainFunctionSB.AppendLine(sLine);
            } // End if

            // Wrapping
            if (USE_ALL_VARIABLES_IN_GENERATEPRICEMODS || m_WrapVariables.Used)
            {
                sVarName = VAR_WRAP;
                sVarDef = sVarName + " As AVSAWrapping";
                // The wrapping comes from the first window; the wrap properties are built from it
                // on the next line and passed to both kinds of subroutine.
                GeneratePriceModsMainFunctionSB.AppendLine(m_sIndent + "Dim " + sVarDef + " = m_Common.Windows(0).ParentWrapping");
                sbTypelessParams.Append(sVarName).Append(", ");
                sbTypelessParamDefs.Append(sVarDef).Append(", ");
                sbTypeSpecificParams.Append(sVarName).Append(", ");
                sbTypeSpecificParamDefs.Append(sVarDef).Append(", ");

                sVarName = VAR_PROPS_WRAP;
                sVarDef = sVarName + " As " + m_WrapVariables.ClassName;
                GeneratePriceModsMainFunctionSB.AppendLine(m_sIndent + "Dim " + sVarDef + " = New " + m_WrapVariables.ClassName + "(oWrap)");
                sbTypelessParams.Append(sVarName).Append(", ");
                sbTypelessParamDefs.Append(sVarDef).Append(", ");
                sbTypeSpecificParams.Append(sVarName).Append(", ");
                sbTypeSpecificParamDefs.Append(sVarDef).Append(", ");
            } // End if

            // Windowsets
            sVarName = VAR_PROPS_WS;
            sVarDef = sVarName + " As " + m_WindowSetVariables.ClassName;
            // wsProps starts as Nothing in the main sub and in typeless subs, and is set by the
            // windowset, unit, mull and common loop openings.
            sLine = m_sIndent + "Dim " + sVarDef + " = Nothing";
            GeneratePriceModsMainFunctionSB.AppendLine(sLine);
            sbTypelessVariableDefs.AppendLine(sLine);
            sbTypeSpecificParams.Append(sVarName).Append(", ");
            sbTypeSpecificParamDefs.Append(sVarDef).Append(", ");

            // One windowset property object per windowset in the order, built right here; with no
            // windowsets the upper bound is -1 and the array is empty.
            GeneratePriceModsMainFunctionSB.AppendLine(m_sIndent + "Dim lWsInfos(m_Common.WindowSets.Count - 1) As " + m_WindowSetVariables.ClassName);
            sbTypelessParams.Append(VAR_PROPSLIST_WS).Append(", ");
            sbTypelessParamDefs.Append("lWsInfos As " + m_WindowSetVariables.ClassName + "()").Append(", ");
            GeneratePriceModsMainFunctionSB.AppendLine(m_sIndent + "For iWindowset  As Integer = 0 To m_Common.WindowSets.Count - 1");
            IncreaseIndent();
            GeneratePriceModsMainFunctionSB.AppendLine(m_sIndent + "lWsInfos(iWindowset) = New " + m_WindowSetVariables.ClassName + "(m_Common.WindowSets(iWindowset))");
            DecreaseIndent();
            GeneratePriceModsMainFunctionSB.AppendLine(m_sIndent + "Next iWindowset");
            GeneratePriceModsMainFunctionSB.AppendLine();

            // Window group
            if (USE_ALL_VARIABLES_IN_GENERATEPRICEMODS || m_WindowGroupVariables.Used)
            {
                sVarName = VAR_WINDOWGROUP;
                sVarDef = sVarName + " As AWindowGroup";
                GeneratePriceModsMainFunctionSB.AppendLine(m_sIndent + "Dim " + sVarDef + " = Nothing");
                // The window group is reached through the first window's windowset, which may be
                // Nothing; in that case the group stays Nothing.
                GeneratePriceModsMainFunctionSB.AppendLine(m_sIndent + "If Not m_Common.Windows(0).ParentWindowset Is Nothing Then");
                GeneratePriceModsMainFunctionSB.AppendLine(m_sIndent + INDENT_ONCE + sVarName + " = m_Common.Windows(0).ParentWindowset.ParentWindowGroup");
                GeneratePriceModsMainFunctionSB.AppendLine(m_sIndent + "End If");

                sVarName = VAR_PROPS_WG;
                sVarDef = sVarName + " As " + m_WindowGroupVariables.ClassName;
                GeneratePriceModsMainFunctionSB.AppendLine(m_sIndent + "Dim " + sVarDef + " = New " + m_WindowGroupVariables.ClassName + "(windowGroup)");
                sbTypelessParams.Append(sVarName).Append(", ");
                sbTypelessParamDefs.Append(sVarDef).Append(", ");
                sbTypeSpecificParams.Append(sVarName).Append(", ");
                sbTypeSpecificParamDefs.Append(sVarDef).Append(", ");
            } // End if

            // Mulls
            if (USE_ALL_VARIABLES_IN_GENERATEPRICEMODS || m_MullVariables.Used)
            {
                sLine = m_sIndent + "Dim mullProps As " + m_MullVariables.ClassName;
                sbTypelessVariableDefs.AppendLine(sLine);
                GeneratePriceModsMainFunctionSB.AppendLine(sLine);
                // Mull property objects are built from each mull container's mull in container
                // order, so lMullInfos(iMull) matches m_lMullPriceMods(iMull).
                GeneratePriceModsMainFunctionSB.AppendLine(m_sIndent + "Dim lMullInfos(iMullCount - 1) As " + m_MullVariables.ClassName);
                sbTypelessParams.Append(VAR_PROPSLIST_MULL).Append(", ");
                sbTypelessParamDefs.Append("lMullInfos As " + m_MullVariables.ClassName + "()").Append(", ");
                GeneratePriceModsMainFunctionSB.AppendLine(m_sIndent + "For iMull As Integer = 0 To iMullCount - 1");
                IncreaseIndent();
                GeneratePriceModsMainFunctionSB.AppendLine(m_sIndent + "lMullInfos(iMull) = New " + m_MullVariables.ClassName + "(m_lMullPriceMods(iMull).ContainingMull)");
                DecreaseIndent();
                GeneratePriceModsMainFunctionSB.AppendLine(m_sIndent + "Next iMull");
            } // End if

            // Windows
            sVarName = VAR_PROPS_WIN;
            sVarDef = sVarName + " As " + m_WindowVariables.ClassName;
            sLine = m_sIndent + "Dim " + sVarDef;
            sbTypelessVariableDefs.AppendLine(sLine);
            GeneratePriceModsMainFunctionSB.AppendLine(sLine);
            sbTypeSpecificParams.Append(sVarName).Append(", ");
            sbTypeSpecificParamDefs.Append(sVarDef).Append(", ");
            // The window and GA arrays are sized here but filled in the per-window loop below.
            GeneratePriceModsMainFunctionSB.AppendLine(m_sIndent + "Dim lWinInfos(iWindowCount - 1) As " + m_WindowVariables.ClassName);
            sbTypelessParams.Append(VAR_PROPSLIST_WIN).Append(", ");
            sbTypelessParamDefs.Append("lWinInfos As " + m_WindowVariables.ClassName + "()").Append(", ");

            // Grille apps
            sVarName = VAR_PROPS_GA;
            sVarDef = sVarName + " As " + m_GAVariables.ClassName;
            sLine = m_sIndent + "Dim " + sVarDef;
            sbTypelessVariableDefs.AppendLine(sLine);
            GeneratePriceModsMainFunctionSB.AppendLine(sLine);
            sbTypeSpecificParams.Append(sVarName).Append(", ");
            sbTypeSpecificParamDefs.Append(sVarDef).Append(", ");
            GeneratePriceModsMainFunctionSB.AppendLine(m_sIndent + "Dim lGaInfos(iWindowCount - 1) As " + m_GAVariables.ClassName);
            sbTypelessParams.Append(VAR_PROPSLIST_GA).Append(", ");
            sbTypelessParamDefs.Append("lGaInfos As " + m_GAVariables.ClassName + "()").Append(", ");

            // Subunits
            foreach (PriceModTypes pmt in lSubTypesToUse)
            {
                WindowInfo wiVars = GetWindowInfo(pmt);
                if (USE_ALL_VARIABLES_IN_GENERATEPRICEMODS || wiVars.Used)
                {
                    String sPropsList = GetSubUnitPropsList(pmt);
                    // Declared with one outer slot per window; each inner array is created in the
                    // fill loop with that unit's subunit count.
                    GeneratePriceModsMainFunctionSB.AppendLine(m_sIndent + "Dim " + sPropsList + "(iWindowCount - 1)() As " + wiVars.ClassName);
                    sbTypelessParams.Append(sPropsList).Append(", ");
                    sbTypelessParamDefs.Append(sPropsList + " As " + wiVars.ClassName + "()()").Append(", ");
                } // End if
            } // End foreach

            GeneratePriceModsMainFunctionSB.AppendLine(m_sIndent + "For iUnit As Integer = 0 To iWindowCount - 1");
            IncreaseIndent();
            GeneratePriceModsMainFunctionSB.AppendLine(m_sIndent + "oWindow = m_Common.Windows(iUnit)");
            GeneratePriceModsMainFunctionSB.AppendLine(m_sIndent + "lWinInfos(iUnit) = New " + m_WindowVariables.ClassName + "(oWindow)");
            if (SubUnitConditionUsesUnitGrilles)
                GeneratePriceModsMainFunctionSB.AppendLine(m_sIndent + "lGaInfos(iUnit) = New " + m_GAVariables.ClassName + "(oWindow.GetGrilleAppFromThisOrParent())");
            else
                GeneratePriceModsMainFunctionSB.AppendLine(m_sIndent + "lGaInfos(iUnit) = New " + m_GAVariables.ClassName + "(oWindow.GrilleApp)");

            // For each window, the unit container is fetched; then, for each used subunit type,
            // its inner array is sized and filled from the subunit containers. For unused types
            // only subPMC is assigned.
            if (USE_ALL_VARIABLES_IN_GENERATEPRICEMODS | bUseANY_SubTypes)
            {
                GeneratePriceModsMainFunctionSB.AppendLine(m_sIndent + "winPMC = m_lUnitPriceMods(iUnit)");
                GeneratePriceModsMainFunctionSB.AppendLine(m_sIndent + "Dim iSubUnitCount As Integer");
                foreach (PriceModTypes pmt in lSubTypesToUse)
                {
                    WindowInfo wiVars = GetWindowInfo(pmt);
                    String sPropsList = GetSubUnitPropsList(pmt);
                    String sSubUnitType = GetSubUnitTypeString(pmt);
                    GeneratePriceModsMainFunctionSB.AppendLine(m_sIndent + "iSubUnitCount = winPMC.lSubUnits(" + sSubUnitType + ").Count");
                    if (USE_ALL_VARIABLES_IN_GENERATEPRICEMODS || wiVars.Used)
                        GeneratePriceModsMainFunctionSB.AppendLine(m_sIndent + sPropsList + "(iUnit) = New " + wiVars.ClassName + "(iSubUnitCount - 1) {}");
                    GeneratePriceModsMainFunctionSB.AppendLine(m_sIndent + "For iSubUnit As Integer = 0 To iSubUnitCount - 1");
                    GeneratePriceModsMainFunctionSB.AppendLine(m_sIndent + "    subPMC = winPMC.lSubUnits(" + sSubUnitType + ")(iSubUnit)");
                    if (USE_ALL_VARIABLES_IN_GENERATEPRICEMODS || wiVars.Used)
                    {
                        GeneratePriceModsMainFunctionSB.Append(m_sIndent + INDENT_ONCE + sPropsList + "(iUnit)(iSubUnit) = New ");
                        GeneratePriceModsMainFunctionSB.AppendLine(wiVars.ClassName + "(subPMC.ContainingUnit)");
                    } // End if
                    GeneratePriceModsMainFunctionSB.AppendLine(m_sIndent + "Next iSubUnit");
                } // End foreach
            } // End if

            DecreaseIndent();
            GeneratePriceModsMainFunctionSB.AppendLine(m_sIndent + "Next iUnit"); // End unit For Loop
            GeneratePriceModsMainFunctionSB.AppendLine();

            // Remove the trailing ", " from the parameter lists
            if (sbTypelessParams.Length != 0) sbTypelessParams.Remove(sbTypelessParams.Length - 2, 2);
            // Removes the final ", " added after the last entry; a list to which nothing was
            // appended stays empty.
            if (sbTypelessParamDefs.Length != 0) sbTypelessParamDefs.Remove(sbTypelessParamDefs.Length - 2, 2);
            if (sbTypeSpecificParams.Length != 0) sbTypeSpecificParams.Remove(sbTypeSpecificParams.Length - 2, 2);
            if (sbTypeSpecificParamDefs.Length != 0) sbTypeSpecificParamDefs.Remove(sbTypeSpecificParamDefs.Length - 2, 2);

            typelessSubFunctionParameters = sbTypelessParams.ToString();
            typelessSubFunctionParameterDefinitions = sbTypelessParamDefs.ToString();
            typelessSubFunctionVariableDefinitions = sbTypelessVariableDefs.ToString();
            typeSpecificSubFunctionParameters = sbTypeSpecificParams.ToString();
            typeSpecificSubFunctionParameterDefinitions = sbTypeSpecificParamDefs.ToString();
            typeSpecificSubFunctionVariableDefinitions = sbTypeSpecificVariableDefs.ToString();
        } // End private void SetupVariablesForPricing

        /// <summary>
        /// Returns whether the given standard PK version supports windowset price mods
        /// defaults to false
        /// </summary>
        /// <returns></returns>
        protected virtual Boolean SupportsWindowsetPriceMods()
        {
            // Computed on the first call and cached in the field as 1 or 2; empty library version
            // text counts as not supported.
            if (m_iSupportsWindowsetPriceMods == 0)
            {
                if (!string.IsNullOrEmpty(m_sStdPKVersion) &&
                    ApplicationVersioning.VersionGreaterThanOrEqualTo(ApplicationVersioning.CreateVersionFromText(m_sStdPKVersion), ApplicationVersioning.CreateVersionFromText("3.5.1017.0")))
                {
                    m_iSupportsWindowsetPriceMods = 1;
                }
                else
                    m_iSupportsWindowsetPriceMods = 2;
            } // End if
            return m_iSupportsWindowsetPriceMods == 1;
        }

        /// <summary>
        /// Takes a price mod and outputs the New ScriptPriceMod() line for setting up price mods
        /// </summary>
        /// <param name="pm"></param>
        /// <param name="standardPKVersion"></param>
        /// <returns></returns>
        private String GetNewScriptMod(PriceMod pm, Version standardPKVersion)
        {
            // Builds the constructor expression from name, temporary flag, ID, minimum and
            // maximum, followed by version-dependent trailing arguments. For example, a mod named
            // Base, not temporary, with ID 12 and no lower bound starts as New
            // ScriptPriceMod("Base", False, 12, Single.MinValue, and so on.
            StringBuilder sb = new StringBuilder();
            sb.AppendFormat("New ScriptPriceMod({0}", StringInQuotes(pm.Name));
            sb.AppendFormat(", {0}, {1}", pm.Temporary.ToString(), pm.ID.ToString());
            // double.MinValue and double.MaxValue mean no bound; they lie outside the Single
            // range, so Single's own limits are written instead.
            sb.AppendFormat(", {0}", (pm.MinValue == double.MinValue) ? "Single.MinValue" : FloatConstant(pm.MinValue));
            sb.AppendFormat(", {0}", (pm.MaxValue == double.MaxValue) ? "Single.MaxValue" : FloatConstant(pm.MaxValue));
            // Older libraries take optional trailing arguments: default quantity and profile
            // category together, the default quantity alone when it is above -1, or nothing.
            if (ApplicationVersioning.VersionLessThan(standardPKVersion, ApplicationVersioning.CreateVersionFromText("1035.0.0.0")))
            {
                if (!String.IsNullOrEmpty( pm.ProfileCategoryBackendName ) )
                {
                    sb.AppendFormat(", {0}, {1}", FloatConstant(pm.DefaultQuantity), StringInQuotes(pm.ProfileCategoryBackendName));
                }
                else if (pm.DefaultQuantity > -1)
                    sb.AppendFormat(", {0}", FloatConstant(pm.DefaultQuantity));
            }
            else
            {
                // Newer libraries always take four more arguments. Categories other than Promotion
                // and CatalogListPrice are written as Discount, and a null profile category or
                // grouper becomes an empty string.
                String sPriceModCategory = "ScriptPriceModCategory.Discount";
                switch (pm.Category)
                {
                    case PriceModCategory.Promotion:
                        sPriceModCategory = "ScriptPriceModCategory.Promotion";
                        break;
                    case PriceModCategory.CatalogListPrice:
                        sPriceModCategory = "ScriptPriceModCategory.CatalogListPrice";
                        break;
                }
                sb.AppendFormat(", {0}, {1}, {2}, {3}", FloatConstant(pm.DefaultQuantity),
                    StringInQuotes( pm.ProfileCategoryBackendName ?? "" ), sPriceModCategory, StringInQuotes(pm.Grouper ?? ""));
                
            }
            sb.Append(")");
            return sb.ToString();
        } // End GetNewScriptMod

        // Generate actual rule code
        private void GenerateRuleListPricingScript(StringBuilder functionScript, RuleDefinitionList ruleList, PriceModTypes parentGroupType, String methodName, Dictionary<String, StringBuilder> typeSpecificGroupFunctions, Dictionary<String, String> typeSpecificGroupParameterDefs, Dictionary<String, StringBuilder> typelessGroupSubFunctions, Version oStandardPKVersion)
        {
            // Writes the rules of one list, opening and closing loops as the target type changes
            // and sharing one If block among consecutive rules with the same condition. Each rule
            // group becomes a subroutine whose body is generated recursively. At the top level
            // (parentGroupType None) it closes the loops it opened; inside a typed group the loops
            // belong to the caller. A typeless group's subroutine starts with no loop, so it opens
            // and closes its own.
            RuleDefinition previousRule = null;
            PriceModTypes gprev = parentGroupType;
            foreach (RuleDefinition ruleDef in ruleList)
            {
                PriceModTypes gthis = ruleDef.PriceModTypeForGroupOrAction;
                // A rule with no target type is allowed only as a pure group, with neither a
                // condition nor an action.
                if (gthis == PriceModTypes.None)
                {
                	if (ruleDef.ConditionInformation != null || ruleDef.HasActionForScripting)
                        throw new ApplicationException("One of the pricing rules is missing its target pricing modifier. Rule ID = " + ruleDef.RuleID.ToString());
                }
                // Children of a typed group must target the same type, because their subroutine
                // runs inside the group's loop.
                if (parentGroupType != PriceModTypes.None && parentGroupType != gthis)
                {
                    throw new ApplicationException("One of the pricing rules/groups uses a different price mod type than its parent group. Rule ID = " + ruleDef.RuleID.ToString());
                }

                // Loops switch on a type change, and also for the first rule when the starting
                // type is None, so the loop state is initialized even for typeless rules. In a
                // typed group the first rule matches the parent type, so no loop is opened.
                Boolean bSwitchLoops = gthis != gprev || (gprev == PriceModTypes.None && previousRule == null);

                // For example, two consecutive unit rules that SameCondition judges equal share
                // one If block, and both actions run inside it.
                Boolean bAddNewCondition = bSwitchLoops || !ruleDef.SameCondition(previousRule);

                // The previous rule's If is closed before a new condition or a loop switch.
                if (previousRule != null & bAddNewCondition)
                {
                    DecreaseIndent();
                    functionScript.AppendLine(m_sIndent + "End If");
                    if (!bSwitchLoops)
                        functionScript.AppendLine();
                } // End if

                if (bSwitchLoops)
                    SwitchLoops(gprev, gthis, functionScript, oStandardPKVersion, previousRule == null);

                if (bAddNewCondition)
                {
                    functionScript.Append(GenerateCondition(ruleDef, oStandardPKVersion));
                    functionScript.AppendLine(m_sIndent + "If tmpCondition Then");
                    IncreaseIndent();
                } // End if

                // Actions are written inside the If block, so they run only when the condition
                // holds.
                if (ruleDef.HasActionForScripting)
                    GeneratePricingAction(functionScript, ruleDef, oStandardPKVersion);

                previousRule = ruleDef;
                gprev = gthis;

            // The group call is written inside the group's own If block, after any action, so its
            // children run only when the group condition holds.
            if (ruleDef.SubRules.Count > 0)
            {
                StringBuilder sbNewSubroutine = new StringBuilder();
                    String sThisSubMethodName = GetSubroutineName(methodName, ruleDef);

                if (gthis == PriceModTypes.None)
                {
                    // Dictionary.Add throws on a repeated name, so subroutine names must be unique
                    // across the whole price book.
                    typelessGroupSubFunctions.Add(sThisSubMethodName, sbNewSubroutine);
                    functionScript.Append(GetSubroutineCallComment(ruleDef, false));
                    // Typeless calls pass loop bounds and arrays through a separate placeholder,
                    // so they do not receive the type-specific property objects.
                    functionScript.AppendLine(m_sIndent + sThisSubMethodName + "(" + TYPELESS_GROUP_FUNC_PARAM_VALUES + ")");
                }
                else
                {
                    StringBuilder sbSubFuncParameterDefs = new StringBuilder();
                    StringBuilder sbSubFuncParameters = new StringBuilder();

                        // Each type adds the current container and loop index it needs, both as
                        // call arguments and as parameter definitions. Each is prefixed by a comma
                        // so it appends after the shared list, and common groups add nothing.
                        switch (gthis)
                    {
                            case PriceModTypes.Unit:
                                sbSubFuncParameters.Append(", winPMC");
                            sbSubFuncParameters.Append(", iUnit");
                            sbSubFuncParameterDefs.Append(", winPMC As PriceModContainer");
                            sbSubFuncParameterDefs.Append(", iUnit As Integer");
                                break;
                            case PriceModTypes.Windowset:
                                sbSubFuncParameters.Append(", windowsetPMC");
                                if (this.SupportsWindowsetPriceMods())
                                    sbSubFuncParameters.Append(", lwindowsetUnitPMC");
                                sbSubFuncParameterDefs.Append(", windowsetPMC As PriceModContainer");
                                if (this.SupportsWindowsetPriceMods())
                                    sbSubFuncParameterDefs.Append(", lwindowsetUnitPMC As PriceModContainerList");
                                break;
                            case PriceModTypes.Mull:
                            case PriceModTypes.UnitToUnitMull:
                                throw new NotImplementedException(gthis.ToString() + " type price mods are not yet supported");
                            case PriceModTypes.StandardMull:
                                sbSubFuncParameters.Append(", mullPMC");
                                sbSubFuncParameters.Append(", mullProps");
                                sbSubFuncParameters.Append(", iMull");
                                sbSubFuncParameterDefs.Append(", mullPMC As PriceModContainer");
                                sbSubFuncParameterDefs.Append(", mullProps As " + m_MullVariables.ClassName);
                                sbSubFuncParameterDefs.Append(", iMull As Integer");
                                break;
                            case PriceModTypes.Common:
                                break;
                            default:
                                if (PriceMod.IsSubUnitMod(gthis))
                                {
                                    WindowInfo wiVars = GetWindowInfo(gthis);

                                    sbSubFuncParameters.Append(", winPMC");
                                    sbSubFuncParameters.Append(", iUnit");
                                    sbSubFuncParameters.Append(", subPMC");
                                    sbSubFuncParameters.Append(", subunitProps");
                                    sbSubFuncParameters.Append(", iSubUnit");

                                    sbSubFuncParameterDefs.Append(", winPMC As PriceModContainer");
                                    sbSubFuncParameterDefs.Append(", iUnit As Integer");
                                    sbSubFuncParameterDefs.Append(", subPMC As PriceModContainer");
                                    sbSubFuncParameterDefs.Append(", subunitProps As " + wiVars.ClassName);
                                    sbSubFuncParameterDefs.Append(", iSubUnit As Integer");
                                }
                                else
                                    throw new NotImplementedException("Price modifier type " + gthis.ToString() + " is not supported by this version of the script generator.");
                                break;
                    } // End switch
                    String sSubFuncDef = sbSubFuncParameterDefs.ToString();
                    // The group-specific definitions are stored by name and joined with the shared
                    // ones when the subroutine header is written.
                    typeSpecificGroupParameterDefs.Add(sThisSubMethodName, sSubFuncDef);

                    functionScript.Append(GetSubroutineCallComment(ruleDef, false));
                    functionScript.Append(m_sIndent + sThisSubMethodName + "(" + GROUP_FUNC_PARAM_VALUES);
                    String sSubFuncParams = sbSubFuncParameters.ToString();
                    functionScript.AppendLine(sSubFuncParams + ")");

                    typeSpecificGroupFunctions.Add(sThisSubMethodName, sbNewSubroutine);
                }

                String sOldIndent = m_sIndent;
                // Subroutine bodies always start at the fixed indent, and the caller's indent is
                // restored after the recursion.
                m_sIndent = "        ";
                this.GenerateRuleListPricingScript(sbNewSubroutine, ruleDef.SubRules, gthis, methodName, typeSpecificGroupFunctions, typeSpecificGroupParameterDefs, typelessGroupSubFunctions, oStandardPKVersion);
                m_sIndent = sOldIndent;
                } // End if ruleDef SubRules > 0
            } // End foreach

            // Closes the last If. Closing loops only at the top level keeps a subroutine from
            // writing Next lines for loops its caller owns. For example, a top-level list ending
            // with glass rules writes two Next lines, one for the subunit loop and one for the
            // unit loop.
            if (previousRule != null)
            {
                DecreaseIndent();
                functionScript.AppendLine(m_sIndent + "End If");
                // The loops opened for the last rule must also be closed at the top level. The lower level
                // subroutines must not close the loops of the upper level, hence this extra if statement
                if (parentGroupType == PriceModTypes.None)
                {
                    int iLoopDepth = LoopDepth(gprev);
                    for (int i = 0; i < iLoopDepth; i++)
                    {
                        DecreaseIndent();
                        functionScript.AppendLine(m_sIndent + "Next");
                    } // End for
                } // end if
            } // End if
        } // End GenerateRuleListPricingScript

        #endregion

        /// <summary>
        /// Null until the first check, then holds the cached answer.
        /// </summary>
        private Boolean? m_bSupportsDiagonalPricingVariable = null;

        /// <summary>
        /// Decided on the first call from the library version text; later calls return the cached
        /// value, and empty version text counts as not supported.
        /// </summary>
        private Boolean SupportsDiagonalPricingVariable()
        {
            if ( m_bSupportsDiagonalPricingVariable == null )
            {
                m_bSupportsDiagonalPricingVariable = !string.IsNullOrEmpty( m_sStdPKVersion ) && ApplicationVersioning.VersionGreaterThanOrEqualTo( ApplicationVersioning.CreateVersionFromText( m_sStdPKVersion ), ApplicationVersioning.CreateVersionFromText( "3.5.1015.0" ) );
            }
            return m_bSupportsDiagonalPricingVariable.Value;
        }

        /// <summary>
        /// Same tri-state cache as the other support checks, stored in the base field and decided
        /// from the library version text on the first call.
        /// </summary>
        protected override bool SupportsCustomFunctions()
        {
            if (m_iSupportsCustomFunctions == 0)
            {
                if (!string.IsNullOrEmpty(m_sStdPKVersion) &&
                    ApplicationVersioning.VersionGreaterThanOrEqualTo(ApplicationVersioning.CreateVersionFromText(m_sStdPKVersion), ApplicationVersioning.CreateVersionFromText("3.5.1015.0")))
                {
                    m_iSupportsCustomFunctions = 1;
                }
                else
                    m_iSupportsCustomFunctions = 2;
            } // End if
            return m_iSupportsCustomFunctions == 1;
        }

        /// <summary>
        /// Cached support check for window group dimensions; empty library version text counts as
        /// not supported.
        /// </summary>
        protected virtual Boolean SupportsWindowGroupDimensions()
        {
            if (m_iSupportsWindowGroupDimensions == 0)
            {
                if (!string.IsNullOrEmpty(m_sStdPKVersion) &&
    ApplicationVersioning.VersionGreaterThanOrEqualTo(ApplicationVersioning.CreateVersionFromText(m_sStdPKVersion), ApplicationVersioning.CreateVersionFromText("3.5.1015.0")))
                {
                    m_iSupportsWindowGroupDimensions = 1;
                }
                else
                    m_iSupportsWindowGroupDimensions = 2;
            } // End if
            return m_iSupportsWindowGroupDimensions == 1;
        }
        /// <summary>
        /// Cached support check for subunit dimensions, decided the same way as the window group
        /// check.
        /// </summary>
        protected virtual Boolean SupportsSubUnitDimensions()
        {
            if (m_iSupportsSubUnitDimensions == 0)
            {
                if (!string.IsNullOrEmpty(m_sStdPKVersion) &&
    ApplicationVersioning.VersionGreaterThanOrEqualTo(ApplicationVersioning.CreateVersionFromText(m_sStdPKVersion), ApplicationVersioning.CreateVersionFromText("3.5.1015.0")))
                {
                    m_iSupportsSubUnitDimensions = 1;
                }
                else
                    m_iSupportsSubUnitDimensions = 2;
            } // End if
            return m_iSupportsSubUnitDimensions == 1;
        }
    }
}
