/*
 * Turns stored entry-door rules into script source for two overridden window methods: one
 * reassigns the entry-door group ID and one returns a Boolean about where the glass image is
 * drawn. Each public method loads rules of one type and emits conditional rule code into a bottom
 * buffer. Only then does it write variable declarations into a top buffer, because the parameter
 * list and declarations depend on the Used flags read after generation. Sub-rules become separate
 * private routines collected by name in a shared dictionary. The base class's variable groups
 * supply the helper class scripts and the shared indentation in m_sIndent.
 */
using System;
using System.Collections.Generic;
using System.Text;
using WeltaRiaEditor.Data;
using WeltaRiaEditor;
using ZALDETIA.BusinessLogic;

namespace WeltaRiaEditor.PKScriptGenerator
{
    /// <summary>
    /// Adds entry-door output on top of SimpleRuleScriptGenerator, reusing its indentation state,
    /// variable groups, condition generation and naming helpers.
    /// </summary>
    internal class EntryDoorScriptGenerator : SimpleRuleScriptGenerator
    {
        public EntryDoorScriptGenerator(GenerateScriptOptions options, IEditorDataAccess dataAccess)
            : base(options, dataAccess)
        {
        }

        /// <summary>
        /// Returns an empty list when there are no SwitchEntryDoorGroup rules. Otherwise it returns
        /// the variable class scripts, then the override Sub, then one private Sub per sub-rule.
        /// </summary>
        public List<ScriptComponent> GenerateSwitchEntryDoorGroupScript(Version oStandardPKVersion)
        {
            List<ScriptComponent> sc = new List<ScriptComponent>(4);

            // Resets the generator's shared state before any rule is processed, so variable groups
            // and indentation from an earlier call don't leak in.
            Clear("EDSGroup");

            RuleDefinitionList ruleList = _dataAccess.GetFullRules(SimpleRuleTypes.SwitchEntryDoorGroup);
            PreprocessRules(ruleList);

            // sbTop holds the header and declarations, and sbBottom holds the rule code; they are
            // joined at the end so declarations written later still come first.
            StringBuilder sbTop = new StringBuilder();
            StringBuilder sbBottom = new StringBuilder();

            //Name of the overridden method
            string groupMethodName;

            StringBuilder groupFuncParams = new StringBuilder();
            StringBuilder groupFuncParamDefs = new StringBuilder();
            StringBuilder groupFunctionVariableDefs = new StringBuilder();
            Dictionary<string, StringBuilder> functions = new Dictionary<string, StringBuilder>();

            List<ScriptComponent> groupSubroutines = new List<ScriptComponent>();

            // groupFuncParams (call arguments) and groupFuncParamDefs (parameter definitions) grow
            // together in SetupVariablesForEntryDoor, so arguments and parameters stay aligned by
            // position.
            groupFuncParams.Append(PARAM_WINDOW);
            groupFuncParamDefs.Append("SourceWindow As WeltaRia.AWindow");

            groupMethodName = "SetEntryDoorGroupID";
            sbTop.AppendLine(m_sIndent + "Public Overrides Sub " +
                groupMethodName + "(ByVal SourceWindow As WeltaRia.AWindow)");

            sbTop.AppendLine(m_sIndent + "    MyBase." + groupMethodName +
                    "(SourceWindow)");

            // The indent has not been raised yet at this point, so returning here leaves the
            // indentation balanced.
            if (ruleList.Count == 0)
            {
                sc.Clear();
                return sc;
            }

            // Everything from here to the matching DecreaseIndent is the body of the override.
            IncreaseIndent();

            sbTop.AppendLine(m_sIndent + "If SourceWindow Is Nothing Then Exit Sub");
            SetWrapGAppFromWindow(sbTop, false, oStandardPKVersion, string.Empty, null);

            // Runs before SetupVariablesForEntryDoor so that the Used flags it checks reflect the
            // conditions and actions generated for these rules.
            GenerateRuleListEntryDoorScript(sbBottom, ruleList,
                groupMethodName, functions, oStandardPKVersion);

            SetupVariablesForEntryDoor(sbTop, groupFuncParams,
                groupFuncParamDefs, groupFunctionVariableDefs);

            // The window, GA and wrap class scripts are always emitted; the other three are added
            // only when Used.
            sc.Add(m_WindowVariables.ToScript());
            sc.Add(m_GAVariables.ToScript());
            sc.Add(m_WrapVariables.ToScript());
            if (m_WindowSetVariables.Used)
                sc.Add(m_WindowSetVariables.ToScript());
            if (m_WindowGroupVariables.Used)
                sc.Add(m_WindowGroupVariables.ToScript());
            if (m_MullVariables.Used)
                sc.Add(m_MullVariables.ToScript());

            DecreaseIndent();
            sbBottom.AppendLine(m_sIndent + "End Sub");

            // From here on the code assembles the private routines, starting with the local
            // declarations block that is copied into each of them.
            Clear();
            StringBuilder sb = new StringBuilder();

            IncreaseIndent();
            sb.AppendLine(m_sIndent + "Dim tmpCondition As Boolean");
            sb.AppendLine(groupFunctionVariableDefs.ToString());
            DecreaseIndent();

            //Generate Group overrides sub-routines
            StringBuilder subRuleScript;

            // Every method name registered during rule generation, including names from nested
            // sub-rules, becomes its own flat private routine here.
            foreach (KeyValuePair<string, StringBuilder> key in functions)
            {
                subRuleScript = new StringBuilder();

                // Each routine takes the same parameters as the argument list written at its call
                // site, for example "SourceWindow As WeltaRia.AWindow, gaProps As …" when only GA
                // properties are used.
                subRuleScript.Append(m_sIndent + "Private Sub " + key.Key + "(");
                subRuleScript.AppendLine(groupFuncParamDefs.ToString() + ")");

                IncreaseIndent();
                subRuleScript.AppendLine(sb.ToString());
                subRuleScript.AppendLine(key.Value.ToString());
                DecreaseIndent();

                subRuleScript.AppendLine(m_sIndent + "End Sub");

                groupSubroutines.Add(new ScriptComponent(
                    ScriptComponentTypes.Subroutine, subRuleScript.ToString()));
            }

            //Generate script for the overridden method
            string groupScript = sbTop.Append(sbBottom.Replace(GROUP_FUNC_PARAM_VALUES,
                groupFuncParams.ToString())).ToString();

            // The override is added before the private routines, so it follows the variable class
            // scripts in the returned list.
            sc.Add(new ScriptComponent(
                ScriptComponentTypes.Subroutine, groupScript));

            if (groupSubroutines.Count > 0)
            {
                foreach (ScriptComponent scriptObject in groupSubroutines)
                {
                    // The private routines can themselves contain calls to deeper sub-rule
                    // routines, so their text gets the same replacement of GROUP_FUNC_PARAM_VALUES
                    // with the final argument list.
                    scriptObject.Script = scriptObject.Script.Replace(
                        GROUP_FUNC_PARAM_VALUES, groupFuncParams.ToString());
                }
                sc.AddRange(groupSubroutines);
            }

            return sc;
        }

        /// <summary>
        /// Follows the same steps as GenerateSwitchEntryDoorGroupScript, but emits Functions
        /// returning Boolean. The override starts from the base result in rc, rules may set rc, and
        /// rc is returned.
        /// </summary>
        public List<ScriptComponent> GenerateGlassImageLocationScript(Version oStandardPKVersion)
        {
            List<ScriptComponent> sc = new List<ScriptComponent>(4);

            Clear("EDSGlass");

            RuleDefinitionList ruleList = _dataAccess.GetFullRules(SimpleRuleTypes.GlassImageLocation);
            PreprocessRules(ruleList);

            StringBuilder sbTop = new StringBuilder();
            StringBuilder sbBottom = new StringBuilder();

            //Name of the overridden method
            string groupMethodName;

            StringBuilder groupFuncParams = new StringBuilder();
            StringBuilder groupFuncParamDefs = new StringBuilder();
            StringBuilder groupFunctionVariableDefs = new StringBuilder();
            Dictionary<string, StringBuilder> functions = new Dictionary<string, StringBuilder>();

            List<ScriptComponent> groupSubroutines = new List<ScriptComponent>();

            groupFuncParams.Append(PARAM_WINDOW);
            groupFuncParamDefs.Append("SourceWindow As WeltaRia.AWindow");

            groupMethodName = "DrawGlassImageBehindSlab";
            sbTop.AppendLine(m_sIndent + "Public Overrides Function " +
                groupMethodName + "(ByVal SourceWindow As WeltaRia.AWindow) As Boolean");

            // rc holds the base class result, so rc is what the override returns when no rule
            // action changes it.
            sbTop.AppendLine(m_sIndent + "    Dim rc As Boolean = MyBase." +
                groupMethodName + "(SourceWindow)");

            if (ruleList.Count == 0)
            {
                sc.Clear();
                return sc;
            }

            IncreaseIndent();

            // A missing window returns the base result unchanged.
            sbTop.AppendLine(m_sIndent + "If SourceWindow Is Nothing Then Return rc");
            SetWrapGAppFromWindow(sbTop, false, oStandardPKVersion, string.Empty, null);

            GenerateRuleListEntryDoorScript(sbBottom, ruleList,
                groupMethodName, functions, oStandardPKVersion);

            SetupVariablesForEntryDoor(sbTop, groupFuncParams,
                groupFuncParamDefs, groupFunctionVariableDefs);

            sc.Add(m_WindowVariables.ToScript());
            sc.Add(m_GAVariables.ToScript());
            sc.Add(m_WrapVariables.ToScript());
            if (m_WindowSetVariables.Used)
                sc.Add(m_WindowSetVariables.ToScript());
            if (m_WindowGroupVariables.Used)
                sc.Add(m_WindowGroupVariables.ToScript());
            if (m_MullVariables.Used)
                sc.Add(m_MullVariables.ToScript());

            // Written while still indented, so Return rc stays inside the function body before End
            // Function.
            sbBottom.AppendLine(m_sIndent + "Return rc");
            DecreaseIndent();
            sbBottom.AppendLine(m_sIndent + "End Function");
            sbBottom.Replace(GROUP_FUNC_PARAM_VALUES, groupFuncParams.ToString());

            Clear();
            StringBuilder sb = new StringBuilder();

            IncreaseIndent();
            sb.AppendLine(m_sIndent + "Dim tmpCondition As Boolean");
            // Each private function declares its own rc and returns it. The caller assigns the
            // returned value to its own rc, so the sub-function's result replaces the caller's
            // value.
            sb.AppendLine(m_sIndent + "Dim rc As Boolean");
            sb.AppendLine(groupFunctionVariableDefs.ToString());
            DecreaseIndent();

            //Generate Group overrides sub-routines
            StringBuilder subRuleScript;

            foreach (KeyValuePair<string, StringBuilder> key in functions)
            {
                subRuleScript = new StringBuilder();

                // Same signature as the call sites, plus the Boolean return type matching the "rc
                // = name(...)" call form.
                subRuleScript.Append(m_sIndent + "Private Function " + key.Key + "(");
                subRuleScript.AppendLine(groupFuncParamDefs.ToString() + ") As Boolean");

                IncreaseIndent();
                subRuleScript.AppendLine(sb.ToString());
                subRuleScript.AppendLine(key.Value.ToString());
                subRuleScript.AppendLine(m_sIndent + "Return rc");
                DecreaseIndent();

                subRuleScript.AppendLine(m_sIndent + "End Function");

                groupSubroutines.Add(new ScriptComponent(
                    ScriptComponentTypes.Subroutine, subRuleScript.ToString()));
            }

            //Generate script for the overridden method
            string groupScript = sbTop.Append(sbBottom.Replace(GROUP_FUNC_PARAM_VALUES, groupFuncParams.ToString())).ToString();

            sc.Add(new ScriptComponent(
                ScriptComponentTypes.Subroutine, groupScript));

            if (groupSubroutines.Count > 0)
            {
                foreach (ScriptComponent scriptObject in groupSubroutines)
                {
                    // Fills the argument lists of calls nested inside the private functions, as in
                    // the Sub variant.
                    scriptObject.Script = scriptObject.Script.Replace(
                        GROUP_FUNC_PARAM_VALUES, groupFuncParams.ToString());
                }
                sc.AddRange(groupSubroutines);
            }

            return sc;
        }

        /// <summary>
        /// For each Used variable group, in the fixed order GA, wrap, window, Mull, window set,
        /// window group, this declares a props object in the override and appends the matching
        /// argument and parameter. Appending both in the same branch keeps call arguments and
        /// definitions in the same order.
        /// </summary>
        private void SetupVariablesForEntryDoor(StringBuilder sbTop,
            StringBuilder groupFuncParams, StringBuilder groupFuncParamDefs,
            StringBuilder groupFunctionVariableDefs)
        {
            //Declaration of variables used
            sbTop.AppendLine();
            // The condition code emitted into the override relies on tmpCondition; private
            // routines declare their own copy.
            sbTop.AppendLine(m_sIndent + "Dim tmpCondition As Boolean");
            if (m_GAVariables.Used)
            {
                sbTop.Append(m_sIndent + "Dim gaProps As " + m_GAVariables.ClassName);
                sbTop.AppendLine(" = New " + m_GAVariables.ClassName + "(ga)");

                // Example: if GA and window are Used, arguments become PARAM_WINDOW + ", gaProps,
                // winProps" and definitions gain ", gaProps As …, winProps As …".
                groupFuncParams.Append(", gaProps");
                groupFuncParamDefs.Append(", gaProps As " + m_GAVariables.ClassName);
            }
            if (m_WrapVariables.Used)
            {
                sbTop.Append(m_sIndent + "Dim wrapProps As " + m_WrapVariables.ClassName);
                sbTop.AppendLine(" = New " + m_WrapVariables.ClassName + "(oWrap)");

                groupFuncParams.Append(", wrapProps");
                groupFuncParamDefs.Append(", wrapProps As " + m_WrapVariables.ClassName);
            }
            if (m_WindowVariables.Used)
            {
                sbTop.Append(m_sIndent + "Dim winProps As " + m_WindowVariables.ClassName);
                sbTop.AppendLine(" = New " + m_WindowVariables.ClassName + "(oWindow)");

                groupFuncParams.Append(", winProps");
                groupFuncParamDefs.Append(", winProps As " + m_WindowVariables.ClassName);
            }
            if (m_MullVariables.Used)
            {
                sbTop.Append(m_sIndent + "Dim mullProps As " + m_MullVariables.ClassName);
                sbTop.AppendLine(" = New " + m_MullVariables.ClassName + "(mull)");

                groupFuncParams.Append(", mullProps");
                groupFuncParamDefs.Append(", mullProps As " + m_MullVariables.ClassName);
            }
            if (m_WindowSetVariables.Used)
            {
                sbTop.Append(m_sIndent + "Dim wsProps As " + m_WindowSetVariables.ClassName);
                sbTop.AppendLine(" = New " + m_WindowSetVariables.ClassName + "(windowSet)");

                groupFuncParams.Append(", wsProps");
                groupFuncParamDefs.Append(", wsProps As " + m_WindowSetVariables.ClassName);
            }
            if (m_WindowGroupVariables.Used)
            {
                sbTop.Append(m_sIndent + "Dim wgProps As " + m_WindowGroupVariables.ClassName);
                sbTop.AppendLine(" = New " + m_WindowGroupVariables.ClassName + "(windowGroup)");

                groupFuncParams.Append(", wgProps");
                groupFuncParamDefs.Append(", wgProps As " + m_WindowGroupVariables.ClassName);
            }

            sbTop.AppendLine();
        }

        /// <summary>
        /// Walks the rules in order. Consecutive rules with the same condition share one "If
        /// tmpCondition Then" block, and a new block opens only when the condition differs from the
        /// previous rule's. For example, rules A, B (same condition as A) and C give: condition A,
        /// If, actions A and B, End If, condition C, If, action C, End If. Each increase of the
        /// indent on opening a block is matched by a decrease on closing it, so m_sIndent is
        /// restored on return.
        /// </summary>
        private void GenerateRuleListEntryDoorScript(StringBuilder functionScript,
            RuleDefinitionList ruleList, string methodName, Dictionary<string, StringBuilder> functions,
            Version oStandardPKVersion)
        {
            RuleDefinition prevRule = null;

            foreach (RuleDefinition rd in ruleList)
            {
                // prevRule is updated only after this comparison, so it always refers to the rule
                // just processed.
                if (!rd.SameCondition(prevRule))
                {
                    // Closes the previous block before the next condition is written; the first
                    // block has nothing to close.
                    if (prevRule != null)
                    {
                        DecreaseIndent();
                        functionScript.AppendLine(m_sIndent + "End If");
                    }

                    functionScript.Append(GenerateCondition(rd, oStandardPKVersion));
                    functionScript.AppendLine(m_sIndent + "If tmpCondition Then");
                    IncreaseIndent();
                }

                if (rd.HasActionForScripting)
                    GenerateEntryDoorActionScript(functionScript, rd);

                prevRule = rd;
                // Sub-rules are not inlined; they are emitted as a call here and generated into a
                // separate routine body.
                if (rd.SubRules.Count > 0)
                {
                    StringBuilder subRuleScript = new StringBuilder();
                    string subRuleMethodName = GetSubroutineName(methodName, rd);

                    functionScript.Append(GetSubroutineCallComment(rd, false));

                    // The glass-image variant returns Boolean, so its call assigns the result to
                    // rc; the entry-door group variant calls a Sub.
                    if (rd.RuleType == SimpleRuleTypes.GlassImageLocation)
                        functionScript.AppendLine(m_sIndent + "rc = " + subRuleMethodName + "(\u000EGROUPFUNCPARAMDEF\u000E)");
                    else
                        functionScript.AppendLine(m_sIndent + subRuleMethodName + "(\u000EGROUPFUNCPARAMDEF\u000E)");

                    // The name is registered before recursing, so nested sub-rules are added to
                    // the same flat dictionary. Dictionary.Add throws if GetSubroutineName returns
                    // a name already present.
                    functions.Add(subRuleMethodName, subRuleScript);

                    // Sub-rule bodies always start at eight spaces, whatever the current nesting
                    // depth, and the caller's indent is restored afterwards.
                    string sSavedIndent = m_sIndent;
                    m_sIndent = "        ";
                    GenerateRuleListEntryDoorScript(subRuleScript, rd.SubRules,
                        methodName, functions, oStandardPKVersion);
                    m_sIndent = sSavedIndent;
                }
            }

            // Closes the last open block; with an empty list no If was opened, so nothing is
            // written.
            if (prevRule != null)
            {
                DecreaseIndent();
                functionScript.AppendLine(m_sIndent + "End If");
            }
        }

        /// <summary>
        /// Writes the rule's description comment even when the rule has no usable action.
        /// </summary>
        private void GenerateEntryDoorActionScript(StringBuilder sb, RuleDefinition ruleDef)
        {
            sb.AppendLine(GetDescriptionAsMultiLineCommment(ruleDef));

            // Only EntryDoorRuleAction actions produce statements; other action types leave just
            // the comment.
            if (ruleDef.ActionInformation == null ||
                ruleDef.ActionInformation as EntryDoorRuleAction == null)
            {
                return;
            }

            EntryDoorRuleAction action = ruleDef.ActionInformation as EntryDoorRuleAction;

            // An action ID of -1 emits no statement.
            if (action.RuleActionID != -1)
            {
                switch (ruleDef.RuleType)
                {
                    case SimpleRuleTypes.GlassImageLocation:
                        // Only BottomGA and PickView assign rc; any other glass location leaves rc
                        // as it was.
                        if (action.GlassLocation == GlassImageLocation.BottomGA)
                            sb.AppendLine(m_sIndent + "rc = True");
                        else if (action.GlassLocation == GlassImageLocation.PickView)
                            sb.AppendLine(m_sIndent + "rc = False");
                        break;
                    // Writes the target group ID as a numeric literal assigned to the source
                    // window's EntryDoorGroupID.
                    case SimpleRuleTypes.SwitchEntryDoorGroup:
                        sb.AppendLine(m_sIndent + "SourceWindow.EntryDoorGroupID = " +
                        action.TargetEntryDoorGroupID.ToString());
                        break;
                }
            }
        }
    }
}
