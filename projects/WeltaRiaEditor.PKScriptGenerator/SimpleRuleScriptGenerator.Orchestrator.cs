/*
 * Builds VB script components for the question rules of grille apps, wrappings and windows. Each
 * public entry loads one rule type through the data access and writes an override that calls the
 * base routine, binds the related objects and runs the rule code. Each rule group's subrules go
 * into a private routine that shares one generated header. Generator state such as the indent, the
 * variable containers and the custom parameter strings is reset by Clear(suffix) at the start and
 * by Clear() once the containers are scripted, so two generations must not interleave. The
 * returned list holds the container scripts first, then the override, then one component per group
 * routine.
 */
using System;
using System.Collections.Generic;
using System.Text;
using WeltaRiaEditor.Data;
using ZALDETIA.Versioning;

namespace WeltaRiaEditor.PKScriptGenerator
{
    internal partial class SimpleRuleScriptGenerator
    {
        /// <summary>The grille app question filters (GrilleAppQAFilter), written like the window's: the override and its rule subroutines (the orchestrator, window filter entry).</summary>
        public List<ScriptComponent> GenerateGrilleAppFilterScript(Version oStandardPKVersion)
        {
            // The window object is reached through the grille app's window member, and Defaults is
            // false, so the rules go through the filter generator.
            return GenerateQuestionRuleSubScript(oStandardPKVersion, "GAF", SimpleRuleTypes.GrilleAppQAFilter, "GrilleAppQuestionFiltering", PARAM_GA, "WeltaRia.AGrilleApp",
                "CustomGrilleAppQuestionFilter", sb => SetWindowWrapFromGApp(sb, false, oStandardPKVersion), PARAM_GA + ".window", false);
        }

        /// <summary>The wrapping question filters (WrappingQAFilter): the wrap's first window stands for the unit (the orchestrator, wrapping filter entry).</summary>
        public List<ScriptComponent> GenerateWrappingFilterScript(Version oStandardPKVersion)
        {
            // The window expression is the wrap's first window, or Nothing when the wrap has none.
            // In that case oWindow in every group routine is Nothing.
            return GenerateQuestionRuleSubScript(oStandardPKVersion, "WRF", SimpleRuleTypes.WrappingQAFilter, "WrappingQuestionFiltering", PARAM_WRAP, "WeltaRia.AVSAWrapping",
                "CustomWrappingQuestionFilter", sb => SetWindowGAppFromWrap(sb, false, oStandardPKVersion), "If(" + PARAM_WRAP + ".Windows.Count > 0, " + PARAM_WRAP + ".Windows.Item(0), Nothing)", false);
        }

        /// <summary>The window question defaults (WindowQADefault), written like the grille app's (the orchestrator, window default entry).</summary>
        public List<ScriptComponent> GenerateWindowDefaultScript(Version oStandardPKVersion)
        {
            // This is the only entry that passes Defaults as true, so its rules go through
            // GenerateRuleListDefaultScript. The parameter is the window itself.
            return GenerateQuestionRuleSubScript(oStandardPKVersion, "WND", SimpleRuleTypes.WindowQADefault, "WindowQuestionDefaulting", PARAM_WINDOW, "WeltaRia.AWindow",
                "CustomWindowQuestionDefault", sb => SetWrapGAppFromWindow(sb, false, oStandardPKVersion, "1019.1.0.0", new List<string>() { "CanViewQAScriptHistory" }), PARAM_WINDOW, true);
        }

        /// <summary>
        /// One Sub override of the question rules of a type (filters, or defaults where Defaults is set):
        /// the base routine first, then the rules' conditions and actions over the variables the
        /// setup declares, each rule group's subrules in a subroutine of its own. With no rules, the
        /// override only calls the base routine.
        /// </summary>
        private List<ScriptComponent> GenerateQuestionRuleSubScript(Version oStandardPKVersion, string suffix, SimpleRuleTypes ruleType, string methodName,
            string param, string paramType, string customParamPrefix, Action<StringBuilder> setVariables, string windowOfParam, bool Defaults)
        {
            // Four is only the starting capacity. The list grows by one component per group
            // routine.
            List<ScriptComponent> components = new List<ScriptComponent>(4);
            // Resets the shared generator state before any container is filled for this rule type.
            Clear(suffix);
            m_CustomConditionContainer = m_WindowVariables;
            // These are VB constructor expressions, for example "new
            // CustomWindowQuestionDefaultConditionParam(" followed by the parameter name and ")"
            // for the window default entry.
            m_sCustomConditionParams = "new " + customParamPrefix + "ConditionParam(" + param + ")";
            m_sCustomActionParams = "new " + customParamPrefix + "ActionParam(" + param + ")";
            m_CustomCalculationContainer = m_WindowVariables;

            // Rules are preprocessed before they are counted, so the empty-rule branch below sees
            // the preprocessed list.
            RuleDefinitionList rules = _dataAccess.GetFullRules(ruleType);
            PreprocessRules(rules);

            StringBuilder sbSubroutine = new StringBuilder();
            StringBuilder functionScript = new StringBuilder();
            // The call arguments and the parameter declarations both start with the single object
            // parameter. SetupVariables extends them together, so call sites and group routine
            // signatures stay aligned.
            StringBuilder sbCallArguments = new StringBuilder(param);
            StringBuilder sbParameters = new StringBuilder(param + " As " + paramType);
            StringBuilder sbVariableDims = new StringBuilder();
            Dictionary<string, StringBuilder> functions = new Dictionary<string, StringBuilder>();

            // The trailing " _" is a VB line continuation that joins the attribute to the Sub
            // declaration.
            sbSubroutine.AppendLine(m_sIndent + "<WeltaRia.JitInPKCachingAttribute()> _");
            sbSubroutine.AppendLine(m_sIndent + "Public Overrides Sub " + methodName + "(ByVal " + param + " As " + paramType + ")");
            // The base call is written before the rule check, so an override with no rules still
            // keeps the base behaviour.
            sbSubroutine.AppendLine(m_sIndent + "    MyBase." + methodName + "(" + param + ")");
            // With no rules, neither the Nothing guard nor any rule code is written, and the
            // functions dictionary stays empty.
            if (rules.Count > 0)
            {
                IncreaseIndent();
                sbSubroutine.AppendLine(m_sIndent + "If " + param + " Is Nothing Then Exit Sub");
                // This writes into sbSubroutine while the rule code goes into functionScript.
                // Because sbSubroutine is emitted first, the variable lines come before the rules.
                setVariables(sbSubroutine);
                if (Defaults)
                    GenerateRuleListDefaultScript(functionScript, rules, methodName, functions, oStandardPKVersion);
                else
                    GenerateRuleListFilterScript(functionScript, rules, methodName, functions, oStandardPKVersion);
                // This runs after the rules are generated and still writes into sbSubroutine. Its
                // output therefore also comes before the rule code.
                SetupVariables(sbSubroutine, sbCallArguments, sbParameters, sbVariableDims);
                DecreaseIndent();
            }
            // Written after DecreaseIndent at the original indent, so it closes the override in
            // both branches.
            functionScript.AppendLine(m_sIndent + "End Sub");

            // The container scripts must be taken before Clear() below. The window group container
            // is added only when it is Used.
            components.Add(m_WindowVariables.ToScript());
            components.Add(m_GAVariables.ToScript());
            components.Add(m_WrapVariables.ToScript());
            components.Add(m_WindowSetVariables.ToScript());
            if (m_WindowGroupVariables.Used)
                components.Add(m_WindowGroupVariables.ToScript());
            // After this, only local builders and the version are read, so the header below does
            // not depend on the cleared state.
            Clear();

            StringBuilder sbFunctionHeader = new StringBuilder();
            IncreaseIndent();
            // This header is shared by every group routine, so each routine declares its own
            // tmpCondition and oWindow.
            sbFunctionHeader.AppendLine(m_sIndent + "Dim tmpCondition As Boolean");
            sbFunctionHeader.AppendLine(m_sIndent + "Dim oWindow As AWindow = " + windowOfParam);
            // HistoryEnabled is declared only from 1019.1.0.0. For example, a 1019.0.0.0 standard
            // gets no such line.
            if (ApplicationVersioning.VersionGreaterThanOrEqualTo(oStandardPKVersion, ApplicationVersioning.CreateVersionFromText("1019.1.0.0")))
                sbFunctionHeader.AppendLine(m_sIndent + "Dim HistoryEnabled As Boolean = Me.ParadigmPlusAppConfig.CanViewQAScriptHistory AndAlso Me.DebugMode");
            sbFunctionHeader.AppendLine(sbVariableDims.ToString());
            DecreaseIndent();

            // GROUP_FUNC_PARAM_VALUES markers in the generated text become the final call-argument
            // list. This only works after SetupVariables has filled that list.
            components.Add(new ScriptComponent(ScriptComponentTypes.Subroutine, sbSubroutine.Append(functionScript).ToString().Replace(GROUP_FUNC_PARAM_VALUES, sbCallArguments.ToString())));
            foreach (KeyValuePair<string, StringBuilder> kvp in functions)
            {
                StringBuilder sb = new StringBuilder();
                sb.AppendLine(m_sIndent + "<WeltaRia.JitInPKCachingAttribute()> _");
                // Group routines take the parameter list built alongside the call arguments that
                // replace the markers at their call sites.
                sb.AppendLine(m_sIndent + "Private Sub " + kvp.Key + "(" + sbParameters + ")");
                IncreaseIndent();
                sb.AppendLine(sbFunctionHeader.ToString());
                sb.AppendLine(kvp.Value.ToString());
                DecreaseIndent();
                sb.AppendLine(m_sIndent + "End Sub");
                // The same marker replacement is applied to each group routine's text.
                components.Add(new ScriptComponent(ScriptComponentTypes.Subroutine, sb.ToString().Replace(GROUP_FUNC_PARAM_VALUES, sbCallArguments.ToString())));
            }
            return components;
        }

        /// <summary>
        /// The wrapping question setting rules (WrappingQASetting), written like the grille app's: a
        /// Boolean override that reports whether a rule changed a targeted question's value (the
        /// orchestrator, wrapping filter entry). They came with PK version 3.5.1017.4; before it,
        /// rules of this type are refused.
        /// </summary>
        public List<ScriptComponent> GenerateWrappingSettingScript(Version oStandardPKVersion)
        {
            // Follows the same steps as the filter path but writes Boolean functions that pass rc
            // back.
            List<ScriptComponent> components = new List<ScriptComponent>(4);
            Clear("WRS");
            m_CustomConditionContainer = m_WindowVariables;
            m_sCustomConditionParams = "new CustomWrappingQuestionSettingConditionParam(" + PARAM_WRAP + ")";
            m_sCustomActionParams = "new CustomWrappingQuestionSettingActionParam(" + PARAM_WRAP + ")";
            m_CustomCalculationContainer = m_WindowVariables;

            RuleDefinitionList rules = _dataAccess.GetFullRules(SimpleRuleTypes.WrappingQASetting);
            PreprocessRules(rules);
            // The version is checked after preprocessing. Before 3.5.1017.4, any rule throws; with
            // no rules, an empty list is returned.
            if (!ApplicationVersioning.VersionGreaterThanOrEqualTo(oStandardPKVersion, ApplicationVersioning.CreateVersionFromText("3.5.1017.4")))
            {
                if (rules.Count > 0)
                    throw new ApplicationException("Question setting rules cannot be generated for standard PK before PK version 1017.4. Please update your standard PK to this version or later, or remove the question setting rules.");
                return components;
            }
            // Unlike the filter path, no rules means no override and no container scripts at all.
            if (rules.Count == 0)
                return components;

            const string methodName = "WrappingQuestionSetting";
            StringBuilder sbSubroutine = new StringBuilder();
            StringBuilder functionScript = new StringBuilder();
            StringBuilder sbCallArguments = new StringBuilder(PARAM_WRAP);
            StringBuilder sbParameters = new StringBuilder(PARAM_WRAP + " As WeltaRia.AVSAWrapping");
            StringBuilder sbVariableDims = new StringBuilder();
            Dictionary<string, StringBuilder> functions = new Dictionary<string, StringBuilder>();
            sbSubroutine.AppendLine(m_sIndent + "Public Overrides Function " + methodName + "(ByVal " + PARAM_WRAP + " As WeltaRia.AVSAWrapping) As Boolean");
            // rc starts as the base function's result and is what the Nothing guard below returns.
            sbSubroutine.AppendLine(m_sIndent + "    Dim rc As Boolean = MyBase." + methodName + "(" + PARAM_WRAP + ")");
            IncreaseIndent();
            sbSubroutine.AppendLine(m_sIndent + "If " + PARAM_WRAP + " Is Nothing Then Return rc");
            SetWindowGAppFromWrap(sbSubroutine, false, oStandardPKVersion);
            // Setting rules are written by the filter list generator, not the default one.
            GenerateRuleListFilterScript(functionScript, rules, methodName, functions, oStandardPKVersion);
            SetupVariables(sbSubroutine, sbCallArguments, sbParameters, sbVariableDims);
            components.Add(m_WindowVariables.ToScript());
            components.Add(m_GAVariables.ToScript());
            components.Add(m_WrapVariables.ToScript());
            components.Add(m_WindowSetVariables.ToScript());
            if (m_WindowGroupVariables.Used)
                components.Add(m_WindowGroupVariables.ToScript());
            // The return-value code is appended after all rule code and before the final Return
            // rc.
            AppendReturnValueForQASettingRules(functionScript, rules);
            functionScript.AppendLine(m_sIndent + "Return rc");
            DecreaseIndent();
            functionScript.AppendLine(m_sIndent + "End Function");
            Clear();

            StringBuilder sbFunctionHeader = new StringBuilder();
            IncreaseIndent();
            sbFunctionHeader.AppendLine(m_sIndent + "Dim tmpCondition As Boolean");
            sbFunctionHeader.AppendLine(m_sIndent + "Dim oWindow As AWindow = If(" + PARAM_WRAP + ".Windows.Count > 0, " + PARAM_WRAP + ".Windows.Item(0), Nothing)");
            if (ApplicationVersioning.VersionGreaterThanOrEqualTo(oStandardPKVersion, ApplicationVersioning.CreateVersionFromText("1019.1.0.0")))
                sbFunctionHeader.AppendLine(m_sIndent + "Dim HistoryEnabled As Boolean = Me.ParadigmPlusAppConfig.CanViewQAScriptHistory AndAlso Me.DebugMode");
            // Each group function has its own local rc and returns it at its end.
            sbFunctionHeader.AppendLine(m_sIndent + "Dim rc As Boolean");
            sbFunctionHeader.AppendLine(sbVariableDims.ToString());
            DecreaseIndent();

            components.Add(new ScriptComponent(ScriptComponentTypes.Subroutine, sbSubroutine.Append(functionScript).ToString().Replace(GROUP_FUNC_PARAM_VALUES, sbCallArguments.ToString())));
            foreach (KeyValuePair<string, StringBuilder> kvp in functions)
            {
                StringBuilder sb = new StringBuilder();
                // Group functions return Boolean and close with Return rc then End Function,
                // matching the header's rc declaration.
                sb.AppendLine(m_sIndent + "Private Function " + kvp.Key + "(" + sbParameters + ") As Boolean");
                IncreaseIndent();
                sb.AppendLine(sbFunctionHeader.ToString());
                sb.AppendLine(kvp.Value.ToString());
                sb.AppendLine(m_sIndent + "Return rc");
                DecreaseIndent();
                sb.AppendLine(m_sIndent + "End Function");
                components.Add(new ScriptComponent(ScriptComponentTypes.Subroutine, sb.ToString().Replace(GROUP_FUNC_PARAM_VALUES, sbCallArguments.ToString())));
            }
            return components;
        }
    }

    /// <summary>
    /// The limitation rules' generator the orchestrator starts where the standard PK's parameters
    /// allow limitation rules (ValidVersionForLimitationsRules, which nothing here sets). No part
    /// holds what a limitation script is made of, so it refuses rather than write one (README).
    /// </summary>
    internal class LimitationScriptGenerator : SimpleRuleScriptGenerator
    {
        /// <summary>
        /// Passes the options and data access unchanged to the base generator.
        /// </summary>
        public LimitationScriptGenerator(GenerateScriptOptions options, IEditorDataAccess dataAccess)
            : base(options, dataAccess)
        {
        }

        public List<ScriptComponent> GenerateLimitationScript(Version oStandardPKVersion)
        {
            // Every call throws, whatever version is passed, so callers receive a
            // NotSupportedException instead of components.
            throw new NotSupportedException("The limitation rules' script is not written by this generator.");
        }
    }
}
