/*
 * Generates Visual Basic source text for BOM rules. Exclusion rules become a Boolean filtering
 * override and value rules become a String-returning override. Each override runs a Select Case on
 * an assembly, part, instruction or routing-code ID and hands each case to rule code. Rules are
 * loaded through the data access object and grouped into If blocks by shared condition, and
 * sub-rules are moved into private functions whose arguments are filled in once the case is
 * complete. Per-case state sits in inherited variable containers and the BOM script variables,
 * which Clear rebuilds before each case. The standard package version text decides which helper
 * calls, history-log calls and rule-variable code are written.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;

using TormeVex;
using TormeVex.NameValue;
using WeltaRiaEditor;
using WeltaRiaEditor.Data;
using ZALDETIA.Versioning;

namespace WeltaRiaEditor.PKScriptGenerator
{
	/// <summary>
	/// Adds BOM-specific output to the simple-rule generator: exclusion and value override
	/// functions, lookup-table calls, arithmetic on string results, and history-log calls.
	/// Condition text, indentation (m_sIndent with IncreaseIndent/DecreaseIndent) and the property
	/// containers come from the base class. Every emitted line is prefixed with m_sIndent, so each
	/// IncreaseIndent must be matched by a DecreaseIndent on every path.
	/// </summary>
	internal class BOMScriptGenerator : SimpleRuleScriptGenerator
	{
        #region Class Member Variables

        /// <summary>
        /// The PARAM_ constants are both the Select Case subject and the ID arguments written into
        /// history calls. They match the parameter names written literally into the generated
        /// headers ("AssemblyID", "PartID" and so on), so renaming one without the other breaks the
        /// generated code.
        /// </summary>
        private const string PARAM_ASSEMBLY_ID = "AssemblyID";
        private const string PARAM_INSTR_ID = "InstructionID";
        private const string PARAM_PART_ID = "PartID";
        private const string PARAM_RCODE_ID = "RoutingCodeID";
        /// <summary>
        /// Name of the generated result variable. History calls pass it, so the log receives the
        /// value that the rule's action has just produced.
        /// </summary>
        private const string VAR_RC = "rc";
        private const string VAR_TMPVAL = "sVal";
        /// <summary>
        /// Counter that numbers the tmpReturnCode locals written by GenerateRangeLookup. It is only
        /// ever incremented and is not reset by Clear, so every range lookup made by one generator
        /// instance gets a distinct name. Two lookups in the same generated function therefore
        /// cannot declare the same variable twice.
        /// </summary>
        private int PriceReturnCodeCounter;
        /// <summary>
        /// Single locals fRC and fVal hold the parsed current result and the parsed rule value for
        /// arithmetic actions. GenerateValueAction sets their Used flags, and GenerateValueScript
        /// writes their declarations only when those flags are set.
        /// </summary>
        private ScriptVariable m_VarFRC;
        private ScriptVariable m_VarFVal;
        /// <summary>
        /// Name of the generated BOMLookupRoutineAttributes local. Custom-value and
        /// virtual-function calls receive it, and custom conditions are built from it through
        /// m_sCustomConditionParams.
        /// </summary>
        private const string VAR_BOMATTR = "oAttributes";
        private ScriptVariable m_VarBomAttr;
        /// <summary>
        /// Three string locals that collect lookup-table key parts. GenerateLookupValue fills them
        /// in turn and passes them to DataAccess.LookupAttribute.
        /// </summary>
        private ScriptVariable m_VarAttr1;
        private ScriptVariable m_VarAttr2;
        private ScriptVariable m_VarAttr3;
        /// <summary>
        /// True when the standard package version is above 2.0.1006.0. It makes value functions
        /// create an oRule object, pass it ByRef to every case function and sub-function, and route
        /// question values through CSRuleVariableValue.
        /// </summary>
        private bool m_bApplyRuleVariableOverride;

        #endregion

        public BOMScriptGenerator(GenerateScriptOptions options, IEditorDataAccess dataAccess)
            : base(options, dataAccess)
        {
        }

        /// <summary>
        /// Rebuilds the BOM-specific script variables after the base reset, so each case starts
        /// with all Used flags false. Declarations written for one case therefore do not carry over
        /// to the next. The version flag is recomputed here from m_sStdPKVersion; a null or empty
        /// version gives false.
        /// </summary>
        protected override void Clear(string Suffix, bool ResetIndentation)
        {
            base.Clear(Suffix, ResetIndentation);
            // Each variable is created with its generated name, type and initial text. For
            // example, fRC is declared as a Single starting at 0.0F; the lookup strings have no
            // initial value.
            m_VarFRC = new ScriptVariable("fRC", "Single", "0.0F", (string)null);
            m_VarFVal = new ScriptVariable("fVal", "Single", "0.0F", (string)null);
            m_VarBomAttr = new ScriptVariable(VAR_BOMATTR, "BOMLookupRoutineAttributes", (string)null, (string)null);
            m_VarAttr1 = new ScriptVariable(VAR_ATTR1, "String", (string)null, (string)null);
            m_VarAttr2 = new ScriptVariable(VAR_ATTR2, "String", (string)null, (string)null);
            m_VarAttr3 = new ScriptVariable(VAR_ATTR3, "String", (string)null, (string)null);
            m_bApplyRuleVariableOverride = !string.IsNullOrEmpty(m_sStdPKVersion)
                && ApplicationVersioning.VersionGreaterThan(ApplicationVersioning.CreateVersionFromText(m_sStdPKVersion), ApplicationVersioning.CreateVersionFromText("2.0.1006.0"));
        }

        #region Exclusion Rule Code

        /// <summary>
        /// Builds the Boolean filtering override for one target type and exclusion category. It
        /// first derives the method name, the parameter lists and the history flags, then loads and
        /// preprocesses the rules. Each target ID gets a Case whose rule code sets rc, and sub-rule
        /// functions are appended after End Function. The result is six container components per
        /// case, marked for deletion when unused, followed by the single function component.
        /// </summary>
        public List<ScriptComponent> GenerateExclusionScript(BOMRuleTargetTypesFlags BOMRuleTargetType, BOMRuleCategories BOMRuleCategory,
			SimpleRuleTypes eRuleType, BOMSupportRecords BOMSupportRecords, Version oStandardPKVersion)
		{
			string sMethodHeader = null;
			string sMethodName = null;
			string sTargetParam = null;
			string sBOMRuleCategoryParam = null;
			string sRuleMethodPrefix = null;
			BomScriptHistoryEntryGenerator oEntryGenerator = new BomScriptHistoryEntryGenerator();
			string sSubRuleArgs;
			string sSubRuleMethodParams;

			StringBuilder sbSubFunctionHeader = new StringBuilder();
			// Both maps are keyed by BOM target ID. They hold the argument list a case passes to
			// its sub-rule functions and the matching parameter list those functions declare.
			Dictionary<int, StringBuilder> idFunctionArgs = new Dictionary<int, StringBuilder>();
			Dictionary<int, StringBuilder> idFunctionParams = new Dictionary<int, StringBuilder>();
			// Maps each sub-rule function's name and owning target ID to its body text. It is
			// filled by GenerateRuleListExclusionScript and emitted after the main function.
			Dictionary<NameID, StringBuilder> idFunctions = new Dictionary<NameID, StringBuilder>();

            string sParam = string.Empty;
			string sRuleScriptName = string.Empty;
			string sRulePrefix = string.Empty;
            string sCategorySuffix = string.Empty;

            // Only Window, Wrap and Mull are handled. Any other flag leaves the name, prefix and
            // parameter strings empty, and the generated header is then incomplete.
            switch (BOMRuleTargetType)
            {
                case BOMRuleTargetTypesFlags.Window:
                    sRuleScriptName = "Window";
                    sTargetParam = PARAM_WINDOW;
                    sRulePrefix = "WN";
                    sParam = "AWindow";
                    break;
                case BOMRuleTargetTypesFlags.Wrap:
                    sRuleScriptName = "Wrapping";
                    sTargetParam = PARAM_COMMON;
                    sRulePrefix = "WR";
                    sParam = "AVSACommon";
                    break;
                case BOMRuleTargetTypesFlags.Mull:
                    sRuleScriptName = "Mull";
                    sTargetParam = PARAM_MULL;
                    sRulePrefix = "ML";
                    sParam = "Mull";
                    break;
            }

			bool bHasPartID = false;
			bool bHasInstrID = false;
			bool bHasRoutingCode = false;
			// The category picks the Select Case subject and the name suffix, and sets which extra
			// ID parameters the function takes. AssemblyExclusion adds none, because AssemblyID is
			// always present.
			switch (BOMRuleCategory)
			{
				case BOMRuleCategories.AssemblyExclusion:
					sBOMRuleCategoryParam = PARAM_ASSEMBLY_ID;
                    sCategorySuffix = "AE";
					break;
				case BOMRuleCategories.AssemblyInstructionExclusion:
					sBOMRuleCategoryParam = PARAM_INSTR_ID;
					sCategorySuffix = "AIE";
                    bHasInstrID = true;
					break;
				case BOMRuleCategories.PartExclusion:
					sBOMRuleCategoryParam = PARAM_PART_ID;
					sCategorySuffix = "PE";
                    bHasPartID = true;
					break;
				case BOMRuleCategories.PartInstructionExclusion:
					sBOMRuleCategoryParam = PARAM_INSTR_ID;
					sCategorySuffix = "PIE";
                    bHasPartID = true;
                    bHasInstrID = true;
					break;
				case BOMRuleCategories.RoutingCodeExclusion:
					sBOMRuleCategoryParam = PARAM_RCODE_ID;
					sCategorySuffix = "RCE";
                    bHasRoutingCode = true;
					break;
			}
			// The per-case Clear suffix is built from this prefix. For example, Wrap with
			// PartInstructionExclusion gives "WR" + "PIE" = "WRPIE", and target 42 later becomes
			// "WRPIE42".
			sRuleMethodPrefix = sRulePrefix + sCategorySuffix;

			// Constructor text that the base condition code uses for custom conditions. For Mull
			// it becomes "new CustomMullBOMExclusionConditionParam(<mull parameter>,
			// SourceCommon)", because Mull functions also receive the source common object.
			m_sCustomConditionParams = "new Custom" + sRuleScriptName + "BOMExclusionConditionParam(" + sTargetParam;
            if (BOMRuleTargetType == BOMRuleTargetTypesFlags.Mull)
            {
                m_sCustomConditionParams += ", SourceCommon";
            }
			m_sCustomConditionParams += ")";

			// These flags decide which ID names go into history calls; an ID whose flag is off is
			// logged as -1. Assembly is always available in these functions.
			oEntryGenerator.HasAssembly = true;
			oEntryGenerator.HasInstruction = bHasInstrID;
			oEntryGenerator.HasPart = bHasPartID;
			oEntryGenerator.HasRoutingCode = bHasRoutingCode;

			// The override name is built from parts. Window with AssemblyExclusion gives
			// "CSAssemblyFiltering". Wrap with PartInstructionExclusion gives
			// "CSWrappingAssemblyPartInstructionFiltering", because the Wrap name "Wrapping" is
			// inserted and Part comes before Instruction.
			sMethodHeader = "Public Overrides Function ";
			sMethodName = "CS";
			if (BOMRuleTargetType != BOMRuleTargetTypesFlags.Window)
			{
				sMethodName += sRuleScriptName;
			}
			sMethodName += "Assembly";
			if (bHasPartID) sMethodName += "Part";
			if (bHasInstrID) sMethodName += "Instruction";
			if (bHasRoutingCode) sMethodName += "RoutingCode";
			sMethodName += "Filtering";

			// For Wrap with PartExclusion the finished header reads: Public Overrides Function
			// CSWrappingAssemblyPartFiltering(ByVal <target> As AVSACommon, ByVal AssemblyID As
			// Integer, ByVal PartID As Integer) As Boolean.
			sMethodHeader = sMethodHeader + sMethodName + "(ByVal " + sTargetParam + " As " + sParam;
            if (BOMRuleTargetType == BOMRuleTargetTypesFlags.Mull)
            {
                sMethodHeader += ", ByVal SourceCommon As AVSACommon";
            }
			sMethodHeader += ", ByVal AssemblyID As Integer";
			// sSubRuleArgs is the argument text a case passes to its sub-rule functions, and
			// sSubRuleMethodParams is the matching parameter text. They are extended in the same
			// order, which the call and the declaration depend on.
			sSubRuleArgs = PARAM_ASSEMBLY_ID;
			sSubRuleMethodParams = "AssemblyID As Integer";
			if (bHasPartID)
			{
				sMethodHeader += ", ByVal PartID As Integer";
				sSubRuleArgs += ", PartID";
				sSubRuleMethodParams += ", PartID As Integer";
			}
			if (bHasInstrID)
			{
				sMethodHeader += ", ByVal InstructionID As Integer";
				sSubRuleArgs += ", InstructionID";
				sSubRuleMethodParams += ", InstructionID As Integer";
			}
			if (bHasRoutingCode)
			{
				sMethodHeader += ", ByVal RoutingCodeID As Integer";
				sSubRuleArgs += ", RoutingCodeID";
				sSubRuleMethodParams += ", RoutingCodeID As Integer";
			}
			sMethodHeader += ") As Boolean";

			List<ScriptComponent> ComponentArray = new List<ScriptComponent>();
			// Resets the inherited generation state before the rules are preprocessed and the
			// header is written, so nothing from an earlier run leaks into this function.
			Clear();

			ScriptComponent oScriptComponent = null;
			List<RuleDefinitionList> FullRules = _dataAccess.GetFullRules(eRuleType, BOMSupportRecords);
			PreprocessRules(FullRules);

			StringBuilder sbFunction = new StringBuilder();
			sbFunction.AppendLine(m_sIndent + sMethodHeader);
			// With no rules the override simply returns True, and no container components are
			// produced. The returned list then holds only this function.
			if (FullRules.Count == 0)
			{
				sbFunction.AppendLine(m_sIndent + "    Return True");
				sbFunction.AppendLine(m_sIndent + "End Function");
				ComponentArray.Add(new ScriptComponent(ScriptComponentTypes.Function, sbFunction.ToString()));
				return ComponentArray;
			}

			IncreaseIndent();
			// rc starts True, so a target stays included unless a matching rule sets it to False.
			// Rules run in order within a case and later actions overwrite earlier ones.
			sbFunction.AppendLine(m_sIndent + "Dim rc As Boolean = True");
			sbFunction.AppendLine(m_sIndent + "Dim tmpCondition As Boolean");
			// A missing target object returns before any rule runs, so the result is True.
			sbFunction.AppendLine(m_sIndent + "If " + sTargetParam + " Is Nothing Then Return rc");

            // Writes the target-specific setup lines through the base helper that matches the
            // target type. The flag is false because exclusion functions never use the oRule
            // object.
            switch (BOMRuleTargetType)
            {
                case BOMRuleTargetTypesFlags.Window:
                    SetWrapGAppFromWindow(sbFunction, false, oStandardPKVersion);
                    break;
                case BOMRuleTargetTypesFlags.Wrap:
                    SetWindowWrapGAppFromCommon(sbFunction, false);
                    break;
                case BOMRuleTargetTypesFlags.Mull:
                    SetWindowWrapGAppFromMull(sbFunction, false);
                    break;
            }

			sbFunction.AppendLine(m_sIndent + "Select Case " + sBOMRuleCategoryParam);
			IncreaseIndent();
			// Each RuleDefinitionList is one target ID and becomes one Case. Its name is written
			// as a trailing comment on the Case line.
			foreach (RuleDefinitionList DefArray in FullRules)
			{
				StringBuilder caseScript = new StringBuilder();
				sbFunction.AppendLine();
				sbFunction.AppendLine(m_sIndent + "Case " + DefArray.BOMTargetID.ToString() + " '" + DefArray.BOMTargetName);
				int nBOMTargetID = DefArray.BOMTargetID;
				IncreaseIndent();
				// Resets per-case state with the prefix plus target ID as suffix, keeping the
				// current indentation. Container Used flags therefore reflect only this case's
				// rules.
				Clear(sRuleMethodPrefix + DefArray.BOMTargetID.ToString(), false);

                // Custom conditions read from the container that matches the target type, while
                // calculations always use the window container.
                switch (BOMRuleTargetType)
                {
                    case BOMRuleTargetTypesFlags.Window:
                        m_CustomConditionContainer = m_WindowVariables;
                        break;
                    case BOMRuleTargetTypesFlags.Wrap:
                        m_CustomConditionContainer = m_WrapVariables;
                        break;
                    case BOMRuleTargetTypesFlags.Mull:
                        m_CustomConditionContainer = m_MullVariables;
                        break;
                }
				m_CustomCalculationContainer = m_WindowVariables;

				bool customConditionUsed = false;
				StringBuilder subArgs = new StringBuilder();
				StringBuilder subParams = new StringBuilder();

				// The rules are generated before any declarations are written, because generation
				// is what sets the containers' Used flags and customConditionUsed. The code that
				// follows depends on those values.
				GenerateRuleListExclusionScript(caseScript, DefArray, oEntryGenerator, ref customConditionUsed, sMethodName, nBOMTargetID, idFunctions, oStandardPKVersion);

				subArgs.Append(sSubRuleArgs);
				subParams.Append(sSubRuleMethodParams);

				// For each container the rules used, a local instance is declared in the main
				// function from its source object and appended to both sub-function lists.
				// Sub-functions therefore get the same instance rather than building their own.
				if (m_GAVariables.Used)
				{
                    sbFunction.Append(m_sIndent + "Dim gaProps As " + m_GAVariables.ClassName);
                    sbFunction.AppendLine(" = New " + m_GAVariables.ClassName + "(ga)");
					subArgs.Append(", gaProps");
					subParams.Append(", gaProps As " + m_GAVariables.ClassName);
				}

				if (m_WrapVariables.Used)
				{
                    sbFunction.Append(m_sIndent + "Dim wrapProps As " + m_WrapVariables.ClassName);
                    sbFunction.AppendLine(" = New " + m_WrapVariables.ClassName + "(oWrap)");
					subArgs.Append(", wrapProps");
					subParams.Append(", wrapProps As " + m_WrapVariables.ClassName);
				}

				if (m_WindowVariables.Used)
				{
                    sbFunction.Append(m_sIndent + "Dim winProps As " + m_WindowVariables.ClassName);
                    sbFunction.AppendLine(" = New " + m_WindowVariables.ClassName + "(oWindow)");
					subArgs.Append(", winProps");
					subParams.Append(", winProps As " + m_WindowVariables.ClassName);
				}

				if (m_MullVariables.Used)
				{
                    sbFunction.Append(m_sIndent + "Dim mullProps As " + m_MullVariables.ClassName);
                    sbFunction.AppendLine(" = New " + m_MullVariables.ClassName + "(mull)");
					subArgs.Append(", mullProps");
					subParams.Append(", mullProps As " + m_MullVariables.ClassName);
				}

				if (m_WindowSetVariables.Used)
				{
                    sbFunction.Append(m_sIndent + "Dim wsProps As " + m_WindowSetVariables.ClassName);
                    sbFunction.AppendLine(" = New " + m_WindowSetVariables.ClassName + "(windowSet)");
					subArgs.Append(", wsProps");
					subParams.Append(", wsProps As " + m_WindowSetVariables.ClassName);
				}

				if (m_WindowGroupVariables.Used)
				{
                    sbFunction.Append(m_sIndent + "Dim wgProps As " + m_WindowGroupVariables.ClassName);
                    sbFunction.AppendLine(" = New " + m_WindowGroupVariables.ClassName + "(windowGroup)");
					subArgs.Append(", wgProps");
					subParams.Append(", wgProps As " + m_WindowGroupVariables.ClassName);
				}

				// When any rule in the case, including sub-rules, uses a custom condition,
				// sub-functions also need the raw target object (and SourceCommon for Mull) to
				// build the custom condition parameter.
				if (customConditionUsed)
				{
					subArgs.Append(", " + sTargetParam);
					subParams.Append(", " + sTargetParam + " As " + sParam);
                    if (BOMRuleTargetType == BOMRuleTargetTypesFlags.Mull)
                    {
                        subArgs.Append(", SourceCommon");
                        subParams.Append(", SourceCommon As AVSACommon");
                    }
				}
                // The caller's current rc becomes the sub-function's bTemp parameter. The
                // sub-function starts from it, and the caller assigns the returned value back to
                // rc.
                subArgs.Append(", rc");
                subParams.Append(", bTemp As Boolean");

				// Sub-rule calls inside the case body were written with a marker in place of
				// arguments. The finished argument list for this case is substituted in before the
				// body is appended.
				sbFunction.Append(caseScript.Replace(GROUP_FUNC_PARAM_VALUES, subArgs.ToString()));

				DecreaseIndent();

				// Each container script is added whether or not it was used; Delete marks the
				// unused ones. Every case therefore contributes six components to the list.
				oScriptComponent = m_WrapVariables.ToScript();
				oScriptComponent.Delete = (!m_WrapVariables.Used);
				ComponentArray.Add(oScriptComponent);

				oScriptComponent = m_WindowVariables.ToScript();
				oScriptComponent.Delete = (!m_WindowVariables.Used);
				ComponentArray.Add(oScriptComponent);

				oScriptComponent = m_GAVariables.ToScript();
				oScriptComponent.Delete = (!m_GAVariables.Used);
				ComponentArray.Add(oScriptComponent);

				oScriptComponent = m_MullVariables.ToScript();
				oScriptComponent.Delete = (!m_MullVariables.Used);
				ComponentArray.Add(oScriptComponent);

				oScriptComponent = m_WindowSetVariables.ToScript();
				oScriptComponent.Delete = (!m_WindowSetVariables.Used);
				ComponentArray.Add(oScriptComponent);

				oScriptComponent = m_WindowGroupVariables.ToScript();
				oScriptComponent.Delete = (!m_WindowGroupVariables.Used);
				ComponentArray.Add(oScriptComponent);

				// Dictionary.Add throws if two rule lists share a BOMTargetID, so target IDs must
				// be unique within FullRules.
				idFunctionArgs.Add(nBOMTargetID, subArgs);
				idFunctionParams.Add(nBOMTargetID, subParams);
			}
			DecreaseIndent();
			sbFunction.AppendLine(m_sIndent + "End Select");
			sbFunction.AppendLine(m_sIndent + "Return rc");
			DecreaseIndent();
			sbFunction.AppendLine(m_sIndent + "End Function");

			// Shared opening lines of every sub-rule function: rc starts from the caller's value
			// passed as bTemp, and tmpCondition is declared for the grouped If blocks.
			sbSubFunctionHeader = new StringBuilder();
			IncreaseIndent();
			sbSubFunctionHeader.AppendLine(m_sIndent + "Dim rc As Boolean = bTemp");
			sbSubFunctionHeader.AppendLine(m_sIndent + "Dim tmpCondition As Boolean");
			DecreaseIndent();

			// Each sub-function takes its parameter list from its owning target ID, so all
			// sub-functions of one case share one signature. Their bodies get the same case
			// arguments substituted into their nested calls.
			foreach (NameID FuncName in idFunctions.Keys)
			{
				sbFunction.AppendLine();
				sbFunction.AppendLine(m_sIndent + "Private Function " + FuncName.Name + "(" + idFunctionParams[FuncName.ID].ToString() + ") As Boolean");
				IncreaseIndent();
				sbFunction.AppendLine(sbSubFunctionHeader.ToString());
				sbFunction.AppendLine(idFunctions[FuncName].Replace(GROUP_FUNC_PARAM_VALUES, idFunctionArgs[FuncName.ID].ToString()).ToString());
				sbFunction.AppendLine(m_sIndent + "Return rc");
				DecreaseIndent();
				sbFunction.AppendLine(m_sIndent + "End Function");
			}
			// Resets state again so the next generation call starts clean.
			Clear();

			ComponentArray.Add(new ScriptComponent(ScriptComponentTypes.Function, sbFunction.ToString()));
			return ComponentArray;
		}

		/// <summary>
		/// Writes the rule's description comment, then the rc assignment for its action. When the
		/// package version is at least 3.5.1011.0, a history-log call is added after it.
		/// </summary>
		private void GenerateExclusionAction(StringBuilder sb, RuleDefinition ruleDef, BomScriptHistoryEntryGenerator historyGenerator)
		{
			sb.AppendLine(GetDescriptionAsMultiLineCommment(ruleDef));
			switch (ruleDef.ActionInformation.Action)
			{
				// Hide sets rc to False and Show sets it to True. Any other action makes the whole
				// generation fail with the rule ID in the message.
				case SRActions.Hide:
					sb.AppendLine(m_sIndent + "rc = False");
					break;
				case SRActions.Show:
					sb.AppendLine(m_sIndent + "rc = True");
					break;
				default:
					throw new NotImplementedException("BOM assembly, instruction, part, or routing code exclusion rules do not support action "
						+ ruleDef.ActionInformation.Action.ToString() + ". (rule ID = " + ruleDef.RuleID.ToString() + ")");
			}
            bool bWriteHistory = !string.IsNullOrEmpty(m_sStdPKVersion)
                && ApplicationVersioning.VersionGreaterThanOrEqualTo(ApplicationVersioning.CreateVersionFromText(m_sStdPKVersion), ApplicationVersioning.CreateVersionFromText("3.5.1011.0"));
            if (bWriteHistory) {
                sb.Append(m_sIndent).AppendLine(historyGenerator.GetScript(ruleDef));
            }
		}

		/// <summary>
		/// Writes the rule code for one list. Consecutive rules with the same condition share one
		/// If tmpCondition block, so a condition is evaluated once per run of rules. Sub-rules are
		/// split into separately generated functions registered in the functions map. The method
		/// recurses for sub-rules and carries customConditionUsed by reference, so a custom
		/// condition anywhere below the case still counts for the case.
		/// </summary>
		private void GenerateRuleListExclusionScript(StringBuilder caseScript, RuleDefinitionList ruleList, BomScriptHistoryEntryGenerator historyGenerator,
            ref bool customConditionUsed, string methodName, int targetID, Dictionary<NameID, StringBuilder> functions, Version oStandardPKVersion)
		{
			RuleDefinition lastCondition = null;

            foreach (RuleDefinition oRuleDef in ruleList)
			{
			    // A new block starts only when the condition differs from the previous rule's. For
			    // example, rules A, A, B give two If blocks, the first holding two actions.
			    if (! oRuleDef.SameCondition(lastCondition))
			    {
			        // The flag only ever goes from false to true, so once any rule sets it the
			        // case keeps it.
			        customConditionUsed = customConditionUsed || (oRuleDef.ConditionInformation != null && oRuleDef.ConditionInformation.UsesCustomCondition);
			        // Closes the previous block before opening a new one. The very first rule has
			        // no block to close.
			        if (lastCondition != null)
			        {
			            DecreaseIndent();
			            caseScript.AppendLine(m_sIndent + "End If");
			        }
			        // The generated condition text is followed by a test of tmpCondition, the flag
			        // declared at the top of each generated function.
			        caseScript.Append(GenerateCondition(oRuleDef, oStandardPKVersion));
			        caseScript.AppendLine(m_sIndent + "If tmpCondition Then");
			        IncreaseIndent();
			    }

		        // Rules without a scripted action still open their condition block, so their
		        // sub-rules run under that condition.
		        if (oRuleDef.HasActionForScripting)
		        {
		            GenerateExclusionAction(caseScript, oRuleDef, historyGenerator);
		        }

			    lastCondition = oRuleDef;

                // A rule with sub-rules calls a separate function from inside its own If block and
                // stores the result in rc. The sub-rules are generated into that function's body.
                if (oRuleDef.SubRules.Count > 0)
                {
                    StringBuilder subScript = new StringBuilder();
                    string subroutineName = this.GetSubroutineName(methodName, oRuleDef);
                    caseScript.Append(this.GetSubroutineCallComment(oRuleDef, false));
                    caseScript.AppendLine(m_sIndent + "rc = " + subroutineName + "(\u000EGROUPFUNCPARAMDEF\u000E)");
                    // The key pairs the function name with the owning target ID. Dictionary.Add
                    // throws if the same name is registered twice for one target.
                    functions.Add(new NameID() { Name = subroutineName, ID = targetID }, subScript);

                    // Sub-function bodies are generated at a fixed indentation of eight spaces,
                    // whatever the nesting depth, and the caller's indentation is restored
                    // afterwards.
                    string originalIndent = m_sIndent;
                    m_sIndent = "        ";
                    this.GenerateRuleListExclusionScript(subScript, oRuleDef.SubRules, historyGenerator, ref customConditionUsed, methodName, targetID, functions, oStandardPKVersion);
                    m_sIndent = originalIndent;
                }
			}

			// Closes the final open block. An empty list writes nothing.
			if (lastCondition != null)
			{
				DecreaseIndent();
				caseScript.AppendLine(m_sIndent + "End If");
			}
		}
		#endregion

		#region Value Rule Code

		/// <summary>
		/// Builds the String-returning override for one target type and value category. The main
		/// function's Select Case calls one private function per target ID, named like
		/// GetPartValue_Case17. Each of these is generated with its own declarations, and its
		/// sub-rule functions follow it. Declarations are written only after the case's rules have
		/// been generated, because generation sets the Used flags. The list holds six container
		/// components per target, then one function component.
		/// </summary>
		public List<ScriptComponent> GenerateValueScript(BOMRuleTargetTypesFlags BOMRuleTargetType, BOMRuleCategories BOMRuleCategory,
			SimpleRuleTypes eRuleType, BOMSupportRecords BOMSupportRecords, Version oStandardPKVersion)
		{
			//declarations affecting how to build the function header
			string sAttrParams = null;
			string sSubArrayMethodParams = null;
			string sTargetParam = null;
			string sBOMRuleCategoryParam = null;
			string sMethodName = null;
			string sMethodNameParams = null;
			BomScriptHistoryEntryGenerator historyGenerator = new BomScriptHistoryEntryGenerator();
			// All value rules build custom-condition parameters from the oAttributes local,
			// whatever the target type.
			m_sCustomConditionParams = "new CustomBOMValueConditionParam(oAttributes)";

			//declarations affecting how to build the overall calling code
			string sMethodHeaderParams;
            string sArg;
            string sParam = string.Empty;
			switch (BOMRuleTargetType)
			{
				case BOMRuleTargetTypesFlags.Window:
					sTargetParam = PARAM_WINDOW;
					sMethodName = "WN";
                    sParam = "AWindow";
					break;
				case BOMRuleTargetTypesFlags.Wrap:
					sTargetParam = PARAM_COMMON;
					sMethodName = "WR";
                    sParam = "AVSACommon";
					break;
				case BOMRuleTargetTypesFlags.Mull:
					sTargetParam = PARAM_MULL;
					sMethodName = "ML";
                    sParam = "Mull";
					break;
			}
			// Argument text for constructing oAttributes, finished after the category switch. For
			// example, Mull with PartInstructionValue gives "New
			// BOMLookupRoutineAttributes(<mull>, SourceCommon, AssemblyID, PartID)". No other
			// category adds PartID, and none adds InstructionID.
			sAttrParams = "New BOMLookupRoutineAttributes(" + sTargetParam;
            if (BOMRuleTargetType == BOMRuleTargetTypesFlags.Mull)
            {
                sAttrParams += ", SourceCommon";
            }
			sAttrParams += ", AssemblyID";

			bool bHasPart = false;
			bool bHasInstr = false;
            string sSubArrayMethodHeader = String.Empty;
			// The category sets the Select Case subject, extends the method-name prefix and picks
			// the overridden base method. For example, Window with PartIDValue gives prefix "WNPC"
			// and override GetPartIDValue.
			switch (BOMRuleCategory)
			{
				case BOMRuleCategories.AssemblyInstructionValue:
					sBOMRuleCategoryParam = PARAM_INSTR_ID;
					sMethodName += "AIV";
					sSubArrayMethodHeader = "GetInstructionValue";
					bHasInstr = true;
					break;
				case BOMRuleCategories.PartValue:
					sBOMRuleCategoryParam = PARAM_PART_ID;
					sMethodName += "PV";
					sSubArrayMethodHeader = "GetPartValue";
					bHasPart = true;
					break;
				case BOMRuleCategories.PartIDValue:
					sBOMRuleCategoryParam = PARAM_PART_ID;
					sMethodName += "PC";
					sSubArrayMethodHeader = "GetPartIDValue";
					bHasPart = true;
					break;
				case BOMRuleCategories.PartInstructionValue:
					sBOMRuleCategoryParam = PARAM_INSTR_ID;
					sMethodName += "PIV";
					sSubArrayMethodHeader = "GetPartInstructionValue";
					sAttrParams += ", PartID";
					bHasInstr = true;
					bHasPart = true;
					break;
				case BOMRuleCategories.PartWarehouseLocationValue:
					sBOMRuleCategoryParam = PARAM_PART_ID;
					sMethodName += "PWL";
					sSubArrayMethodHeader = "GetPartWarehouseLocationValue";
					bHasPart = true;
					break;
			}
			sAttrParams += ")";
            sSubArrayMethodParams = "Public Overrides Function " + sSubArrayMethodHeader + "(ByVal " + sTargetParam + " As " + sParam;
            if (BOMRuleTargetType == BOMRuleTargetTypesFlags.Mull)
            {
                sSubArrayMethodParams += ", ByVal SourceCommon As AVSACommon";
            }
			sSubArrayMethodParams += ", ByVal AssemblyID As Integer";
			// sMethodHeaderParams (call arguments) and sArg (matching parameters) become the start
			// of every sub-rule function's argument and parameter lists. With the rule-variable
			// override they end with oRule, passed ByRef so sub-functions update the caller's
			// object.
			sMethodHeaderParams = PARAM_ASSEMBLY_ID;
			sArg = "AssemblyID As Integer";
			if (bHasPart)
			{
				sSubArrayMethodParams += ", ByVal PartID As Integer";
				sMethodHeaderParams += ", PartID";
				sArg += ", PartID As Integer";
			}
			if (bHasInstr)
			{
				sSubArrayMethodParams += ", ByVal InstructionID As Integer";
				sMethodHeaderParams += ", InstructionID";
				sArg += ", InstructionID As Integer";
			}
            if (m_bApplyRuleVariableOverride)
            {
                sMethodHeaderParams += ", oRule";
                sArg += ", ByRef oRule As BOMRule";
            }
            sSubArrayMethodParams += ") As String";
            // Text of a call to the base implementation with the same arguments. For example:
            // MyBase.GetPartValue(<target>, AssemblyID, PartID).
            sMethodNameParams = "MyBase." + sSubArrayMethodHeader + "(" + sTargetParam;
            if (BOMRuleTargetType == BOMRuleTargetTypesFlags.Mull)
            {
                sMethodNameParams += ", SourceCommon";
            }
            sMethodNameParams += ", AssemblyID";
			if (bHasPart) sMethodNameParams += ", PartID";
			if (bHasInstr) sMethodNameParams += ", InstructionID";
			sMethodNameParams += ")";

			// HasRoutingCode stays false, so value-rule history calls always log the routing code
			// as -1.
			historyGenerator.HasAssembly = true;
			historyGenerator.HasInstruction = bHasInstr;
            historyGenerator.HasPart = bHasPart;

			List<ScriptComponent> ComponentArray = new List<ScriptComponent>(4);
			Clear();
			
			List<RuleDefinitionList> FullRules = _dataAccess.GetFullRules(eRuleType, BOMSupportRecords);
			PreprocessRules(FullRules);

			StringBuilder sbFunction = new StringBuilder();

			sbFunction.AppendLine(m_sIndent + sSubArrayMethodParams);
			// With no rules the override just returns the base implementation's value, and no
			// container components are produced.
			if (FullRules.Count == 0)
			{
				sbFunction.AppendLine(m_sIndent + "    Return " + sMethodNameParams);
				sbFunction.AppendLine(m_sIndent + "End Function");
				ComponentArray.Add(new ScriptComponent(ScriptComponentTypes.Function, sbFunction.ToString()));
			    return ComponentArray;
			}

			IncreaseIndent();

			// A missing target gives an empty result without evaluating any rule.
			sbFunction.AppendLine(m_sIndent + "If " +  sTargetParam + " Is Nothing Then Return String.Empty");
            sbFunction.AppendLine();
            sbFunction.AppendLine(m_sIndent + "Dim tmpCondition As Boolean");
			sbFunction.AppendLine(m_sIndent + "Dim rc As String = String.Empty");
			sbFunction.AppendLine(m_sIndent + "Dim sVal As String = String.Empty");

            // The oRule object is created once in the main function and shared through ByRef
            // parameters. CSRuleVariableValue and the oRule property lines in case code all act on
            // this one instance.
            if (m_bApplyRuleVariableOverride)
            {
                sbFunction.AppendLine(m_sIndent + "Dim oRule As BOMRule = New BOMRule()");
                sbFunction.AppendLine(m_sIndent + "Dim oVar As RuleVariable = Nothing");
            }

            switch (BOMRuleTargetType)
            {
                case BOMRuleTargetTypesFlags.Window:
                    SetWrapGAppFromWindow(sbFunction, m_bApplyRuleVariableOverride, oStandardPKVersion);
                    break;
                case BOMRuleTargetTypesFlags.Wrap:
                    SetWindowWrapGAppFromCommon(sbFunction, m_bApplyRuleVariableOverride);
                    break;
                case BOMRuleTargetTypesFlags.Mull:
                    SetWindowWrapGAppFromMull(sbFunction, m_bApplyRuleVariableOverride);
                    break;
            }
            
            sbFunction.AppendLine(m_sIndent + "Select Case " + sBOMRuleCategoryParam);
            IncreaseIndent();
			string sSubArrayMethodName;
            // The first pass writes only the dispatch. Each Case assigns rc from a private
            // function named after the base method and the target ID, for example rc =
            // GetInstructionValue_Case12(oRule, <target>, AssemblyID, InstructionID).
            foreach (RuleDefinitionList DefArray in FullRules)
            {
                sbFunction.AppendLine();
                sbFunction.AppendLine(m_sIndent + "Case " + DefArray.BOMTargetID.ToString() + " '" + DefArray.BOMTargetName);
    			IncreaseIndent();
                string sTmpInstrMethodName = string.Empty;
                sTmpInstrMethodName = m_sIndent + "rc = " + sSubArrayMethodHeader + "_Case"
                                   + DefArray.BOMTargetID.ToString() + "(";
                if (m_bApplyRuleVariableOverride)
                {
                    sTmpInstrMethodName += "oRule, ";
                }
                sTmpInstrMethodName += sTargetParam;
                if (BOMRuleTargetType == BOMRuleTargetTypesFlags.Mull)
                {
                    sTmpInstrMethodName += ", SourceCommon";
                }
                sTmpInstrMethodName += ", AssemblyID";
                if (bHasPart) sTmpInstrMethodName += ", PartID";
                if (bHasInstr) sTmpInstrMethodName += ", InstructionID";
                sTmpInstrMethodName += ")";
                sbFunction.Append(sTmpInstrMethodName);
                sbFunction.AppendLine();
                
                DecreaseIndent();
            }
			DecreaseIndent();
			sbFunction.AppendLine(m_sIndent + "End Select");
			sbFunction.AppendLine(m_sIndent + "Return rc");
			DecreaseIndent();
			sbFunction.AppendLine(m_sIndent + "End Function");
			
            // Resets state between writing the dispatch and generating the per-target functions,
            // so the dispatch pass does not affect the first case.
            Clear();

			foreach (RuleDefinitionList DefArray in FullRules)
			{
				// The sub-rule name prefix inserts the target type after the first three
				// characters. For example, "GetPartValue_Case17" with Window becomes
				// "GetWindowPartValue_Case17", so sub-functions of different target types get
				// different names.
				sSubArrayMethodName = sSubArrayMethodHeader + "_Case" + DefArray.BOMTargetID.ToString();
				string sSubArrayMethodNameWithRuleVarPrefix = sSubArrayMethodName.Insert(3, BOMRuleTargetType.ToString());
				// Fresh maps for each target, so sub-functions are emitted right after the case
				// function that owns them.
				Dictionary<int, StringBuilder> subArrayMethodNames = new Dictionary<int, StringBuilder>();
				Dictionary<int, StringBuilder> subArrayMethodParams = new Dictionary<int, StringBuilder>();
				Dictionary<NameID, StringBuilder> subArrayFunctions = new Dictionary<NameID, StringBuilder>();

				StringBuilder sbScript = new StringBuilder();
                string sTmpString = string.Empty;

				// The case function signature repeats the dispatch call's argument order: oRule
				// first when enabled, then the target, SourceCommon for Mull, AssemblyID, and the
				// category's ID parameters.
				sTmpString = m_sIndent + "Private Function " + sSubArrayMethodName;
                sTmpString += "(";
                if (m_bApplyRuleVariableOverride)
                {
                    sTmpString += "ByRef oRule As BOMRule, ";
                }
			    sTmpString += "ByVal " + sTargetParam + " As " + sParam;
                if (BOMRuleTargetType == BOMRuleTargetTypesFlags.Mull)
                {
                    sTmpString += ", ByVal SourceCommon As AVSACommon";
                }
                sTmpString += ", ByVal AssemblyID As Integer";
                if (bHasPart) sTmpString += ", ByVal PartID As Integer";
                if (bHasInstr) sTmpString += ", ByVal InstructionID As Integer";
                sTmpString += ") As String";
                sbFunction.AppendLine();
                sbFunction.AppendLine(sTmpString);

    			IncreaseIndent();
			    int nBOMTargetID = DefArray.BOMTargetID;

                // sbFunction receives the case function's own locals. sbScript is the shared
                // header for this case's sub-functions, where rc starts from the sVal parameter
                // that carries the caller's result.
                sbFunction.AppendLine(m_sIndent + "Dim tmpCondition As Boolean");
                sbFunction.AppendLine(m_sIndent + "Dim rc As String = String.Empty");
				sbFunction.AppendLine(m_sIndent + "Dim sVal As String = String.Empty");
				sbScript = new StringBuilder();
                sbScript.AppendLine(m_sIndent + "Dim tmpCondition As Boolean");
                sbScript.AppendLine(m_sIndent + "Dim rc As String = sVal");

                switch (BOMRuleTargetType)
                {
                    case BOMRuleTargetTypesFlags.Window:
                        SetWrapGAppFromWindow(sbFunction, false, oStandardPKVersion);
                        break;
                    case BOMRuleTargetTypesFlags.Wrap:
                        SetWindowWrapGAppFromCommon(sbFunction, false);
                        break;
                    case BOMRuleTargetTypesFlags.Mull:
                        SetWindowWrapGAppFromMull(sbFunction, false);
                        break;
                }
                // Per-case reset with the category prefix plus target ID, done after the setup
                // lines so the containers start unused before the rules are generated.
                Clear(sMethodName + DefArray.BOMTargetID.ToString(), false);

                switch (BOMRuleTargetType)
                {
                    case BOMRuleTargetTypesFlags.Window:
                        m_CustomConditionContainer = m_WindowVariables;
                        break;
                    case BOMRuleTargetTypesFlags.Wrap:
                        m_CustomConditionContainer = m_WrapVariables;
                        break;
                    case BOMRuleTargetTypesFlags.Mull:
                        m_CustomConditionContainer = m_MullVariables;
                        break;
                }
                
                bool customConditionUsed = false;
                StringBuilder caseScript = new StringBuilder();
                StringBuilder subParams = new StringBuilder();
                StringBuilder subArgs = new StringBuilder();

    			// Generating the rules first sets the Used flags on containers, fRC, fVal,
    			// oAttributes and the lookup strings. The declarations written next rely on those
    			// flags.
    			GenerateRuleListValueScript(caseScript, DefArray, historyGenerator, ref customConditionUsed, sSubArrayMethodNameWithRuleVarPrefix, nBOMTargetID, subArrayFunctions, oStandardPKVersion);

				subArgs.Append(sMethodHeaderParams);
				subParams.Append(sArg);

				if (m_GAVariables.Used)
				{
                    sbFunction.Append(m_sIndent + "Dim gaProps As " + m_GAVariables.ClassName);
                    sbFunction.AppendLine(" = New " + m_GAVariables.ClassName + "(ga)");
					subArgs.Append(", gaProps");
					subParams.Append(", gaProps As " + m_GAVariables.ClassName);
				}

				if (m_WrapVariables.Used)
				{
                    sbFunction.Append(m_sIndent + "Dim wrapProps As " + m_WrapVariables.ClassName);
                    sbFunction.AppendLine(" = New " + m_WrapVariables.ClassName + "(oWrap)");
					subArgs.Append(", wrapProps");
					subParams.Append(", wrapProps As " + m_WrapVariables.ClassName);
				}

				if (m_WindowVariables.Used)
				{
                    sbFunction.Append(m_sIndent + "Dim winProps As " + m_WindowVariables.ClassName);
                    sbFunction.AppendLine(" = New " + m_WindowVariables.ClassName + "(oWindow)");
					subArgs.Append(", winProps");
					subParams.Append(", winProps As " + m_WindowVariables.ClassName);
				}

				if (m_MullVariables.Used)
				{
                    sbFunction.Append(m_sIndent + "Dim mullProps As " + m_MullVariables.ClassName);
                    sbFunction.AppendLine(" = New " + m_MullVariables.ClassName + "(mull)");
					subArgs.Append(", mullProps");
					subParams.Append(", mullProps As " + m_MullVariables.ClassName);
				}

				if (m_WindowSetVariables.Used)
				{
                    sbFunction.Append(m_sIndent + "Dim wsProps As " + m_WindowSetVariables.ClassName);
                    sbFunction.AppendLine(" = New " + m_WindowSetVariables.ClassName + "(windowSet)");
					subArgs.Append(", wsProps");
					subParams.Append(", wsProps As " + m_WindowSetVariables.ClassName);
				}

				if (m_WindowGroupVariables.Used)
				{
                    sbFunction.Append(m_sIndent + "Dim wgProps As " + m_WindowGroupVariables.ClassName);
                    sbFunction.AppendLine(" = New " + m_WindowGroupVariables.ClassName + "(windowGroup)");
					subArgs.Append(", wgProps");
					subParams.Append(", wgProps As " + m_WindowGroupVariables.ClassName);
				}

				// Arithmetic and lookup locals are declared in both the case function and the
				// sub-function header, because each generated function needs its own copy. Only
				// the property containers and oAttributes are passed as arguments.
				if (m_VarFRC.Used)
				{
					sbFunction.AppendLine(m_sIndent + m_VarFRC.GetDeclaration());
					sbScript.AppendLine(m_sIndent + m_VarFRC.GetDeclaration());
				}

				if (m_VarFVal.Used)
				{
					sbFunction.AppendLine(m_sIndent + m_VarFVal.GetDeclaration());
					sbScript.AppendLine(m_sIndent + m_VarFVal.GetDeclaration());
				}

				// The text becomes, for example, "Dim oAttributes As New
				// BOMLookupRoutineAttributes(<target>, AssemblyID)", because sAttrParams starts
				// with "New ". It is passed on to sub-functions whenever it is declared.
				if (customConditionUsed || m_VarBomAttr.Used)
				{
					sbFunction.AppendLine(m_sIndent + "Dim " + m_VarBomAttr.VariableName + " As " + sAttrParams);
					subArgs.Append(", " + m_VarBomAttr.VariableName);
					subParams.Append(", " + m_VarBomAttr.VariableName + " As " + m_VarBomAttr.VariableType);
				}

				if (m_VarAttr1.Used)
				{
					sbFunction.AppendLine(m_sIndent + m_VarAttr1.GetDeclaration());
					sbScript.AppendLine(m_sIndent + m_VarAttr1.GetDeclaration());
				}

				if (m_VarAttr2.Used)
				{
					sbFunction.AppendLine(m_sIndent + m_VarAttr2.GetDeclaration());
					sbScript.AppendLine(m_sIndent + m_VarAttr2.GetDeclaration());
				}

				if (m_VarAttr3.Used)
				{
					sbFunction.AppendLine(m_sIndent + m_VarAttr3.GetDeclaration());
					sbScript.AppendLine(m_sIndent + m_VarAttr3.GetDeclaration());
				}

                // The caller's rc is passed into the sub-function's sVal parameter, and the
                // sub-function header copies it into its own rc.
                subArgs.Append(", rc");
                subParams.Append(", sVal As String");
                
				// Sub-rule call markers in the case body are replaced with this case's argument
				// list before the body is appended.
				sbFunction.Append(caseScript.Replace(GROUP_FUNC_PARAM_VALUES, subArgs.ToString()));

				ScriptComponent oScriptComponent = null;

				oScriptComponent = m_WrapVariables.ToScript();
				oScriptComponent.Delete = (!m_WrapVariables.Used);
				ComponentArray.Add(oScriptComponent);

				oScriptComponent = m_WindowVariables.ToScript();
				oScriptComponent.Delete = (!m_WindowVariables.Used);
				ComponentArray.Add(oScriptComponent);

				oScriptComponent = m_GAVariables.ToScript();
				oScriptComponent.Delete = (!m_GAVariables.Used);
				ComponentArray.Add(oScriptComponent);

				oScriptComponent = m_MullVariables.ToScript();
				oScriptComponent.Delete = (!m_MullVariables.Used);
				ComponentArray.Add(oScriptComponent);

				oScriptComponent = m_WindowSetVariables.ToScript();
				oScriptComponent.Delete = (!m_WindowSetVariables.Used);
				ComponentArray.Add(oScriptComponent);

				oScriptComponent = m_WindowGroupVariables.ToScript();
				oScriptComponent.Delete = (!m_WindowGroupVariables.Used);
				ComponentArray.Add(oScriptComponent);

				subArrayMethodNames.Add(nBOMTargetID, subArgs);
				subArrayMethodParams.Add(nBOMTargetID, subParams);


                sbFunction.AppendLine(m_sIndent + "Return rc");
				DecreaseIndent();
				sbFunction.AppendLine(m_sIndent + "End Function");
				// The case function is closed and state is reset before its sub-functions are
				// written. Their bodies were already generated and stored in subArrayFunctions.
				Clear();

				// Each sub-function gets the case's parameter list and the shared header. Nested
				// sub-rule calls in its body receive the same argument list as the case.
				foreach (NameID FuncName in subArrayFunctions.Keys)
				{
                    sbFunction.AppendLine();
                    sbFunction.AppendLine(m_sIndent + "Private Function " + FuncName.Name + "(" + subArrayMethodParams[FuncName.ID].ToString() + ") As String");
                    IncreaseIndent();
                    sbFunction.AppendLine(sbScript.ToString());
					sbFunction.AppendLine(subArrayFunctions[FuncName].Replace(GROUP_FUNC_PARAM_VALUES, subArgs.ToString()).ToString());
					sbFunction.AppendLine(m_sIndent + "Return rc");
					DecreaseIndent();
					sbFunction.AppendLine(m_sIndent + "End Function");
				}
			}

			sSubArrayMethodName = sbFunction.ToString();
			ComponentArray.Add(new ScriptComponent(ScriptComponentTypes.Function, sSubArrayMethodName));
		    return ComponentArray;
		}

		#region Other code generation

		/// <summary>
		/// Writes code that sets sVal from the rule's value source and then combines it with rc
		/// according to the action. The first non-null source among standard value, custom
		/// function, virtual function and lookup table is used. Arithmetic, rounding and error text
		/// depend on the package version: from 3.5.1015.0 the generated FormatAsSingle,
		/// SingleToString and m_sError helpers are used, otherwise inline invariant-culture parsing
		/// and literal messages. A history call is added from 3.5.1011.0.
		/// </summary>
		private void GenerateValueAction(StringBuilder sb, RuleDefinition ruleDef, BomScriptHistoryEntryGenerator historyGenerator)
		{
			sb.AppendLine(GetDescriptionAsMultiLineCommment(ruleDef));
			BOMRuleAction oActionInformation = ruleDef.ActionInformation as BOMRuleAction;
			if (oActionInformation.StandardValue != null)
			{
				sb.AppendLine(m_sIndent + "sVal = " + StringInQuotes(oActionInformation.StandardValue));
			} 
			else if (oActionInformation.CustomValueFunction != null)
			{
				sb.Append(m_sIndent + "sVal = CustomBOMValue(" + StringInQuotes(oActionInformation.CustomValueFunction.Name));
				// Custom value functions receive the attributes object, so its Used flag is set
				// here to make the case declare it.
				sb.AppendLine(", new CustomBOMValueParam(" + m_VarBomAttr.VariableName + "))");
				m_VarBomAttr.Used = true;
			}
            else if (oActionInformation.VirtualFunction != null)
            {
                m_VarBomAttr.Used = true;
                sb.Append(m_sIndent + "sVal = ");

                // A virtual function is called with the attributes object first, then each
                // configured argument as a quoted string. For example: sVal = F(oAttributes, "a",
                // "b").
                sb.Append(oActionInformation.VirtualFunction.FunctionName + "(" + m_VarBomAttr.VariableName);

                if (oActionInformation.VirtualFunctionArgs != null)
                {
                    for (int i = 0; i < oActionInformation.VirtualFunctionArgs.Length; i++)
                    {
                        sb.Append(", " + StringInQuotes(oActionInformation.VirtualFunctionArgs[i]));
                    }
                }
                
                sb.AppendLine(")");
            }
			else if (oActionInformation.LookupTable != null)
			{
				GenerateLookupValue(sb, oActionInformation.LookupTable);
			}

			// Rounding applies only when both a direction and a non-zero precision are set.
			bool bWillRound = (oActionInformation.RoundingDirection != RoundingDirectionsApplication.None && oActionInformation.RoundingPrecision != 0);
			bool bDecimalVarsUsed = false;

			bool formatAsSingleComparison = !string.IsNullOrEmpty(m_sStdPKVersion)
				&& ApplicationVersioning.VersionGreaterThanOrEqualTo(ApplicationVersioning.CreateVersionFromText(m_sStdPKVersion), ApplicationVersioning.CreateVersionFromText("3.5.1015.0"));

		    switch (oActionInformation.Action)
            {
                // Replace overwrites rc, Suffix appends sVal and Prefix prepends it. For example,
                // rc "AB" with sVal "X" gives "X" & "AB" = "XAB" for Prefix.
                case SRActions.ReplaceValue:
					sb.AppendLine(m_sIndent + "rc = sVal");
					break;
                case SRActions.SuffixValue:
                    sb.AppendLine(m_sIndent + "rc = rc & sVal");
                    break;
                case SRActions.PrefixValue:
                    sb.AppendLine(m_sIndent + "rc = sVal & rc");
                    break;
			    // The generated code parses both rc and sVal as Single. If both parse, it
			    // combines, optionally rounds, and writes the result back as text; for example rc
			    // "2.5" and sVal "4" with Multiply give fRC 10 and rc "10". If sVal does not
			    // parse, rc takes sVal. If rc does not parse and is empty, rc gets an error
			    // message naming the rule; otherwise rc is left unchanged.
			    case SRActions.MultiplyValue:
			    case SRActions.AddToValue:
					bDecimalVarsUsed = true;
					m_VarFRC.Used = true;
					m_VarFVal.Used = true;
					string sOperation = (oActionInformation.Action == SRActions.MultiplyValue) ? "*" : "+";
					string sVerb = (oActionInformation.Action == SRActions.MultiplyValue) ? "multiply by" : "add to";

                    if (formatAsSingleComparison)
                    {
                        sb.AppendLine(m_sIndent + "If FormatAsSingle(rc, fRC) Then");
                    }
			        else
			        {
                        sb.AppendLine(m_sIndent + "If Single.TryParse(rc, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, fRC) Then");
			        }
					IncreaseIndent();
                    if (formatAsSingleComparison)
                    {
                        sb.AppendLine(m_sIndent + "If FormatAsSingle(sVal, fVal) Then");
                    }
                    else
			        {
                        sb.AppendLine(m_sIndent + "If Single.TryParse(sVal, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, fVal) Then");
			        }
					IncreaseIndent();
					sb.AppendLine(m_sIndent + "fRC = fRC " + sOperation + " fVal");
					if (bWillRound)
					{
						sb.Append(m_sIndent + "fRC = Round(fRC, ");
						sb.Append(FloatConstant(oActionInformation.RoundingPrecision) + ", RoundingDirections.");
						sb.AppendLine(oActionInformation.RoundingDirection + ")");
					}
                    if (formatAsSingleComparison)
			        {
                        sb.AppendLine(m_sIndent + "rc = SingleToString(fRC)");
			        }
			        else
			        {
                        sb.AppendLine(m_sIndent + "rc = fRC.ToString(System.Globalization.CultureInfo.InvariantCulture)");
			        }
					DecreaseIndent();
                    sb.AppendLine(m_sIndent + "Else");                    
					IncreaseIndent();
					sb.AppendLine(m_sIndent + "rc = sVal 'not numeric, probably contains an error message");
                    DecreaseIndent();
					sb.AppendLine(m_sIndent + "End If");
					DecreaseIndent();
					// This branch is reached when rc does not parse as a number, and it only
					// writes the message when rc is empty. A non-empty, non-numeric rc passes
					// through unchanged.
					sb.AppendLine(m_sIndent + "ElseIf rc.Length = 0 Then");
					IncreaseIndent();
                    if (formatAsSingleComparison)
                    {
                        sb.AppendLine(m_sIndent + "rc = String.Format" + "(m_sError, " + StringInQuotes(ruleDef.RuleID.ToString()) + ", "
                                    + StringInQuotes(sVerb) + ")");

                    }
			        else
			        {
                        sb.AppendLine(m_sIndent + "rc = " + StringInQuotes("**A rule (rule ID " + ruleDef.RuleID.ToString() + ") attempted to "
							+ sVerb + " this value before the value had been set**"));
			        }
					DecreaseIndent();
					sb.AppendLine(m_sIndent + "End If");
			        break;
			    // Same structure as multiply and add, with division or subtraction as the
			    // operator. Operand order is fRC op fVal, so the current value is divided by, or
			    // has subtracted from it, the rule's value.
			    case SRActions.DivideValue:
			    case SRActions.SubtractFromValue:
					bDecimalVarsUsed = true;
					m_VarFRC.Used = true;
					m_VarFVal.Used = true;
					sOperation = (oActionInformation.Action == SRActions.DivideValue) ? "/" : "-";
					sVerb = (oActionInformation.Action == SRActions.DivideValue) ? "divide by" : "subtract from";

			        if (formatAsSingleComparison)
			        {
                        sb.AppendLine(m_sIndent + "If FormatAsSingle(rc, fRC) Then");
			        }
			        else
			        {
                        sb.AppendLine(m_sIndent + "If Single.TryParse(rc, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, fRC) Then");
			        }
					IncreaseIndent();
			        if (formatAsSingleComparison)
			        {
                        sb.AppendLine(m_sIndent + "If FormatAsSingle(sVal, fVal) Then");
			        }
			        else
			        {
                        sb.AppendLine(m_sIndent + "If Single.TryParse(sVal, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, fVal) Then");
				    }
					IncreaseIndent();
					sb.AppendLine(m_sIndent + "fRC = fRC " + sOperation + " fVal");
					if (bWillRound)
					{
						sb.Append(m_sIndent + "fRC = Round(fRC, ");
						sb.Append(FloatConstant(oActionInformation.RoundingPrecision) + ", RoundingDirections.");
						sb.AppendLine(oActionInformation.RoundingDirection + ")");
					}
			        if (formatAsSingleComparison)
			        {
                        sb.AppendLine(m_sIndent + "rc = SingleToString(fRC)");
			        }
			        else
			        {
                        sb.AppendLine(m_sIndent + "rc = fRC.ToString(System.Globalization.CultureInfo.InvariantCulture)");
			        }
					DecreaseIndent();
					sb.AppendLine(m_sIndent + "Else");
					IncreaseIndent();
					sb.AppendLine(m_sIndent + "rc = sVal 'not numeric, probably contains an error message");
					DecreaseIndent();
					sb.AppendLine(m_sIndent + "End If");
					DecreaseIndent();
					sb.AppendLine(m_sIndent + "ElseIf rc.Length = 0 Then");
					IncreaseIndent();
			        if (formatAsSingleComparison)
			        {
                        sb.AppendLine(m_sIndent + "rc = String.Format" + "(m_sError, " + StringInQuotes(ruleDef.RuleID.ToString()) + ", "
                            + StringInQuotes(sVerb) + ")");

			        }
			        else
			        {
                        sb.AppendLine(m_sIndent + "rc = " + StringInQuotes("**A rule (rule ID " + ruleDef.RuleID.ToString() + ") attempted to "
							+ sVerb + " this value before the value had been set**"));
			        }
					DecreaseIndent();
					sb.AppendLine(m_sIndent + "End If");
					break;
				// Any action outside the seven handled ones makes the whole generation fail with
				// the rule ID.
				default:
					throw new NotImplementedException("BOM instruction value, part value, and part code rules do not support action "
						  + oActionInformation.Action.ToString() + ". (rule ID = " + ruleDef.RuleID.ToString() + ")");
			}
			// Text actions (replace, suffix, prefix) still honour rounding. The combined rc is
			// rounded only when it parses as a number; otherwise it is left as it is.
			if (bWillRound && ! bDecimalVarsUsed)
			{
				m_VarFRC.Used = true;

			    if (formatAsSingleComparison)
			    {
                    sb.AppendLine(m_sIndent + "If FormatAsSingle(rc, fRC) Then");
			    }
			    else
			    {
                    sb.AppendLine(m_sIndent + "If Single.TryParse(rc, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, fRC) Then");
			    }
				IncreaseIndent();
			    if (formatAsSingleComparison)
			    {
                    sb.AppendLine(m_sIndent + "rc = SingleToString(" + "Round(fRC, " + FloatConstant(oActionInformation.RoundingPrecision) + ", RoundingDirections."
						+ oActionInformation.RoundingDirection + "))");

			    }
			    else
			    {
                    sb.Append(m_sIndent + "rc = Round(fRC");
                    sb.Append(", " + FloatConstant(oActionInformation.RoundingPrecision) + ", RoundingDirections.");
                    sb.AppendLine(oActionInformation.RoundingDirection + ").ToString(System.Globalization.CultureInfo.InvariantCulture)");
			    }
				DecreaseIndent();
				sb.AppendLine(m_sIndent + "End If");
			}

            bool historyGeneratorComparison = !string.IsNullOrEmpty(m_sStdPKVersion)
                && ApplicationVersioning.VersionGreaterThanOrEqualTo(ApplicationVersioning.CreateVersionFromText(m_sStdPKVersion), ApplicationVersioning.CreateVersionFromText("3.5.1011.0"));
            if (historyGeneratorComparison)
            {
                sb.Append(m_sIndent).AppendLine(historyGenerator.GetScript(ruleDef));
            }
		}

		/// <summary>
		/// Writes code that fills sVal from a lookup table. Range tables call the best-fit lookup
		/// directly. Other tables turn each column into a generated value expression and spread
		/// these over three key strings in turn, then call DataAccess.LookupAttribute with the
		/// three keys and the table's group ID. For example, five columns give attr1 = c1 || c4,
		/// attr2 = c2 || c5 and attr3 = c3. Any key that gets no column is passed as String.Empty.
		/// </summary>
		private void GenerateLookupValue(StringBuilder sb, RuleLookup table)
		{
            bool bIsFirstAttribute = true;
            bool bIsSecondAttribute = true;
            bool bIsThirdAttribute = true;
			int nCurAttrName = 1; //of the return value
			string sAMPS = " & " + StringInQuotes("||") + " & "; //so it's easier to change later, since it *should* be a constant
            string sSRQGroup = string.Empty;
            string sSRQName = string.Empty;

            // With the rule-variable override the table's identity is written onto oRule before
            // the values are computed.
            if (m_bApplyRuleVariableOverride)
            {
                this.SetRuleLookupProperties(sb, table);
            }

            if (BOMHelperFunctions.IsRangeBOMLookupTableType(table.BOMLookupType))
            {
                sb.AppendLine(m_sIndent + "sVal = " + this.GenerateRangeLookup(table, sb));
            }
            else
            {
                foreach (RuleLookupColumn LookupCol in table.Columns)
                {
                    string sAttrName = null;
                    ScriptVariable var = null;
                    QuestionValueVariable QuestionVar = null;
                    switch (LookupCol.ColumnType)
                    {
                        // Base-unit columns pick the unit or subunit variable that matches the
                        // column's template type. The variable is marked used so its container is
                        // declared, and the value is converted with CStr.
                        case RuleLookupColumnTypes.BaseUnit:
                            switch (LookupCol.TemplateType)
                            {
                                case TemplateTypes.BaseUnit:
                                    sAttrName = VAR_BASEPTYPE;
                                    break;
                                case TemplateTypes.PriceConfiguration:
                                    sAttrName = VAR_PCONF;
                                    break;
                                case TemplateTypes.ProductType:
                                    sAttrName = VAR_PTYPE;
                                    break;
                                case TemplateTypes.SeriesCode:
                                    sAttrName = VAR_SERIES;
                                    break;
                                case TemplateTypes.Shape:
                                    sAttrName = VAR_SHAPE;
                                    break;
                                case TemplateTypes.SubunitType:
                                    sAttrName = VAR_SUTYPE;
                                    break;
                                default:
                                    break;
                            }

                            var = m_UnitOrSubunitVariables.FindVariable(sAttrName);
                            var.Used = true;
                            sAttrName = "CStr(" + var.FullVariableName + ")";
                            break;
                        case RuleLookupColumnTypes.BaseUnitWindowSet:
                            switch (LookupCol.TemplateType)
                            {
                                case TemplateTypes.BaseUnit:
                                    sAttrName = VAR_WSBASEPTYPE;
                                    break;
                                case TemplateTypes.PriceConfiguration:
                                    sAttrName = VAR_WSPCONF;
                                    break;
                                case TemplateTypes.ProductType:
                                    sAttrName = VAR_WSPTYPE;
                                    break;
                                case TemplateTypes.SeriesCode:
                                    sAttrName = VAR_WSSERIES;
                                    break;
                                case TemplateTypes.Shape:
                                    sAttrName = VAR_WSSHAPE;
                                    break;
                            }
                            var = m_WindowSetVariables.FindVariable(sAttrName);
                            var.Used = true;
                            sAttrName = "CStr(" + var.FullVariableName + ")";

                            break;
                        case RuleLookupColumnTypes.GlassAssm:
                            var = m_GAVariables.FindVariable(VAR_GAI);
                            var.Used = true;
                            sAttrName = "CStr(" + var.FullVariableName + ")";
                            break;
                        case RuleLookupColumnTypes.GlassPart:
                            var = m_UnitOrSubunitVariables.FindVariable(VAR_GPI);
                            var.Used = true;
                            sAttrName = "CStr(" + var.FullVariableName + ")";
                            break;
                        // Question columns resolve to the matching question, mull or dimension
                        // variable. A missing group or question stops generation with an exception
                        // that names the table.
                        case RuleLookupColumnTypes.Question:
                            SimpleRuleQuestionTypes eSRQType = LookupCol.SRQ.Type;
                            switch (eSRQType)
                            {
                                case SimpleRuleQuestionTypes.ExtensionColor:
                                    var = m_GAVariables.FindVariable(VAR_GAI);
                                    var.Used = true;
                                    sAttrName = "CStr(" + var.FullVariableName + ")";
                                    break;
                                case SimpleRuleQuestionTypes.ExtensionPolymer:
                                    var = m_UnitOrSubunitVariables.FindVariable(VAR_GPI);
                                    var.Used = true;
                                    sAttrName = "CStr(" + var.FullVariableName + ")";
                                    break;
                                case SimpleRuleQuestionTypes.Standard:
                                case SimpleRuleQuestionTypes.WindowSet:
                                case SimpleRuleQuestionTypes.RequirementsPriceList:
                                case SimpleRuleQuestionTypes.WindowGroup:
                                    QuestionListVariable QuestionList = FindOrCreateQuestionList(LookupCol.SRQ);
                                    if (QuestionList == null)
                                    {
                                        throw new ApplicationException("Lookup table " + table.Name + " does not specify a question group for one of its question columns");
                                    }
                                    QuestionVariable<Guid> Question = FindOrCreateQuestion(LookupCol.SRQ, QuestionList);
                                    if (Question == null)
                                    {
                                        throw new ApplicationException("Lookup table " + table.Name + " does not specify a question within question group " + QuestionList.GroupBackendName);
                                    }
                                    QuestionVar = Question.ValueVariable;
                                    QuestionVar.Used = true;
                                    sAttrName = QuestionVar.FullVariableName;
                                    // Numeric question values are converted with the round-trip
                                    // "R" format and invariant culture, so the lookup key does not
                                    // depend on locale or lose digits.
                                    if (QuestionVar.QuestionConditionType == QuestionConditionTypes.NumericalComparison)
                                    {
                                        sAttrName += ".ToString(\"R\", System.Globalization.CultureInfo.InvariantCulture)";
                                    }

                                    // With the override, the value is wrapped in
                                    // CSRuleVariableValue together with the variable name, group
                                    // and question. Requirements price list questions pass an
                                    // empty group name.
                                    if (m_bApplyRuleVariableOverride) 
                                    {
                                        sSRQGroup = StringInQuotes((LookupCol.SRQ.Type == SimpleRuleQuestionTypes.RequirementsPriceList) ? string.Empty : QuestionList.GroupBackendName);
                                        sSRQName = StringInQuotes(Question.QuestionBackendName);
                                        sAttrName = "CSRuleVariableValue(oRule, new RuleVariable(\"" + QuestionVar.VariableName + "\", RuleVariableTypes.Question, " + sAttrName + ", RuleSections.Value, " + sSRQGroup + ", " + sSRQName + "))";
                                    }

                                    break;
                                case SimpleRuleQuestionTypes.Dimension:
                                    sAttrName = GetRuleLookupColumnDimensionValue(table, LookupCol);
                                    break;
                                case SimpleRuleQuestionTypes.Mull:
                                    QuestionVar = FindOrCreateMullValue(LookupCol.SRQ);
                                    if (QuestionVar == null)
                                    {
                                        throw new ApplicationException("Lookup table " + table.Name + " does not specify the mull value question");
                                    }
                                    QuestionVar.Used = true;
                                    sAttrName = QuestionVar.FullVariableName;
                                    break;
                                case SimpleRuleQuestionTypes.MullExtended:
                                    QuestionVariable<int> MullQuestion = FindOrCreateExtensibleMullQuestion(LookupCol.SRQ, true);
                                    if (MullQuestion == null)
                                    {
                                        throw new ApplicationException("Lookup table " + table.Name + " does not specify an extensible mull question");
                                    }
                                    QuestionVar = MullQuestion.ValueVariable;
                                    QuestionVar.Used = true;
                                    sAttrName = QuestionVar.FullVariableName;
                                    if (QuestionVar.QuestionConditionType == QuestionConditionTypes.NumericalComparison)
                                    {
                                        sAttrName += ".ToString(\"R\", System.Globalization.CultureInfo.InvariantCulture)";
                                    }
                                    break;
                                case SimpleRuleQuestionTypes.Boolean:
                                    throw new ApplicationException("Lookup table " + table.Name + " does not have a question");
                                default:
                                    throw new NotImplementedException("Lookup table " + table.Name + " has an unrecognized question type " + LookupCol.SRQ.Type.ToString());
                            }
                            break;
                        // A range column becomes a best-fit lookup expression, and its return-code
                        // variable is declared in sb before the line that uses it.
                        case RuleLookupColumnTypes.RangeLookup:
                            sAttrName = this.GenerateRangeLookup(LookupCol.RangeLookup, sb);
                            break;
                        case RuleLookupColumnTypes.MullOption:
                            var = m_MullVariables.FindVariable(VAR_MULLOPTION);
                            var.Used = true;
                            sAttrName = var.FullVariableName;
                            break;
                        case RuleLookupColumnTypes.MullOrientation:
                            var = m_MullVariables.FindVariable(VAR_MULLORIENTATION);
                            var.Used = true;
                            sAttrName = "CStr(Convert.ToInt32(" + var.FullVariableName + "))";
                            break;
                        case RuleLookupColumnTypes.MullType:
                            var = m_MullVariables.FindVariable(VAR_MULLTYPE);
                            var.Used = true;
                            sAttrName = "CStr(Convert.ToInt32(" + var.FullVariableName + "))";
                            break;
                        default:
                            throw new NotImplementedException("Lookup table " + table.Name + " has an unrecognized column type " + LookupCol.ColumnType.ToString());
                    }

                    // Rotates through the three key strings, 1 then 2 then 3 and back to 1. The
                    // first value written to a string assigns it, and later values are appended
                    // with the "||" separator.
                    switch (nCurAttrName)
                    {
                        case 1:
                            if (bIsFirstAttribute)
                            {
                                sb.AppendLine(m_sIndent + m_VarAttr1.VariableName + " = " + sAttrName);
                                bIsFirstAttribute = false;
                            }
                            else
                            {
                                sb.AppendLine(m_sIndent + m_VarAttr1.VariableName + " = " + m_VarAttr1.VariableName + sAMPS + sAttrName);
                            }
                            m_VarAttr1.Used = true;
                            nCurAttrName = 2;
                            break;
                        case 2:
                            if (bIsSecondAttribute)
                            {
                                sb.AppendLine(m_sIndent + m_VarAttr2.VariableName + " = " + sAttrName);
                                bIsSecondAttribute = false;
                            }
                            else
                            {
                                sb.AppendLine(m_sIndent + m_VarAttr2.VariableName + " = " + m_VarAttr2.VariableName + sAMPS + sAttrName);
                            }
                            m_VarAttr2.Used = true;
                            nCurAttrName = 3;
                            break;
                        default:
                            if (bIsThirdAttribute)
                            {
                                sb.AppendLine(m_sIndent + m_VarAttr3.VariableName + " = " + sAttrName);
                                bIsThirdAttribute = false;
                            }
                            else
                            {
                                sb.AppendLine(m_sIndent + m_VarAttr3.VariableName + " = " + m_VarAttr3.VariableName + sAMPS + sAttrName);
                            }
                            m_VarAttr3.Used = true;
                            nCurAttrName = 1;
                            break;
                    }
                }


                sb.Append(m_sIndent + "sVal = DataAccess.LookupAttribute(");

                if (bIsFirstAttribute)
                {
                    sb.Append("String.Empty");
                }
                else
                {
                    sb.Append(m_VarAttr1.VariableName);
                }

                if (bIsSecondAttribute)
                {
                    sb.Append(", String.Empty");
                }
                else
                {
                    sb.Append(", " + m_VarAttr2.VariableName);
                }

                if (bIsThirdAttribute)
                {
                    sb.Append(", String.Empty");
                }
                else
                {
                    sb.Append(", " + m_VarAttr3.VariableName);
                }
                
                // The table's group ID is passed as a quoted string after the three keys.
                sb.AppendLine(", \"" + table.GroupID.ToString() + "\")");
            }
		}

        /// <summary>
        /// Returns the text of a best-fit lookup call for a range table and declares its numbered
        /// return-code local in sbCode first. The compared value is a numeric dimension for
        /// routing-code ranges, or the mull length or thickness. A null table returns an empty
        /// string and writes nothing.
        /// </summary>
        private string GenerateRangeLookup(RuleLookup rangeTable, StringBuilder sbCode)
        {
            string retVal = string.Empty;
            if (rangeTable != null)
            {
                // Pre-increment, so the first name in a generator instance is tmpReturnCode1.
                string tmpReturnCode = "tmpReturnCode" + (++this.PriceReturnCodeCounter);
                sbCode.AppendLine(m_sIndent + "Dim " + tmpReturnCode + " as WeltaRia.Data.PricingReturnCodes");

                string sRangeAttr = string.Empty;
                switch (rangeTable.BOMLookupType)
                {
                    case BOMRuleLookupTypes.RangeRoutingCode:
                        DimensionValueVariable objValue = this.FindOrCreateDimension(rangeTable.MainDimensionID, rangeTable.MainDimension.BackendName, SimpleRuleQuestionTypes.Dimension, QuestionConditionTypes.NumericalComparison, false, true).ValueVariable;
                        objValue.Used = true;
                        sRangeAttr = objValue.FullVariableName;
                        break;
                    case BOMRuleLookupTypes.RangeMullLength:
                        ScriptVariable varMullLen = m_MullVariables.FindVariable(VAR_MULLLENGTH);
                        sRangeAttr = varMullLen.FullVariableName;
                        varMullLen.Used = true;
                        break;
                    case BOMRuleLookupTypes.RangeMullThickness:
                        ScriptVariable varMullThick = m_MullVariables.FindVariable(VAR_MULLTHICKNESS);
                        sRangeAttr = varMullThick.FullVariableName;
                        varMullThick.Used = true;
                        break;
                }

                retVal = "DataAccess.LookupDimAttrBestFit(" + StringInQuotes("-") + ", " + StringInQuotes(rangeTable.GroupID.ToString()) 
                         + ", " + sRangeAttr + ", 0, " + tmpReturnCode + ")";
            }

            return retVal;
        }

		/// <summary>
		/// Works like the exclusion version but writes value actions. When the rule-variable
		/// override is on, it also sets oRule's rule properties before each new condition.
		/// Sub-function names use the target-type prefix passed in, and customConditionUsed is
		/// shared by reference through the recursion.
		/// </summary>
		private void GenerateRuleListValueScript(StringBuilder caseScript, RuleDefinitionList ruleList, BomScriptHistoryEntryGenerator historyGenerator,
            ref bool customConditionUsed, string subFunctionMethodNamePrefix, int targetID, Dictionary<NameID, StringBuilder> functions, Version oStandardPKVersion)
		{
			RuleDefinition lastCondition = null;

            foreach (RuleDefinition oRuleDef in ruleList)
			{
				if (!oRuleDef.SameCondition(lastCondition))
				{
					customConditionUsed = customConditionUsed || (oRuleDef.ConditionInformation != null && oRuleDef.ConditionInformation.UsesCustomCondition);
					if (lastCondition != null)
					{
						DecreaseIndent();
						caseScript.AppendLine(m_sIndent + "End If");
					}
					// oRule is updated only when a condition block starts, and only for rules that
					// have a question condition or a lookup-table action. Those are the places
					// that read oRule through CSRuleVariableValue.
					if (m_bApplyRuleVariableOverride)
                    {
                        if (oRuleDef.ConditionInformation != null && oRuleDef.ConditionInformation.ContainsQuestionCondition() 
                            || (oRuleDef.ActionInformation != null && ((BOMRuleAction)oRuleDef.ActionInformation).LookupTable != null))
                        {
                            SetRuleMainProperties(caseScript, oRuleDef);
                        }
                    }
                    // Unlike exclusion, the condition is generated with the override flag, so
                    // question conditions can also be routed through oRule.
                    caseScript.Append(GenerateCondition(oRuleDef, m_bApplyRuleVariableOverride, oStandardPKVersion));
                    caseScript.AppendLine(m_sIndent + "If tmpCondition Then");
                    IncreaseIndent();
				}

				if (oRuleDef.HasActionForScripting)
				{
					GenerateValueAction(caseScript, oRuleDef, historyGenerator);
				}

				lastCondition = oRuleDef;

                if (oRuleDef.SubRules.Count > 0)
                {
                    StringBuilder subScript = new StringBuilder();
                    string subroutineName = this.GetSubroutineName(subFunctionMethodNamePrefix, oRuleDef);
                    caseScript.Append(this.GetSubroutineCallComment(oRuleDef, false));
                    caseScript.AppendLine(m_sIndent + "rc = " + subroutineName + "(\u000EGROUPFUNCPARAMDEF\u000E)");
                    functions.Add(new NameID() { Name = subroutineName, ID = targetID }, subScript);

                    string originalIndent = m_sIndent;
                    m_sIndent = "        ";
                    this.GenerateRuleListValueScript(subScript, oRuleDef.SubRules, historyGenerator, ref customConditionUsed, subFunctionMethodNamePrefix, targetID, functions, oStandardPKVersion);
                    m_sIndent = originalIndent;
                }
			}

			if (lastCondition != null)
			{
				DecreaseIndent();
				caseScript.AppendLine(m_sIndent + "End If");
			}
		}

        /// <summary>
        /// Writes code that loads the rule ID and its target assembly, instruction, part,
        /// part-instruction and routing-code IDs into oRule. From version 3.5.1015.0, with a BOM
        /// action present, this is one SetMainProperties call. Otherwise oRule is cleared and the
        /// properties are assigned one by one; without an action only RuleID is set.
        /// </summary>
        private void SetRuleMainProperties(StringBuilder sb, RuleDefinition ruleDef)
        {
            BOMRuleAction action = ruleDef.ActionInformation as BOMRuleAction;
            bool rangeTableComparison = !string.IsNullOrEmpty(m_sStdPKVersion)
                && ApplicationVersioning.VersionGreaterThanOrEqualTo(ApplicationVersioning.CreateVersionFromText(m_sStdPKVersion), ApplicationVersioning.CreateVersionFromText("3.5.1015.0"));
            if (rangeTableComparison && action != null)
            {
                 sb.AppendLine(m_sIndent + "oRule.SetMainProperties(" + ruleDef.RuleID.ToString() + ", "
                                + action.TargetAssemblyID.ToString() + ", " + action.TargetAssmInstrID.ToString() + ", "
                                + action.TargetPartID.ToString() + ", " + action.TargetPartInstrID.ToString() + ", "
                                + action.TargetRoutingCodeID.ToString() + ")");
            }
            else
            {
                 sb.AppendLine(m_sIndent + "oRule.Clear(False)");
                 sb.AppendLine(m_sIndent + "oRule.RuleID = " + ruleDef.RuleID.ToString());
                 if (action != null)
                 {
                     sb.AppendLine(m_sIndent + "oRule.AssemblyID = " + action.TargetAssemblyID.ToString());
                     sb.AppendLine(m_sIndent + "oRule.AssemblyInstructionID = " + action.TargetAssmInstrID.ToString());
                     sb.AppendLine(m_sIndent + "oRule.PartID = " + action.TargetPartID.ToString());
                     sb.AppendLine(m_sIndent + "oRule.PartInstructionID = " + action.TargetPartInstrID.ToString());
                     sb.AppendLine(m_sIndent + "oRule.RoutingCodeID = " + action.TargetRoutingCodeID.ToString());
                 }
            }
        }

        /// <summary>
        /// Writes code that loads the table ID, group ID and name into oRule. From version
        /// 3.5.1015.0 this is one SetLookupProperties call; before that it is three separate
        /// assignments.
        /// </summary>
        private void SetRuleLookupProperties(StringBuilder sb, RuleLookup table)
        {
            bool rangeTableComparison = !string.IsNullOrEmpty(m_sStdPKVersion)
                && ApplicationVersioning.VersionGreaterThanOrEqualTo(ApplicationVersioning.CreateVersionFromText(m_sStdPKVersion), ApplicationVersioning.CreateVersionFromText("3.5.1015.0"));
            if (rangeTableComparison)
            {
                sb.AppendLine(m_sIndent + "oRule.SetLookupProperties(" + table.ID.ToString() + ", " + table.GroupID.ToString() + ", " + StringInQuotes(table.Name) + ")");
            }
            else
            {
                 sb.AppendLine(m_sIndent + "oRule.LookupID = " + table.ID.ToString());
                 sb.AppendLine(m_sIndent + "oRule.LookupTableID = " + table.GroupID.ToString());
                 sb.AppendLine(m_sIndent + "oRule.LookupName = " + StringInQuotes(table.Name));
            }
        }

		#endregion
		#endregion

		/// <summary>
		/// Adds the BOM target clauses to a rule condition, each joined with AND_SCRIPT. A zero ID
		/// means no restriction. A Not condition type turns "=" into "&lt;&gt;" or prefixes Not;
		/// for example assembly 12 with Not gives "AssemblyID &lt;&gt; 12". Assembly exclusions
		/// skip the assembly test because their Select Case already switches on AssemblyID.
		/// Part-instruction categories switch on InstructionID, so they test both assembly and
		/// part. Unknown categories throw.
		/// </summary>
		protected override void GenerateSingleExtraCondition(StringBuilder sb, SimpleRule ruleCondition)
		{
		    switch (BOMHelperFunctions.GetBOMRuleCategory(ruleCondition.RuleType))
            {
                case BOMRuleCategories.AssemblyExclusion:
				    if (ruleCondition.TargetBaseUnitID != 0)
				    {
					    sb.Append(AND_SCRIPT);
					    if (ruleCondition.ConditionTypes.TargetBaseUnitCondition == ConditionTypes.Not)
					    {
						    sb.Append("Not ");
					    }
					    sb.Append("ShortDescriptionIDList.Contains(" + ruleCondition.TargetBaseUnitID.ToString() + ")");
				    }
				    break;
			    case BOMRuleCategories.AssemblyInstructionExclusion:
			    case BOMRuleCategories.PartExclusion:
			    case BOMRuleCategories.RoutingCodeExclusion:
                case BOMRuleCategories.PartValue:
			    case BOMRuleCategories.AssemblyInstructionValue:
                case BOMRuleCategories.PartIDValue:
                case BOMRuleCategories.PartWarehouseLocationValue:
				    if (ruleCondition.TargetAssemblyID != 0)
				    {
					    sb.Append(AND_SCRIPT);
					    sb.Append("AssemblyID ");
					    if (ruleCondition.ConditionTypes.TargetAssemblyCondition == ConditionTypes.Not)
					    {
						    sb.Append("<> ");
					    }
					    else
					    {
						    sb.Append("= ");
					    }
					    sb.Append(ruleCondition.TargetAssemblyID.ToString());
				    }
				    if (ruleCondition.TargetBaseUnitID != 0)
				    {
					    sb.Append(AND_SCRIPT);
					    if (ruleCondition.ConditionTypes.TargetBaseUnitCondition == ConditionTypes.Not)
					    {
						    sb.Append("Not ");
					    }
					    sb.Append("ShortDescriptionIDList.Contains(" + ruleCondition.TargetBaseUnitID.ToString() + ")");
				    }
				    break;
                case BOMRuleCategories.PartInstructionExclusion:
                case BOMRuleCategories.PartInstructionValue:
				    if (ruleCondition.TargetAssemblyID != 0)
				    {
					    sb.Append(AND_SCRIPT);
					    sb.Append("AssemblyID ");
					    if (ruleCondition.ConditionTypes.TargetAssemblyCondition == ConditionTypes.Not)
					    {
						    sb.Append("<> ");
					    }
					    else
					    {
						    sb.Append("= ");
					    }
					    sb.Append(ruleCondition.TargetAssemblyID.ToString());
				    }
				    if (ruleCondition.TargetPartID != 0)
				    {
					    sb.Append(AND_SCRIPT);
					    sb.Append("PartID ");
					    if (ruleCondition.ConditionTypes.TargetPartCondition == ConditionTypes.Not)
					    {
						    sb.Append("<> ");
					    }
					    else
					    {
						    sb.Append("= ");
					    }
					    sb.Append(ruleCondition.TargetPartID.ToString());
				    }
				    if (ruleCondition.TargetBaseUnitID != 0)
				    {
					    sb.Append(AND_SCRIPT);
					    if (ruleCondition.ConditionTypes.TargetBaseUnitCondition == ConditionTypes.Not)
					    {
						    sb.Append("Not ");
					    }
					    sb.Append("ShortDescriptionIDList.Contains(" + ruleCondition.TargetBaseUnitID.ToString() + ")");
				    }
				    break;
			    default:
				    throw new NotImplementedException("Unrecognized BOM rule type " + ruleCondition.RuleType.ToString() 
                        + " (rule condition ID " + ruleCondition.ID.ToString() + ")");
			}
		}

        #region BomScriptHistoryEntryGenerator Class

        /// <summary>
        /// Builds the text of the generated history-log call that follows a rule's action. The Has
        /// flags, set by the caller before any rule is generated, decide which ID parameters are
        /// passed by name and which are passed as -1.
        /// </summary>
        private class BomScriptHistoryEntryGenerator
        {
            public bool HasAssembly { get; set; }
            public bool HasPart { get; set; }
            public bool HasInstruction { get; set; }
            public bool HasRoutingCode { get; set; }

            public BomScriptHistoryEntryGenerator()
            {
                this.HasAssembly = false;
                this.HasPart = false;
                this.HasInstruction = false;
                this.HasRoutingCode = false;
            }

            /// <summary>
            /// Exclusion rules, recognised by "Exclusion" anywhere in the rule type name, log as
            /// filter rules. Value rules log by their value source, checked in the same order
            /// GenerateValueAction uses. When no source is set, both parts stay empty and an empty
            /// string is returned.
            /// </summary>
            public string GetScript(RuleDefinition ruleDef)
            {
                string sMethod = String.Empty;
                string sArgs = String.Empty;
                BOMRuleAction action = ruleDef.ActionInformation as BOMRuleAction;

                if (ruleDef.RuleType.ToString().IndexOf("Exclusion", StringComparison.OrdinalIgnoreCase) >= 0)
                {
                    sMethod = "AddHistoryLogEntryFilterRule";
                    sArgs = GetGenericFunctionArgs(ruleDef);
                }
                else if (action.StandardValue != null)
                {
                    sMethod = "AddHistoryLogEntryStandardValueRule";
                    sArgs = GetGenericFunctionArgs(ruleDef, action.StandardValue);
                }
                else if (action.CustomValueFunction != null)
                {
                    sMethod = "AddHistoryLogEntryCustomFunctionRule";
                    sArgs = GetGenericFunctionArgs(ruleDef, action.CustomValueFunction.Name);
                }
                else if (action.VirtualFunction != null)
                {
                    sMethod = "AddHistoryLogEntryVirtualFunctionRule";
                    // The description list is the virtual function's name followed by its
                    // configured arguments, each later quoted as its own argument.
                    List<string> descripList = new List<string>();
                    descripList.Add(action.VirtualFunction.Name);
                    if (action.VirtualFunctionArgs != null && action.VirtualFunctionArgs.Length > 0)
                    {
                        descripList.AddRange(action.VirtualFunctionArgs);
                    }
                    sArgs = GetGenericFunctionArgs(ruleDef, descripList.ToArray());
                }
                else if (action.LookupTable != null)
                {
                    sMethod = "AddHistoryLogEntryLookupTableRule";
                    sArgs = GetGenericFunctionArgs(ruleDef, action.LookupTable.Name );
                }

                return sMethod += sArgs;
            }

            /// <summary>
            /// Builds the argument list in a fixed order: rule ID, rc, assembly, instruction, part,
            /// routing code, action, target, then each description quoted. For example, rule 57
            /// with assembly and part flags set gives (57, rc, AssemblyID, -1, PartID, -1,
            /// BomHistoryActions.Hide, BomHistoryTargets.Part).
            /// </summary>
            private string GetGenericFunctionArgs(RuleDefinition ruleDef, params string[] description)
            {
                string rcID = (this.HasRoutingCode) ? PARAM_RCODE_ID : "-1";
                string assemblyID = (this.HasAssembly) ? PARAM_ASSEMBLY_ID : "-1";
                string partID = (this.HasPart) ? PARAM_PART_ID : "-1";
                string instrID = (this.HasInstruction) ? PARAM_INSTR_ID : "-1";

                StringBuilder sb = new StringBuilder();
                sb.AppendFormat("({0}, {1}, {2}, {3}, {4}, {5}, {6}, {7}", ruleDef.RuleID, VAR_RC, assemblyID,
                    instrID, partID, rcID, GetRuleAction(ruleDef), GetRuleTarget(ruleDef));

                if (description.Length > 0)
                {
                    foreach (string item in description)
                    {
                        sb.Append(", ");
                        sb.Append(SimpleRuleScriptGenerator.StringInQuotes(item));
                    }
                }

                sb.Append(")");
                return sb.ToString();
            }

            /// <summary>
            /// Maps the rule action to a generated enum member name. Actions with no mapping give
            /// NoAction.
            /// </summary>
            private static string GetRuleAction(RuleDefinition ruleDef)
            {
                string baseEnum = "BomHistoryActions";
                string action = baseEnum + ".NoAction";
                
                switch (ruleDef.ActionInformation.Action)
                {
			        case SRActions.Hide:
						action = baseEnum + ".Hide";
						break;
					case SRActions.Show:
						action = baseEnum + ".Show";
						break;
			        case SRActions.ReplaceValue:
						action = baseEnum + ".SetValue";
						break;
                    case SRActions.MultiplyValue:
                        action = baseEnum + ".Multiply";
						break;
                    case SRActions.AddToValue:
                        action = baseEnum + ".Add";
						break;
                    case SRActions.SuffixValue:
                        action = baseEnum + ".Suffix";
						break;
                    case SRActions.PrefixValue:
                        action = baseEnum + ".Prefix";
						break;
                    case SRActions.SubtractFromValue:
                        action = baseEnum + ".Subtract";
						break;
                    case SRActions.DivideValue:
                        action = baseEnum + ".Divide";
						break;
                }

                return action;
            }

            /// <summary>
            /// Maps the BOM rule category to a generated target enum member. Instruction exclusion
            /// and instruction value share Instruction, and unmapped categories give NoTarget.
            /// </summary>
            private static string GetRuleTarget(RuleDefinition ruleDef)
            {
                string baseEnum = "BomHistoryTargets";
                string target = baseEnum + ".NoTarget";

                switch (BOMHelperFunctions.GetBOMRuleCategory(ruleDef.RuleType))
                {
			        case BOMRuleCategories.AssemblyExclusion:
						target = baseEnum + ".Assembly";
						break;
			        case BOMRuleCategories.AssemblyInstructionExclusion:
			        case BOMRuleCategories.AssemblyInstructionValue:
                        target = baseEnum + ".Instruction";
						break;
			        case BOMRuleCategories.PartExclusion:
			        case BOMRuleCategories.PartValue:
                        target = baseEnum + ".Part";
						break;
                    case BOMRuleCategories.PartInstructionExclusion:
                    case BOMRuleCategories.PartInstructionValue:
                        target = baseEnum + ".PartInstruction";
						break;
                    case BOMRuleCategories.RoutingCodeExclusion:
                        target = baseEnum + ".RoutingCode";
						break;
                    case BOMRuleCategories.PartIDValue:
                        target = baseEnum + ".PartCode";
						break;
                    case BOMRuleCategories.PartWarehouseLocationValue:
                        target = baseEnum + ".WarehouseLocation";
						break;
                }

                return target;
            }
        }
        #endregion
    }
}
