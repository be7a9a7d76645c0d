/*
 * Builds Visual Basic style script text for four rule kinds: grille app question setting, grille
 * app defaulting, grille app and pattern filtering, and window transform. Each public generator
 * loads one rule type through _dataAccess and preprocesses it. It writes an override header into
 * sbSubroutine and lets a recursive walker write the body into functionScript, collecting nested
 * groups into a name-to-builder dictionary. Each collected group is then wrapped in its own
 * private routine. Indentation lives in the shared m_sIndent field, so IncreaseIndent and
 * DecreaseIndent calls must stay paired across all of these methods.
 */
using System;
using System.Collections.Generic;
using System.Text;
using WeltaRiaEditor;
using WeltaRiaEditor.Data;
using ZALDETIA.Versioning;

namespace WeltaRiaEditor.PKScriptGenerator
{
    /// <summary>
    /// Class that provides the main script generation capabilities for the new question setting and window transform rules.
    /// </summary>
    internal partial class SimpleRuleScriptGenerator
    {
        #region Grille App Setting

        /// <summary>
        /// Returns the script components for the question-setting override. The outcome depends on
        /// the standard version and the rule count. If the version is below the threshold and rules
        /// exist, an ApplicationException is thrown. If the version is below the threshold and
        /// there are no rules, an empty list is returned. If the version meets the threshold and
        /// there are no rules, an empty list is also returned. Otherwise the list holds the
        /// variable container scripts, the main override function and one private function per
        /// nested rule group.
        /// </summary>
        public List<ScriptComponent> GenerateGrilleAppSettingScript(Version oStandardPKVersion)
        {
            // The capacity of 4 is only a starting size; the list grows to hold the containers,
            // the main routine and every private routine.
            List<ScriptComponent> components = new List<ScriptComponent>(4);
            // The custom condition, action and calculation fields are assigned after this call, so
            // the values set below are the ones in force for this run.
            Clear("GAS");

            // Set up the condition and action variable containers
            m_CustomConditionContainer = m_WindowVariables;
            // These strings are written into the generated script as constructor expressions,
            // built around the parameter name in PARAM_GA.
            m_sCustomConditionParams = "new CustomGrilleAppQuestionSettingConditionParam(" + PARAM_GA + ")";
            m_sCustomActionParams = "new CustomGrilleAppQuestionSettingActionParam(" + PARAM_GA + ")";
            m_CustomCalculationContainer = m_WindowVariables;

            // Get all the question setting rule definitions, including all the conditions and actions
            RuleDefinitionList rules = _dataAccess.GetFullRules(SimpleRuleTypes.GrilleAppQASetting);

            // Preprocessing changes the list in place, so the Count checks below see the list only
            // after disabled items and empty groups have been removed.
            PreprocessRules(rules);

            // Question setting rules were added in PK version 3.5.1017.4.  We should not generate
            // the function if the standard PK is it any earlier.  Normally, we don't
            // bother to check PK version when adding new rule types, because the Get*Rules BR method
            // will generate an exception.  But this is important to check, because we will never
            // call the Get*Rules BR method for these, so we cannot rely on it to throw the exception for us.
            if (ApplicationVersioning.VersionGreaterThanOrEqualTo(oStandardPKVersion, ApplicationVersioning.CreateVersionFromText("3.5.1017.4")))
            {
                StringBuilder sbSubroutine = new StringBuilder();
                StringBuilder functionScript = new StringBuilder();
                string methodName;
                StringBuilder sbCallArguments = new StringBuilder();
                StringBuilder sbParameters = new StringBuilder();
                StringBuilder sbVariableDims = new StringBuilder();
                Dictionary<string, StringBuilder> functions = new Dictionary<string, StringBuilder>();
                List<ScriptComponent> subroutines = new List<ScriptComponent>();
                // The call arguments and parameter declaration both start with the single grille
                // app parameter. Both are passed to SetupVariables and later used for the private
                // routine signatures and for replacing GROUP_FUNC_PARAM_VALUES.
                sbCallArguments.Append(PARAM_GA);
                sbParameters.Append(PARAM_GA + " As WeltaRia.AGrilleApp");
                methodName = "GrilleAppQuestionSetting";
                // The main routine is a Function returning rc, which starts as the base class
                // result. Each generated rule block and private function can then work with rc.
                sbSubroutine.AppendLine(m_sIndent + "Public Overrides Function " + methodName + "(ByVal " + PARAM_GA + " As WeltaRia.AGrilleApp) As Boolean");
                sbSubroutine.AppendLine(m_sIndent + "    Dim rc As Boolean = MyBase." + methodName + "(" + PARAM_GA + ")");
                // When the version is supported but no rules remain, the header text already
                // written to sbSubroutine is discarded and no override is emitted. The other three
                // generators emit an empty override instead.
                if (rules.Count == 0)
                {
                    components.Clear();
                    return components;
                }

                // This raises the indent so body lines sit inside the function. It is matched by
                // the DecreaseIndent before "End Function" is appended.
                IncreaseIndent();
                // The generated guard returns the base result unchanged when the parameter is
                // Nothing, so the rule body never runs on a null grille app.
                sbSubroutine.AppendLine(m_sIndent + "If " + PARAM_GA + " Is Nothing Then Return rc");
                SetWindowWrapFromGApp(sbSubroutine, false, oStandardPKVersion);
                // This writes the rule body into functionScript and adds one dictionary entry per
                // nested rule group. Nested group calls are written with the
                // GROUP_FUNC_PARAM_VALUES placeholder, which is replaced further down.
                GenerateRuleListFilterScript(functionScript, rules, methodName, functions, oStandardPKVersion);
                // This runs after the body is generated. It receives the builders that later
                // supply the call arguments, the private routine parameters and the variable
                // declarations used in the shared header.
                SetupVariables(sbSubroutine, sbCallArguments, sbParameters, sbVariableDims);

                // The four container scripts are always added; the window group container is added
                // only when its Used flag is set.
                components.Add(m_WindowVariables.ToScript());
                components.Add(m_GAVariables.ToScript());
                components.Add(m_WrapVariables.ToScript());
                components.Add(m_WindowSetVariables.ToScript());
                if (m_WindowGroupVariables.Used)
                {
                    components.Add(m_WindowGroupVariables.ToScript());
                }

                AppendReturnValueForQASettingRules(functionScript, rules);

                // The closing lines go into functionScript rather than sbSubroutine, because the
                // two builders are joined only when the placeholder is replaced.
                functionScript.AppendLine(m_sIndent + "Return rc");
                DecreaseIndent();

                // Close function
                functionScript.AppendLine(m_sIndent + "End Function");
                // This is called after the main routine is complete and before the private routine
                // header is built.
                Clear();

                // The header is built once and copied into every private function. It declares
                // tmpCondition and oWindow, and takes oWindow from the parameter's window. For
                // versions at or above "1019.1.0.0" it also declares HistoryEnabled. It then
                // declares rc and the collected variable declarations.
                StringBuilder sbFunctionHeader = new StringBuilder();
                IncreaseIndent();
                sbFunctionHeader.AppendLine(m_sIndent + "Dim tmpCondition As Boolean");
                sbFunctionHeader.AppendLine(m_sIndent + "Dim oWindow As AWindow = Nothing");
                sbFunctionHeader.AppendLine(m_sIndent + "oWindow = " + PARAM_GA + ".window");
                if (ApplicationVersioning.VersionGreaterThanOrEqualTo(oStandardPKVersion, ApplicationVersioning.CreateVersionFromText("1019.1.0.0")))
                {
                    sbFunctionHeader.AppendLine(m_sIndent + "Dim HistoryEnabled As Boolean = Me.ParadigmPlusAppConfig.CanViewQAScriptHistory AndAlso Me.DebugMode");
                }
                sbFunctionHeader.AppendLine(m_sIndent + "Dim rc As Boolean");
                sbFunctionHeader.AppendLine(sbVariableDims.ToString());
                DecreaseIndent();

                // Each collected group becomes a Private Function with the same parameters as the
                // main routine and returns its own rc. Nested calls inside these bodies still hold
                // the placeholder at this point.
                foreach (KeyValuePair<string, StringBuilder> kvp in functions)
                {
                    StringBuilder sb = new StringBuilder();
                    sb.Append(m_sIndent + "Private Function " + kvp.Key + "(");
                    sb.AppendLine(sbParameters.ToString() + ") As Boolean");
                    IncreaseIndent();
                    sb.AppendLine(sbFunctionHeader.ToString());

                    sb.AppendLine(kvp.Value.ToString());
                    sb.AppendLine(m_sIndent + "Return rc");
                    DecreaseIndent();
                    sb.AppendLine(m_sIndent + "End Function");

                    subroutines.Add(new ScriptComponent(ScriptComponentTypes.Subroutine, sb.ToString()));
                }

                // StringBuilder.Replace changes functionScript in place; the result is then
                // appended after the header lines in sbSubroutine.
                string scriptSubroutine = sbSubroutine.Append(functionScript.Replace(GROUP_FUNC_PARAM_VALUES, sbCallArguments.ToString())).ToString();

                components.Add(new ScriptComponent(ScriptComponentTypes.Subroutine, scriptSubroutine));

                if (subroutines.Count > 0)
                {
                    foreach (ScriptComponent curr in subroutines)
                    {
                        // The placeholder is replaced only after each private routine is
                        // assembled, because calls to deeper groups inside a group body were
                        // written with it.
                        curr.Script = curr.Script.Replace(GROUP_FUNC_PARAM_VALUES, sbCallArguments.ToString());
                    }
                    components.AddRange(subroutines);
                }
            }
            else if (rules.Count > 0)
            {
                // If standard PK version is before the one that supports QA setting rules, but the solution has QA setting rules,
                // we are in trouble and should let the user know not to proceed with the generation as there will be unexpected results.
                throw new ApplicationException("Question setting rules cannot be generated for standard PK before PK version 1017.4. Please update your standard PK to this version or later, or remove the question setting rules.");
            }
            // This point is reached with an empty list only when the version is below the
            // threshold and there are no rules.
            return components;
        }

        #endregion

        #region Grille App Defaulting

        /// <summary>
        /// Builds the grille app defaulting override as a Sub, with no version gate. When no rules
        /// remain it still emits the container scripts and an override that only calls MyBase.
        /// Otherwise it follows the same body, header and private routine steps as the
        /// question-setting generator, using the defaulting walker and Sub routines without rc.
        /// </summary>
        public List<ScriptComponent> GenerateGrilleAppDefaultScript(Version oStandardPKVersion)
        {
            List<ScriptComponent> components = new List<ScriptComponent>(4);
            Clear("GAD");

            // Get all the grille app default rule definitions, including all the conditions and actions
            RuleDefinitionList rules = _dataAccess.GetFullRules(SimpleRuleTypes.GrilleAppQADefault);

            PreprocessRules(rules);

            StringBuilder sbSubroutine = new StringBuilder();
            StringBuilder functionScript = new StringBuilder();
            string methodName;
            StringBuilder sbCallArguments = new StringBuilder();
            StringBuilder sbParameters = new StringBuilder();
            StringBuilder sbVariableDims = new StringBuilder();
            Dictionary<string, StringBuilder> functions = new Dictionary<string, StringBuilder>();
            List<ScriptComponent> subroutines = new List<ScriptComponent>();

            sbCallArguments.Append(PARAM_GA);
            sbParameters.Append(PARAM_GA + " As WeltaRia.AGrilleApp");
            methodName = "GrilleAppDefaulting";
            // The caching attribute line goes directly before the override and before every
            // private Sub emitted below.
            sbSubroutine.AppendLine(m_sIndent + "<WeltaRia.JitInPKCachingAttribute()> _");
            sbSubroutine.AppendLine(m_sIndent + "Public Overrides Sub " + methodName + "(ByVal " + PARAM_GA + " As WeltaRia.AGrilleApp)");
            sbSubroutine.AppendLine(m_sIndent + "    MyBase." + methodName + "(" + PARAM_GA + ")");

            if (rules.Count == 0)
            {
                // "End Sub" is added at the current, unraised indent because the body indent was
                // never increased on this path.
                sbSubroutine.AppendLine(m_sIndent + "End Sub");
                components.Add(m_WindowVariables.ToScript());
                components.Add(m_GAVariables.ToScript());
                components.Add(m_WrapVariables.ToScript());
                components.Add(m_WindowSetVariables.ToScript());
                if (m_WindowGroupVariables.Used)
                {
                    components.Add(m_WindowGroupVariables.ToScript());
                }
                components.Add(new ScriptComponent(ScriptComponentTypes.Subroutine, sbSubroutine.ToString()));
                return components;
            }

            // The matching DecreaseIndent happens before "End Sub" is appended to functionScript.
            IncreaseIndent();
            sbSubroutine.AppendLine(m_sIndent + "If " + PARAM_GA + " Is Nothing Then Exit Sub");
            SetWindowWrapFromGApp(sbSubroutine, false, oStandardPKVersion);

            GenerateRuleListDefaultScript(functionScript, rules, methodName, functions, oStandardPKVersion);
            SetupVariables(sbSubroutine, sbCallArguments, sbParameters, sbVariableDims);

            components.Add(m_WindowVariables.ToScript());
            components.Add(m_GAVariables.ToScript());
            components.Add(m_WrapVariables.ToScript());
            components.Add(m_WindowSetVariables.ToScript());
            if (m_WindowGroupVariables.Used)
            {
                components.Add(m_WindowGroupVariables.ToScript());
            }

            DecreaseIndent();
            // The closing line goes into functionScript, which is appended to sbSubroutine only
            // after the placeholder replacement.
            functionScript.AppendLine(m_sIndent + "End Sub");
            Clear();

            // This header matches the one in the question-setting routine but has no rc
            // declaration, since these routines are Subs. oWindow is still read from the
            // parameter's window.
            StringBuilder sbFunctionHeader = new StringBuilder();
            IncreaseIndent();
            sbFunctionHeader.AppendLine(m_sIndent + "Dim tmpCondition As Boolean");
            sbFunctionHeader.AppendLine(m_sIndent + "Dim oWindow As AWindow = Nothing");
            sbFunctionHeader.AppendLine(m_sIndent + "oWindow = " + PARAM_GA + ".window");
            if (ApplicationVersioning.VersionGreaterThanOrEqualTo(oStandardPKVersion, ApplicationVersioning.CreateVersionFromText("1019.1.0.0")))
            {
                sbFunctionHeader.AppendLine(m_sIndent + "Dim HistoryEnabled As Boolean = Me.ParadigmPlusAppConfig.CanViewQAScriptHistory AndAlso Me.DebugMode");
            }
            sbFunctionHeader.AppendLine(sbVariableDims.ToString());
            DecreaseIndent();

            foreach (KeyValuePair<string, StringBuilder> kvp in functions)
            {
                StringBuilder sb = new StringBuilder();
                sb.AppendLine(m_sIndent + "<WeltaRia.JitInPKCachingAttribute()> _");
                sb.Append(m_sIndent + "Private Sub " + kvp.Key + "(");
                sb.AppendLine(sbParameters.ToString() + ")");
                IncreaseIndent();
                sb.AppendLine(sbFunctionHeader.ToString());
                sb.AppendLine(kvp.Value.ToString());
                DecreaseIndent();
                sb.AppendLine(m_sIndent + "End Sub");
                subroutines.Add(new ScriptComponent(ScriptComponentTypes.Subroutine, sb.ToString()));
            }

            // Placeholders in the main body are replaced with the single grille app parameter
            // before the two builders are joined.
            string scriptSubroutine = sbSubroutine.Append(functionScript.Replace(GROUP_FUNC_PARAM_VALUES, sbCallArguments.ToString())).ToString();
            components.Add(new ScriptComponent(ScriptComponentTypes.Subroutine, scriptSubroutine));

            if (subroutines.Count > 0)
            {
                foreach (ScriptComponent curr in subroutines)
                {
                    curr.Script = curr.Script.Replace(GROUP_FUNC_PARAM_VALUES, sbCallArguments.ToString());
                }
                components.AddRange(subroutines);
            }

            return components;
        }

        /// <summary>
        /// Walks a rule list and writes defaulting code. Consecutive rules judged equal by
        /// SameCondition against the previous rule share one "If tmpCondition Then" block. Take
        /// rules A, B and C, where A opens a block, B matches A and C does not. The output is:
        /// condition A, If, actions A and B, End If, condition C, If, action C, End If. Rules with
        /// sub-rules get a call line and their own private routine body.
        /// </summary>
        private void GenerateRuleListDefaultScript(
            StringBuilder functionScript, 
            RuleDefinitionList ruleList, 
            string methodName, 
            Dictionary<string, StringBuilder> functions, 
            Version oStandardPKVersion)
        {
            RuleDefinition prevRuleDef = null;

            foreach (RuleDefinition ruleDef in ruleList)
            {
                // A new condition closes the block left open by the previous rule. No block is
                // closed for the first rule, because prevRuleDef is still null.
                if (!ruleDef.SameCondition(prevRuleDef))
                {
                    if (prevRuleDef != null)
                    {
                        DecreaseIndent();
                        functionScript.AppendLine(m_sIndent + "End If");
                    }
                    functionScript.Append(GenerateCondition(ruleDef, oStandardPKVersion));
                    functionScript.AppendLine(m_sIndent + "If tmpCondition Then");
                    IncreaseIndent();
                }
                if (ruleDef.HasActionForScripting)
                {
                    GenerateDefaultAction(functionScript, ruleDef, oStandardPKVersion);
                }
                prevRuleDef = ruleDef;
                // For a group, a call with the placeholder is written into the current body, and a
                // new builder is registered under the generated name. The group's rules are then
                // walked into that builder. Groups nested at any depth land in the same flat
                // dictionary, so each becomes a separate private routine. Dictionary.Add throws if
                // GetSubroutineName returns a name that is already present.
                if (ruleDef.SubRules.Count > 0)
                {
                    StringBuilder sbSubFunc = new StringBuilder();
                    string subFuncName = GetSubroutineName(methodName, ruleDef);

                    functionScript.Append(GetSubroutineCallComment(ruleDef, false));
                    functionScript.AppendLine(m_sIndent + subFuncName + "(" + GROUP_FUNC_PARAM_VALUES + ")");
                    functions.Add(subFuncName, sbSubFunc);
                    string indentTemp = m_sIndent;
                    // The indent is forced to two INDENT_ONCE units, the body level inside a
                    // private routine, whatever the caller's depth. It is restored afterwards so
                    // the parent's block indentation carries on unchanged.
                    m_sIndent = INDENT_ONCE + INDENT_ONCE;
                    GenerateRuleListDefaultScript(sbSubFunc, ruleDef.SubRules, methodName, functions, oStandardPKVersion);
                    m_sIndent = indentTemp;
                }
            }
            // This closes the block opened for the last condition, leaving the indent where it was
            // when the walk began.
            if (prevRuleDef != null)
            {
                DecreaseIndent();
                functionScript.AppendLine(m_sIndent + "End If");
            }
        }
        #endregion

        #region Grille Filtering

        /// <summary>
        /// Builds the filtering override, which takes a window parameter instead of a grille app.
        /// The empty-rule and body steps match the defaulting generator. The differences are the
        /// filter walker, SetWrapGAppFromWindow and a header that assigns oWindow straight from the
        /// parameter.
        /// </summary>
        public List<ScriptComponent> GenerateGrilleAppAndPatternFilteringScript(Version oStandardPKVersion)
        {
            List<ScriptComponent> components = new List<ScriptComponent>(4);
            Clear("GAPF");

            m_CustomConditionContainer = m_WindowVariables;
            // The custom condition and action expressions are built around the window parameter
            // name here, not the grille app one.
            m_sCustomConditionParams = "new CustomGrilleFilterConditionParam(" + PARAM_WINDOW + ")";
            m_sCustomActionParams = "new CustomGrilleFilterActionParam(" + PARAM_WINDOW + ")";

            // Get all the grille app and pattern filter rule definitions, including all the conditions and actions
            RuleDefinitionList rules = _dataAccess.GetFullRules(SimpleRuleTypes.GrilleAppAndPatternFilter);

            PreprocessRules(rules);

            StringBuilder sbSubroutine = new StringBuilder();
            StringBuilder functionScript = new StringBuilder();
            string methodName;
            StringBuilder sbCallArguments = new StringBuilder();
            StringBuilder sbParameters = new StringBuilder();
            StringBuilder sbVariableDims = new StringBuilder();
            Dictionary<string, StringBuilder> functions = new Dictionary<string, StringBuilder>();
            List<ScriptComponent> subroutines = new List<ScriptComponent>();

            sbCallArguments.Append(PARAM_WINDOW);
            sbParameters.Append(PARAM_WINDOW + " As WeltaRia.AWindow");
            methodName = "GrilleAppAndPatternFiltering";
            sbSubroutine.AppendLine(m_sIndent + "<WeltaRia.JitInPKCachingAttribute()> _");
            sbSubroutine.AppendLine(m_sIndent + "Public Overrides Sub " + methodName + "(ByVal " + PARAM_WINDOW + " As WeltaRia.AWindow)");
            sbSubroutine.AppendLine(m_sIndent + "    MyBase." + methodName + "(" + PARAM_WINDOW + ")");

            if (rules.Count == 0)
            {
                sbSubroutine.AppendLine(m_sIndent + "End Sub");
                components.Add(m_WindowVariables.ToScript());
                components.Add(m_GAVariables.ToScript());
                components.Add(m_WrapVariables.ToScript());
                components.Add(m_WindowSetVariables.ToScript());
                if (m_WindowGroupVariables.Used)
                {
                    components.Add(m_WindowGroupVariables.ToScript());
                }

                components.Add(new ScriptComponent(ScriptComponentTypes.Subroutine, sbSubroutine.ToString()));
                return components;
            }

            IncreaseIndent();
            sbSubroutine.AppendLine(m_sIndent + "If " + PARAM_WINDOW + " Is Nothing Then Exit Sub");

            // This receives the same version text that gates the HistoryEnabled header line, plus
            // a list with one configuration member name.
            SetWrapGAppFromWindow(sbSubroutine, false, oStandardPKVersion, "1019.1.0.0", new List<string>() { "CanViewQAScriptHistory" });

            // This uses the same filter walker as the question-setting generator.
            GenerateRuleListFilterScript(functionScript, rules, methodName, functions, oStandardPKVersion);
            SetupVariables(sbSubroutine, sbCallArguments, sbParameters, sbVariableDims);

            components.Add(m_WindowVariables.ToScript());
            components.Add(m_GAVariables.ToScript());
            components.Add(m_WrapVariables.ToScript());
            components.Add(m_WindowSetVariables.ToScript());
            if (m_WindowGroupVariables.Used)
            {
                components.Add(m_WindowGroupVariables.ToScript());
            }

            DecreaseIndent();
            functionScript.AppendLine(m_sIndent + "End Sub");
            Clear();

            StringBuilder sbFunctionHeader = new StringBuilder();
            IncreaseIndent();
            sbFunctionHeader.AppendLine(m_sIndent + "Dim tmpCondition As Boolean");
            sbFunctionHeader.AppendLine(m_sIndent + "Dim oWindow As AWindow = Nothing");
            if (ApplicationVersioning.VersionGreaterThanOrEqualTo(oStandardPKVersion, ApplicationVersioning.CreateVersionFromText("1019.1.0.0")))
            {
                sbFunctionHeader.AppendLine(m_sIndent + "Dim HistoryEnabled As Boolean = Me.ParadigmPlusAppConfig.CanViewQAScriptHistory AndAlso Me.DebugMode");
            }
            sbFunctionHeader.AppendLine(sbVariableDims.ToString());
            // The blank line and the oWindow assignment come after all declarations, so oWindow is
            // set from the window parameter itself rather than from a grille app's window.
            sbFunctionHeader.AppendLine();
            sbFunctionHeader.AppendLine(m_sIndent + "oWindow = " + PARAM_WINDOW);
            DecreaseIndent();

            foreach (KeyValuePair<string, StringBuilder> kvp in functions)
            {
                StringBuilder sb = new StringBuilder();
                sb.AppendLine(m_sIndent + "<WeltaRia.JitInPKCachingAttribute()> _");
                sb.Append(m_sIndent + "Private Sub " + kvp.Key + "(");
                sb.AppendLine(sbParameters.ToString() + ")");
                IncreaseIndent();
                sb.AppendLine(sbFunctionHeader.ToString());

                sb.AppendLine(kvp.Value.ToString());
                DecreaseIndent();
                sb.AppendLine(m_sIndent + "End Sub");
                subroutines.Add(new ScriptComponent(ScriptComponentTypes.Subroutine, sb.ToString()));
            }

            string scriptSubroutine = sbSubroutine.Append(functionScript.Replace(GROUP_FUNC_PARAM_VALUES, sbCallArguments.ToString())).ToString();

            components.Add(new ScriptComponent(ScriptComponentTypes.Subroutine, scriptSubroutine));

            if (subroutines.Count > 0)
            {
                foreach (ScriptComponent curr in subroutines)
                {
                    curr.Script = curr.Script.Replace(GROUP_FUNC_PARAM_VALUES, sbCallArguments.ToString());
                }
                components.AddRange(subroutines);
            }

            return components;
        }
        #endregion

        #region Window Transform

        /// <summary>
        /// Builds the window transform override with a window parameter. The steps match the
        /// filtering generator, but the body comes from the transform walker, whose actions assign
        /// target properties onto oWindow.
        /// </summary>
        public List<ScriptComponent> GenerateWindowTransformScript(Version oStandardPKVersion)
        {
            List<ScriptComponent> components = new List<ScriptComponent>(4);
            Clear("WNT");

            // Get all the window transform rule definitions, including all the conditions and actions
            RuleDefinitionList rules = _dataAccess.GetFullRules(SimpleRuleTypes.WindowTransform);

            PreprocessRules(rules);

            StringBuilder sbSubroutine = new StringBuilder();
            StringBuilder functionScript = new StringBuilder();
            // Only the calculation container is set for this rule type; no custom condition or
            // action parameter strings are assigned here.
            m_CustomCalculationContainer = m_WindowVariables;
            string methodName;
            StringBuilder sbCallArguments = new StringBuilder();
            StringBuilder sbParameters = new StringBuilder();
            StringBuilder sbVariableDims = new StringBuilder();
            Dictionary<string, StringBuilder> functions = new Dictionary<string, StringBuilder>();
            List<ScriptComponent> subroutines = new List<ScriptComponent>();

            sbCallArguments.Append(PARAM_WINDOW);
            sbParameters.Append(PARAM_WINDOW + " As WeltaRia.AWindow");
            methodName = "WindowTransformRules";
            sbSubroutine.AppendLine(m_sIndent + "<WeltaRia.JitInPKCachingAttribute()> _");
            sbSubroutine.AppendLine(m_sIndent + "Public Overrides Sub " + methodName + "(ByVal " + PARAM_WINDOW + " As WeltaRia.AWindow)");
            sbSubroutine.AppendLine(m_sIndent + "    MyBase." + methodName + "(" + PARAM_WINDOW + ")");

            if (rules.Count == 0)
            {
                sbSubroutine.AppendLine(m_sIndent + "End Sub");
                components.Add(m_WindowVariables.ToScript());
                components.Add(m_GAVariables.ToScript());
                components.Add(m_WrapVariables.ToScript());
                components.Add(m_WindowSetVariables.ToScript());
                if (m_WindowGroupVariables.Used)
                {
                    components.Add(m_WindowGroupVariables.ToScript());
                }
                components.Add(new ScriptComponent(ScriptComponentTypes.Subroutine, sbSubroutine.ToString()));
                return components;
            }

            IncreaseIndent();
            sbSubroutine.AppendLine(m_sIndent + "If " + PARAM_WINDOW + " Is Nothing Then Exit Sub");
            // This uses the same version text and member list as the filtering generator.
            SetWrapGAppFromWindow(sbSubroutine, false, oStandardPKVersion, "1019.1.0.0", new List<string>() { "CanViewQAScriptHistory" });
            GenerateRuleListWindowTransformScript(functionScript, rules, methodName, functions, oStandardPKVersion);
            SetupVariables(sbSubroutine, sbCallArguments, sbParameters, sbVariableDims);

            components.Add(m_WindowVariables.ToScript());
            components.Add(m_GAVariables.ToScript());
            components.Add(m_WrapVariables.ToScript());
            components.Add(m_WindowSetVariables.ToScript());
            if (m_WindowGroupVariables.Used)
            {
                components.Add(m_WindowGroupVariables.ToScript());
            }

            DecreaseIndent();
            functionScript.AppendLine(m_sIndent + "End Sub");
            Clear();

            StringBuilder sbFunctionHeader = new StringBuilder();
            IncreaseIndent();
            sbFunctionHeader.AppendLine(m_sIndent + "Dim tmpCondition As Boolean");
            sbFunctionHeader.AppendLine(m_sIndent + "Dim oWindow As AWindow = Nothing");
            if (ApplicationVersioning.VersionGreaterThanOrEqualTo(oStandardPKVersion, ApplicationVersioning.CreateVersionFromText("1019.1.0.0")))
            {
                sbFunctionHeader.AppendLine(m_sIndent + "Dim HistoryEnabled As Boolean = Me.ParadigmPlusAppConfig.CanViewQAScriptHistory AndAlso Me.DebugMode");
            }
            sbFunctionHeader.AppendLine(sbVariableDims.ToString());
            sbFunctionHeader.AppendLine();
            sbFunctionHeader.AppendLine(m_sIndent + "oWindow = " + PARAM_WINDOW);
            DecreaseIndent();

            foreach (KeyValuePair<string, StringBuilder> kvp in functions)
            {
                StringBuilder sb = new StringBuilder();
                sb.AppendLine(m_sIndent + "<WeltaRia.JitInPKCachingAttribute()> _");
                sb.Append(m_sIndent + "Private Sub " + kvp.Key + "(");
                sb.AppendLine(sbParameters.ToString() + ")");
                IncreaseIndent();
                sb.AppendLine(sbFunctionHeader.ToString());

                sb.AppendLine(kvp.Value.ToString());
                DecreaseIndent();
                sb.AppendLine(m_sIndent + "End Sub");
                subroutines.Add(new ScriptComponent(ScriptComponentTypes.Subroutine, sb.ToString()));
            }

            string scriptSubroutine = sbSubroutine.Append(functionScript.Replace(GROUP_FUNC_PARAM_VALUES, sbCallArguments.ToString())).ToString();

            components.Add(new ScriptComponent(ScriptComponentTypes.Subroutine, scriptSubroutine));

            if (subroutines.Count > 0)
            {
                foreach (ScriptComponent curr in subroutines)
                {
                    curr.Script = curr.Script.Replace(GROUP_FUNC_PARAM_VALUES, sbCallArguments.ToString());
                }
                components.AddRange(subroutines);
            }

            return components;
        }

        /// <summary>
        /// Works the same way as the defaulting walker: shared If blocks for consecutive equal
        /// conditions, and group bodies moved into private Subs at a forced two-unit indent. The
        /// actions come from GenerateTransformAction, which takes no version argument.
        /// </summary>
        private void GenerateRuleListWindowTransformScript(
            StringBuilder functionScript, 
            RuleDefinitionList ruleList, 
            string methodName, 
            Dictionary<string, StringBuilder> functions, 
            Version oStandardPKVersion)
        {
            RuleDefinition prevRuleDef = null;

            foreach (RuleDefinition ruleDef in ruleList)
            {
                if (!ruleDef.SameCondition(prevRuleDef))
                {
                    if (prevRuleDef != null)
                    {
                        DecreaseIndent();
                        functionScript.AppendLine(m_sIndent + "End If");
                    }
                    functionScript.Append(GenerateCondition(ruleDef, oStandardPKVersion));
                    functionScript.AppendLine(m_sIndent + "If tmpCondition Then");
                    IncreaseIndent();
                }
                if (ruleDef.HasActionForScripting)
                {
                    GenerateTransformAction(functionScript, ruleDef);
                }
                prevRuleDef = ruleDef;
                if (ruleDef.SubRules.Count > 0)
                {
                    StringBuilder sbSubFunc = new StringBuilder();
                    string subFuncName = GetSubroutineName(methodName, ruleDef);

                    functionScript.Append(GetSubroutineCallComment(ruleDef, false));
                    functionScript.AppendLine(m_sIndent + subFuncName + "(" + GROUP_FUNC_PARAM_VALUES + ")");
                    // Dictionary.Add throws if this group name was already registered by an
                    // earlier group.
                    functions.Add(subFuncName, sbSubFunc);
                    string indentTemp = m_sIndent;
                    m_sIndent = INDENT_ONCE + INDENT_ONCE;
                    GenerateRuleListWindowTransformScript(sbSubFunc, ruleDef.SubRules, methodName, functions, oStandardPKVersion);
                    m_sIndent = indentTemp;
                }
            }
            if (prevRuleDef != null)
            {
                DecreaseIndent();
                functionScript.AppendLine(m_sIndent + "End If");
            }
        }

        /// <summary>
        /// Writes the rule description comment and then one assignment per target that is set.
        /// NotSpecified, NotSet and negative numbers each mean "leave unchanged". For example, a
        /// rule with only TargetShape set and TargetSeries 12 yields two lines. One sets
        /// oWindow.Shape to the WindowTypes member named by ToString, and the other is
        /// oWindow.SeriesID = 12.
        /// </summary>
        private void GenerateTransformAction(StringBuilder sb, RuleDefinition ruleDef)
        {
            sb.AppendLine(GetDescriptionAsMultiLineCommment(ruleDef));
            if (ruleDef.ActionInformation.TargetProductType != ProductTypes.NotSpecified)
            {
                // The enum member name from ToString is written after the script-side type name,
                // so the generated text relies on those member names matching in the script.
                sb.AppendLine(m_sIndent + "oWindow.ProductType = ProductTypes." + ruleDef.ActionInformation.TargetProductType.ToString());
            }
            if (ruleDef.ActionInformation.TargetShape != WindowTypes.NotSet)
            {
                sb.AppendLine(m_sIndent + "oWindow.Shape = WindowTypes." + ruleDef.ActionInformation.TargetShape.ToString());
            }
            if (ruleDef.ActionInformation.TargetBaseProductType != ProductTypes.NotSpecified)
            {
                sb.AppendLine(m_sIndent + "oWindow.BaseProductType = ProductTypes." + ruleDef.ActionInformation.TargetBaseProductType.ToString());
            }
            // A negative value counts as unset; zero and above are written out through ToString
            // after "ProductConfigurations.".
            if (ruleDef.ActionInformation.TargetProductConfiguration >= 0)
            {
                sb.AppendLine(m_sIndent + "oWindow.ProductConfiguration = ProductConfigurations." + ruleDef.ActionInformation.TargetProductConfiguration.ToString());
            }
            if (ruleDef.ActionInformation.TargetSeries >= 0)
            {
                sb.AppendLine(m_sIndent + "oWindow.SeriesID = " + ruleDef.ActionInformation.TargetSeries.ToString());
            }
        }
        #endregion

        #region Common Private Methods

        /// <summary>
        /// Adds one INDENT_ONCE unit to the shared indent used by every generator line that starts
        /// with m_sIndent.
        /// </summary>
        protected void IncreaseIndent()
        {
            m_sIndent += INDENT_ONCE;
        }

        /// <summary>
        /// Removes one INDENT_ONCE unit from the end of the indent. When the indent is shorter than
        /// one unit it is left as it is, so extra calls never throw. If INDENT_ONCE were four
        /// characters, an eight-character indent would drop to four, and an empty indent would stay
        /// empty.
        /// </summary>
        protected void DecreaseIndent()
        {
            int iLength = m_sIndent.Length - INDENT_ONCE.Length;
            if (iLength >= 0)
            {
                m_sIndent = m_sIndent.Remove(iLength);
            }
        }

        /// <summary>
        /// Cleans a rule list in place before generation. Disabled items are removed first, then
        /// empty groups, so RemoveEmptyGroups sees the list with disabled items gone. Unconditional
        /// groups are then flattened. Large groups are subdivided only when the line target is at
        /// least 1, so a target of zero or less turns subdivision off.
        /// </summary>
        protected void PreprocessRules(RuleDefinitionList rules)
        {
            rules.RemoveDisabledItems();
            rules.RemoveEmptyGroups();
            FlattenUnconditionalGroups(rules);
            if (Options.TargetLinesPerGeneratedSubroutine >= 1)
            {
                SubdivideLargeRuleGroups(rules, null);
            }
        }

        /// <summary>
        /// Preprocesses several lists and adds up their estimated script lines after cleanup. It
        /// then drops lists that ended up empty. If more than one list remains, the target is
        /// positive and the total exceeds it, each list is collapsed into one group rule. For
        /// example, with a target of 200 and lists estimated at 150 and 120, the total of 270
        /// triggers collapsing. A single remaining list is never collapsed.
        /// </summary>
        protected void PreprocessRules(List<RuleDefinitionList> ruleLists)
        {
            int totalEstimatedScriptLines = 0;
            foreach (RuleDefinitionList currList in ruleLists)
            {
                PreprocessRules(currList);
                foreach (RuleDefinition ruleDef in currList)
                {
                    totalEstimatedScriptLines += ruleDef.EstimateLinesOfScript();
                }
            }

            // Empty lists are removed before the count check, so lists emptied by preprocessing do
            // not count towards the "more than one list" condition.
            ruleLists.RemoveAll(delegate (RuleDefinitionList x) { return x.Count == 0; });

            if (ruleLists.Count > 1 && Options.TargetLinesPerGeneratedSubroutine>0 && totalEstimatedScriptLines > Options.TargetLinesPerGeneratedSubroutine)
            {
                // Now that we have multiple rule lists, we need to join them all together
                // into a single rule list. Since we already know that the whole thing
                // exceeds one subroutine in size, we can make each top-level group its
                // own subroutine without further recursion down into each rule list. This
                // will save lines, since we save the code required for the top-level, and
                // we also still end up with all the top-level rule lists in only one method.
                foreach (RuleDefinitionList ruleList in ruleLists)
                {
                    // The group is built from the list's current rules before the list is cleared;
                    // the list is then left holding only that one group.
                    RuleDefinition grandRule = CreateGroupForRules(ruleList, null);
                    ruleList.Clear();
                    ruleList.Add(grandRule);
                }
            }
        }
        #endregion
    }
}
