/*
 * Generates Visual Basic script text, returned as lists of ScriptComponent, for rule-driven answer
 * display-property overrides at window, wrapping, grille-app pattern and grille-app answer level,
 * and for window steps. It also emits history-logging calls and defines variable containers for
 * wrapping, grille-app and mull contexts. Each public display-override entry point fills a
 * parameter object and hands it to one shared generator. That generator loads rules of one type,
 * builds an overriding Sub plus one Private Function per rule group, and then replaces the
 * GROUP_FUNC_PARAM_VALUES placeholder with the collected call arguments. Generators share indent
 * state (m_sIndent via IncreaseIndent/DecreaseIndent) and container fields such as
 * m_WindowVariables, and they call Clear with a suffix before building and Clear() once the main
 * Sub is finished.
 */
using WeltaRiaEditor.Data;
using ZALDETIA.Versioning;
using System;
using System.Collections.Generic;
using System.Text;

namespace WeltaRiaEditor.PKScriptGenerator
{
    internal partial class SimpleRuleScriptGenerator
    {
        /// <summary>
        /// Appends an If HistoryEnabled block that calls SharedLibrary.AddQAScriptHistory with rule
        /// id, group, question name, answer, action, answer identifier and history owner, in that
        /// order. Output is skipped for a null version or any version below 1019.1.0.0. The action
        /// text is prefixed with "SharedLibrary.", so callers pass only the member name.
        /// historyOwner is inserted verbatim.
        /// </summary>
        void AddQAScriptHistoryLogEntry(System.Text.StringBuilder scriptBuilder, SimpleRuleQuestion targetQuestion, int ruleID, string action, string historyOwner, Version standardPKVersion, string answerVariable, string valueVariable)
        {
            //return early if the version doesn't support question/answer script history
            if (standardPKVersion == null || ApplicationVersioning.VersionLessThan(standardPKVersion, ApplicationVersioning.CreateVersionFromText("1019.1.0.0")))
            {
                return;
            }

            //return early if user selected an extensible mull, in which case don't log their response on the mull parent question
            if (targetQuestion.Type == SimpleRuleQuestionTypes.EMList && ApplicationVersioning.VersionLessThan(standardPKVersion, ApplicationVersioning.CreateVersionFromText("1033.0.0.0")))
            {
                // For EMList questions a version such as 1032.5.0.0 returns here with no output,
                // while 1033.0.0.0 and later fall through and are logged like any other question.
                return;
            }

            // Every question type keeps its own GroupName except Grille, which is replaced below.
            string groupName = targetQuestion.GroupName;

            //grille checkbox questions are gathered from the mainWindow, so set the groupname to "Grilles" in this with what PK would expect
            if (targetQuestion.Type == SimpleRuleQuestionTypes.Grille)
            {
                groupName = "Grilles";
            }

            // With no answerVariable, the stored AnswerName becomes a quoted literal, and a null
            // name becomes an empty quoted string. Otherwise the caller's text is inserted
            // unquoted, so it must already be a valid VB expression such as a variable name.
            string answerValue = null;
            if (answerVariable == null)
                answerValue = StringInQuotes(targetQuestion.AnswerName ?? string.Empty);
            else
                answerValue = answerVariable;

            string answerIdentifier = null;
            // Same choice for the identifier: a quoted AnswerValue literal by default, or the
            // caller's raw expression when valueVariable is given.
            if (valueVariable == null)
                answerIdentifier = StringInQuotes(targetQuestion.AnswerValue ?? string.Empty);
            else
                answerIdentifier = valueVariable;
            
            // The emitted block reads a HistoryEnabled local, so it only compiles where that Dim
            // is already in scope. The display-override generator emits it in both its main Sub
            // and each group function.
            scriptBuilder.AppendLine(m_sIndent + "If HistoryEnabled Then ");
            //RuleID, QuestionClass, QuestionName, AnswerValue, SharedLibrary.RuleAction.string
            scriptBuilder.AppendLine(m_sIndent + INDENT_ONCE + string.Format("SharedLibrary.AddQAScriptHistory({0},{1},{2},{3},{4},{5},{6})", ruleID, StringInQuotes(groupName ?? ""), StringInQuotes(targetQuestion.QuestionName ?? ""), answerValue, "SharedLibrary." + action, answerIdentifier, historyOwner));
            // Indentation is not changed here; the inner line uses INDENT_ONCE instead, so
            // m_sIndent is left as it was found.
            scriptBuilder.AppendLine(m_sIndent + "End If");
        }

        /// <summary>
        /// Appends an If HistoryEnabled block that calls NFRCAddRuleHistoryEntry on the generated
        /// window parameter. Output is skipped for versions below 1033.0.0.0. nfrcAttribute,
        /// attributeValue and result are inserted verbatim, so each must already be a VB expression
        /// or quoted literal.
        /// </summary>
        void AddNFRCRuleHistoryLogEntry(System.Text.StringBuilder scriptBuilder, int ruleID, string nfrcAttribute, SRActions action, string attributeValue, string result, Version standardPKVersion)
        {
            if (ApplicationVersioning.VersionLessThan(standardPKVersion, ApplicationVersioning.CreateVersionFromText("1033.0.0.0")))
                return;

            scriptBuilder.Append(m_sIndent);
            scriptBuilder.AppendLine("If HistoryEnabled Then");

            // Raises the shared indent for the nested call. DecreaseIndent at the end restores it,
            // so later output from the caller stays at its own level.
            IncreaseIndent();
            
            string strAction = string.Empty;

            // Any action other than the three NFRC values leaves strAction as an empty string.
            switch (action)
            {
                case SRActions.NFRCSetAttribute:
                    // The value carries its own quotes so it lands in the script as a VB string
                    // literal.
                    strAction = "\"Set\"";
                    break;
                case SRActions.NFRCConcatenateAttribute:
                    strAction = "\"Concatenate\"";
                    break;
                case SRActions.NFRCRemoveAttribute:
                    strAction = "\"Remove\"";
                    break;
            }

            scriptBuilder.Append(m_sIndent);
            scriptBuilder.Append(SimpleRuleScriptGenerator.PARAM_WINDOW);        //the window where the attribute was set
            scriptBuilder.Append(".NFRCAddRuleHistoryEntry(");
            scriptBuilder.Append(ruleID);
            scriptBuilder.Append(", ");
            scriptBuilder.Append(nfrcAttribute);
            scriptBuilder.Append(", ");
            scriptBuilder.Append(strAction);
            scriptBuilder.Append(", ");
            scriptBuilder.Append(attributeValue);
            scriptBuilder.Append(", ");
            scriptBuilder.Append(result);
            scriptBuilder.AppendLine(")");

            DecreaseIndent();
            scriptBuilder.Append(m_sIndent);
            scriptBuilder.AppendLine("End If");
        }


        #region window answer display overrides
        /// <summary>
        /// Window-level answer overrides use useWindowParam. The generated Sub takes its window
        /// from param.Window and derives the wrapping from that window only when wrap variables are
        /// used.
        /// </summary>
        public List<ScriptComponent> GenerateWindowAnswersDisplayPropertyOverridesScript(Version oStandardPKVersion)
        {
            GenerateDisplayPropertyOverridesScriptParam param = new GenerateDisplayPropertyOverridesScriptParam
            {
                suffix = "WiADPO",
                methodName = "OverrideAnswerDisplayPropertiesWindowAnswer",
                paramType = "OverrideAnswerDisplayPropertiesWindowAnswerParam",
                paramName = "param",
                conditionClass = "CustomWindowAnswersDisplayPropertyOverridesConditionParam",
                actionClass = "CustomWindowAnswersDisplayPropertyOverridesActionParam",
                SimpleRuleType = SimpleRuleTypes.WindowAnswersDisplayPropertyOverride,
                useWindowParam = true
            };

            return GenerateDisplayPropertyOverridesScript(oStandardPKVersion, param);
        }

        #endregion
        #region wrapping answer display overrides
        /// <summary>
        /// Wrapping-level answer overrides use useWrapParam. The generated Sub takes param.Wrapping
        /// and derives a window from the wrapping's first window when window, grille-app or
        /// window-set variables are used.
        /// </summary>
        public List<ScriptComponent> GenerateWrappingAnswersDisplayPropertyOverridesScript(Version oStandardPKVersion)
        {
            GenerateDisplayPropertyOverridesScriptParam param = new GenerateDisplayPropertyOverridesScriptParam
            {
                suffix = "WrADPO",
                methodName = "OverrideAnswerDisplayPropertiesWrappingAnswer",
                paramType = "OverrideAnswerDisplayPropertiesWrappingAnswerParam",
                paramName = "param",
                conditionClass = "CustomWrappingAnswersDisplayPropertyOverridesConditionParam",
                actionClass = "CustomWrappingAnswersDisplayPropertyOverridesActionParam",
                SimpleRuleType = SimpleRuleTypes.WrappingAnswersDisplayPropertyOverride,
                useWrapParam = true
            };

            return GenerateDisplayPropertyOverridesScript(oStandardPKVersion, param);
        }
        #endregion

        #region grillepattern-app display display property overrides
        /// <summary>
        /// Sets useGPParam, useGAParam and useWindowParam. Of these, only useWindowParam is read by
        /// the shared generator below, which takes the window-first path.
        /// </summary>
        public List<ScriptComponent> GenerateGrilleAppGrillePatternDisplayPropertyOverridesScript(Version oStandardPKVersion)
        {
            GenerateDisplayPropertyOverridesScriptParam param = new GenerateDisplayPropertyOverridesScriptParam
            {
                suffix = "GaGpADPO",
                methodName = "OverrideAnswerDisplayPropertiesGrilleAppPattern",
                paramType = "OverrideAnswerDisplayPropertiesGrilleAppPatternParam",
                paramName = "param",
                conditionClass = "CustomGrilleAppPatternDisplayPropertyOverridesConditionParam",
                actionClass = "CustomGrilleAppPatternDisplayPropertyOverridesActionParam",
                SimpleRuleType = SimpleRuleTypes.GrilleAppPatternDisplayPropertyOverride,
                useGPParam = true,
                useGAParam = true,
                useWindowParam = true
            };

            return GenerateDisplayPropertyOverridesScript(oStandardPKVersion, param);
        }
        #endregion
        #region grillepattern-app display display property overrides
        /// <summary>
        /// Like the pattern variant but without useGPParam. The window-first path again supplies
        /// oWindow, from which any needed grille-app local is derived.
        /// </summary>
        public List<ScriptComponent> GenerateGrilleAppAnswersDisplayPropertyOverridesScript(Version oStandardPKVersion)
        {
            GenerateDisplayPropertyOverridesScriptParam param = new GenerateDisplayPropertyOverridesScriptParam
            {
                suffix = "GaaADPO",
                methodName = "OverrideAnswerDisplayPropertiesGrilleAppAnswer",
                paramType = "OverrideAnswerDisplayPropertiesGrilleAppAnswerParam",
                paramName = "param",
                conditionClass = "CustomGrilleAppAnswersDisplayPropertyOverridesConditionParam",
                actionClass = "CustomGrilleAppAnswersDisplayPropertyOverridesActionParam",
                SimpleRuleType = SimpleRuleTypes.GrilleApplicationAnswersDisplayPropertyOverride,
                useGAParam = true,
                useWindowParam = true
            };

            return GenerateDisplayPropertyOverridesScript(oStandardPKVersion, param);
        }
        #endregion
        
        /// <summary>
        /// Shared builder for all display-property override scripts. If no rules remain after
        /// preprocessing, it returns an empty list. Otherwise the result lists the used container
        /// scripts (window, wrap, grille-app, window set, then window group), followed by the main
        /// override Sub, followed by one function per rule group. It throws ArgumentException when
        /// a window, wrap, grille-app or window-set container is used but neither useWindowParam
        /// nor useWrapParam is set.
        /// </summary>
        List<ScriptComponent> GenerateDisplayPropertyOverridesScript(Version oStandardPKVersion, GenerateDisplayPropertyOverridesScriptParam param)
        {
            string sSuffix = param.suffix;
            string sMethodName = param.methodName;
            string sParamType = param.paramType;
            string sParamName = param.paramName;
            string sConditionClass = param.conditionClass;
            string sActionClass = param.actionClass;
            SimpleRuleTypes enumSimpleRuleType = param.SimpleRuleType;            
            List<ScriptComponent> listScripts = new List<ScriptComponent>(4);
            // Resets generator state under this suffix before the custom containers and parameter
            // strings below are assigned.
            Clear(sSuffix);
            
            // Custom conditions and calculations both live in the window container. For the
            // window-answers case the condition text becomes "new
            // CustomWindowAnswersDisplayPropertyOverridesConditionParam(param)".
            m_CustomConditionContainer = m_WindowVariables;
            m_sCustomConditionParams = string.Format("new {0}({1})", sConditionClass, sParamName);
            m_sCustomActionParams = string.Format("new {0}({1})", sActionClass, sParamName);
            m_CustomCalculationContainer = m_WindowVariables;

            RuleDefinitionList oRuleDefinitions = _dataAccess.GetFullRules(enumSimpleRuleType);

            PreprocessRules(oRuleDefinitions);

            // An empty rule list, whether from storage or from PreprocessRules, yields no Sub at
            // all rather than an empty override.
            if (oRuleDefinitions.Count == 0)
            {
                listScripts.Clear();
                return listScripts;
            }

            System.Text.StringBuilder methodScript = new System.Text.StringBuilder();
            System.Text.StringBuilder methodInterior = new System.Text.StringBuilder();
            System.Text.StringBuilder methodParameters = new System.Text.StringBuilder();
            System.Text.StringBuilder graphicDisplayPropertyOverrideTypeFilterNames = new System.Text.StringBuilder();
            System.Text.StringBuilder preQuestionsScript = new System.Text.StringBuilder();
            Dictionary<string, System.Text.StringBuilder> dictGroupFunctions = new Dictionary<string, System.Text.StringBuilder>();
            List<ScriptComponent> listAdditionalScripts = new List<ScriptComponent>();
            // methodParameters is the argument list passed when group functions are called, and
            // methodInterior is the matching parameter declaration list. Both start with the
            // single override parameter and go through SetupVariables before they are used.
            methodParameters.Append(sParamName);
            methodInterior.Append(sParamName + " As WeltaRia." + sParamType);
            methodScript.AppendLine(m_sIndent + "<WeltaRia.JitInPKCachingAttribute()> _");
            // The override calls MyBase first, so base behavior always runs before any rule and
            // even when the parameter is Nothing.
            methodScript.AppendLine(m_sIndent + "Public Overrides Sub " + sMethodName + "(ByVal " + sParamName + " As WeltaRia." + sParamType + ")");
            methodScript.AppendLine(m_sIndent + "    MyBase." + sMethodName + "(" + sParamName + ")");
            
            IncreaseIndent();
            methodScript.AppendLine(m_sIndent + "If " + sParamName + " Is Nothing Then Exit Sub");

            // Runs before the Used checks below, so anything this call marks as used decides which
            // locals and container scripts are emitted.
            GenerateRuleListFilterScript(preQuestionsScript, oRuleDefinitions, sMethodName, dictGroupFunctions, oStandardPKVersion);

            methodScript.AppendLine();
            methodScript.AppendLine(m_sIndent + "Dim HistoryEnabled As Boolean = Me.ParadigmPlusAppConfig.CanViewQAScriptHistory AndAlso Me.DebugMode");


            // The window, wrap, grille-app and window-set locals are only declared when one of
            // those containers is used. With none used, the useWindowParam/useWrapParam check is
            // never reached.
            if (m_WindowVariables.Used || m_WrapVariables.Used || m_GAVariables.Used || m_WindowSetVariables.Used)
            {
                // On the window path, oWrap comes from ParentWrapping and stays Nothing when the
                // window is Nothing.
                if (param.useWindowParam)
                {
                    methodScript.AppendLine(m_sIndent + "Dim oWindow As AWindow = param.Window");
                    if (m_WrapVariables.Used)
                    {
                        methodScript.AppendLine(m_sIndent + "Dim oWrap As AVSAWrapping = Nothing");
                        methodScript.AppendLine(m_sIndent + "If oWindow IsNot Nothing Then");
                        IncreaseIndent();
                        methodScript.AppendLine(m_sIndent + "oWrap = oWindow.ParentWrapping");
                        DecreaseIndent();
                        methodScript.AppendLine(m_sIndent + "End If");
                    }

                }
                else if (param.useWrapParam)
                {
                    // On the wrap path, oWindow is the wrapping's first window. It stays Nothing
                    // for a Nothing wrapping or one with Windows.Count of 0.
                    methodScript.AppendLine(m_sIndent + "Dim oWrap As AVSAWrapping = param.Wrapping");
                    if (m_WindowVariables.Used || m_GAVariables.Used || m_WindowSetVariables.Used)
                    {
                        methodScript.AppendLine(m_sIndent + "Dim oWindow As AWindow = Nothing");
                        methodScript.AppendLine(m_sIndent + "If oWrap IsNot Nothing AndAlso oWrap.Windows.Count <> 0 Then");
                        IncreaseIndent();
                        methodScript.AppendLine(m_sIndent + "oWindow = oWrap.Windows(0)");
                        DecreaseIndent();
                        methodScript.AppendLine(m_sIndent + "End If");
                    }
                }
                else
                {
                    // Reached only when a container above is used and the parameter object sets
                    // neither flag.
                    throw new System.ArgumentException("Either useWindowParam or useWrapParam must be true.");
                }

                if (m_WindowVariables.Used)
                {
                    listScripts.Add(m_WindowVariables.ToScript());
                }

                if (m_WrapVariables.Used)
                {
                    listScripts.Add(m_WrapVariables.ToScript());
                }

                if (m_GAVariables.Used)
                {
                    // The grille-app local depends on oWindow, which both branches above declare.
                    // SubUnitConditionUsesUnitGrilles picks GetGrilleAppFromThisOrParent over the
                    // window's own Grilleapp.
                    methodScript.AppendLine(m_sIndent + "Dim ga As AGrilleApp = Nothing");
                    methodScript.AppendLine(m_sIndent + "If oWindow IsNot Nothing Then");
                    IncreaseIndent();
                    if (SubUnitConditionUsesUnitGrilles)
                    {
                        methodScript.AppendLine(m_sIndent + "ga = oWindow.GetGrilleAppFromThisOrParent()");
                    }
                    else
                    {
                        methodScript.AppendLine(m_sIndent + "ga = oWindow.Grilleapp");
                    }
                    DecreaseIndent();
                    methodScript.AppendLine(m_sIndent + "End If");
                    listScripts.Add(m_GAVariables.ToScript());
                }

                if (m_WindowSetVariables.Used)
                {
                    // Window set is derived from oWindow's ParentWindowset and stays Nothing when
                    // no window is available.
                    methodScript.AppendLine(m_sIndent + "Dim windowSet As AWindowset = Nothing");
                    methodScript.AppendLine(m_sIndent + "If oWindow IsNot Nothing Then");
                    IncreaseIndent();
                    methodScript.AppendLine(m_sIndent + "windowSet = oWindow.ParentWindowset");
                    DecreaseIndent();
                    methodScript.AppendLine(m_sIndent + "End If");
                    listScripts.Add(m_WindowSetVariables.ToScript());
                }
            }

            // Checked outside the block above and read straight from param.WindowGroup,
            // independent of the window/wrap flags.
            if (m_WindowGroupVariables.Used)
            {
                methodScript.AppendLine(m_sIndent + "Dim windowGroup As AWindowGroup = param.WindowGroup");
                listScripts.Add(m_WindowGroupVariables.ToScript());
            }

            // Receives the main script, both parameter builders and the filter-name builder. The
            // filter-name text is later copied into every group function's preamble.
            SetupVariables(methodScript, methodParameters, methodInterior, graphicDisplayPropertyOverrideTypeFilterNames);

            DecreaseIndent();
            // The closing End Sub goes on the filter script, which is appended after the
            // declarations in methodScript, so the Sub reads: signature, locals, rule calls, End
            // Sub.
            preQuestionsScript.AppendLine(m_sIndent + "End Sub");
            preQuestionsScript.Replace(GROUP_FUNC_PARAM_VALUES, methodParameters.ToString());

            //call the subroutine
            Clear();

            // conditionEvalWrapper is the preamble shared by every group function. It declares
            // tmpCondition, the rc result, its own HistoryEnabled, and the filter-name lines.
            StringBuilder conditionEvalWrapper = new StringBuilder();

            IncreaseIndent();
            conditionEvalWrapper.AppendLine(m_sIndent + "Dim tmpCondition As Boolean");
            conditionEvalWrapper.AppendLine(m_sIndent + "Dim rc As Boolean");
            conditionEvalWrapper.AppendLine(m_sIndent + "Dim HistoryEnabled As Boolean = Me.ParadigmPlusAppConfig.CanViewQAScriptHistory AndAlso Me.DebugMode");
            conditionEvalWrapper.AppendLine(graphicDisplayPropertyOverrideTypeFilterNames.ToString());

            DecreaseIndent();

            // One Private Function per group key, taking methodInterior as its parameters and
            // returning rc. For key "G1" in the window case the header starts "Private Function
            // G1(param As WeltaRia.OverrideAnswerDisplayPropertiesWindowAnswerParam".
            foreach (var item in dictGroupFunctions)
            {
                StringBuilder func = new StringBuilder();
                func.Append(m_sIndent + "Private Function " + item.Key + "(");
                func.AppendLine(methodInterior.ToString() + ") As Boolean");
                IncreaseIndent();
                func.AppendLine(conditionEvalWrapper.ToString());
                func.AppendLine(item.Value.ToString());
                func.AppendLine(m_sIndent + "Return rc");
                DecreaseIndent();
                func.AppendLine(m_sIndent + "End Function");
                listAdditionalScripts.Add(new ScriptComponent(ScriptComponentTypes.Subroutine, func.ToString()));
            }

            // The main Sub is the header and locals followed by the filter script. It is added
            // after the container scripts and before the group functions.
            string mainFunction = methodScript.Append(preQuestionsScript.Replace(GROUP_FUNC_PARAM_VALUES, methodParameters.ToString())).ToString();
            listScripts.Add(new ScriptComponent(ScriptComponentTypes.Subroutine, mainFunction));
            if (listAdditionalScripts.Count > 0)
            {
                foreach (var item in listAdditionalScripts)
                {
                    // Group bodies can also hold the placeholder, so each gets the same argument
                    // list as the main Sub.
                    item.Script = item.Script.Replace(GROUP_FUNC_PARAM_VALUES, methodParameters.ToString());
                }
                listScripts.AddRange(listAdditionalScripts);
            }

            return listScripts;
        }

        #region windows steps
        /// <summary>
        /// Builds the GetStepsForWindow override from Steps rules. It returns an empty list when
        /// ValidVersionForStepsRules is false or no rules remain after preprocessing. Group
        /// routines here are Subs, not Functions, so they return no rc.
        /// </summary>
        internal IEnumerable<ScriptComponent> GenerateStepsScript(ScriptGenerationParameters ScriptGenerationParameters)
        {
            List<ScriptComponent> ScriptsGenerated = new List<ScriptComponent>(4);

            if (!ScriptGenerationParameters.ValidVersionForStepsRules)
                return ScriptsGenerated;

            Clear("WSS");

            m_CustomConditionContainer = m_WindowVariables;
            // The custom condition parameter wraps SourceWindow, the override's window argument.
            m_sCustomConditionParams = "new CustomWindowStepsConditionParam(SourceWindow)";
            m_CustomCalculationContainer = m_WindowVariables;

            RuleDefinitionList oRuleDefinitions = _dataAccess.GetFullRules(SimpleRuleTypes.Steps);

            PreprocessRules(oRuleDefinitions);

            if (oRuleDefinitions.Count == 0)
            {
                ScriptsGenerated.Clear();
                return ScriptsGenerated;
            }

            // create master function that calls the individual scripts for each question.
            System.Text.StringBuilder WindowOverridesScript = new System.Text.StringBuilder();
            System.Text.StringBuilder PreQuestionsScript = new System.Text.StringBuilder();
            string sMethodName = "GetStepsForWindow";
            System.Text.StringBuilder MethodParameters = new System.Text.StringBuilder();
            System.Text.StringBuilder MethodInterior = new System.Text.StringBuilder();
            System.Text.StringBuilder OtherMethodInterior = new System.Text.StringBuilder();
            Dictionary<string, System.Text.StringBuilder> GroupFunctions = new Dictionary<string, System.Text.StringBuilder>();
            List<ScriptComponent> AdditionalScripts = new List<ScriptComponent>();

            // The call side passes a local oWindow into each group Sub's SourceWindow parameter,
            // so the names differ between MethodParameters and MethodInterior.
            MethodParameters.Append("Params, Results, oWindow");
            MethodInterior.Append("Params As WeltaRia.GetStepsForConfigurationParams, Results As WeltaRia.GetStepsForConfigurationResults, SourceWindow As WeltaRia.AWindow");
            WindowOverridesScript.AppendLine(m_sIndent + "Public Overrides Sub " + sMethodName + "(Params As WeltaRia.GetStepsForConfigurationParams, Results As WeltaRia.GetStepsForConfigurationResults, SourceWindow As WeltaRia.AWindow)");
            WindowOverridesScript.AppendLine(m_sIndent + "    MyBase." + sMethodName + "(Params, Results, SourceWindow)");
            IncreaseIndent();
            // Exits when any of the three arguments is Nothing, after the MyBase call has already
            // run.
            WindowOverridesScript.AppendLine(m_sIndent + "If Params Is Nothing OrElse Results Is Nothing OrElse SourceWindow Is Nothing Then Exit Sub");

            SetWrapGAppFromWindow(WindowOverridesScript, false, null, null, null);
            GenerateRuleListFilterScript(PreQuestionsScript, oRuleDefinitions, sMethodName, GroupFunctions, ScriptGenerationParameters.StandardPKVersion);
            // This overload also fills OtherMethodInterior, whose text is added to every group
            // Sub's preamble when it is not empty.
            SetupVariables(WindowOverridesScript, MethodParameters, MethodInterior, OtherMethodInterior, null);

            // Unlike the display-override path, the window, grille-app, wrap and window-set
            // container scripts are added whether or not they are used. Only the window-group
            // script is conditional.
            ScriptsGenerated.Add(m_WindowVariables.ToScript());
            ScriptsGenerated.Add(m_GAVariables.ToScript());
            ScriptsGenerated.Add(m_WrapVariables.ToScript());
            ScriptsGenerated.Add(m_WindowSetVariables.ToScript());
            if (m_WindowGroupVariables.Used)
            {
                ScriptsGenerated.Add(m_WindowGroupVariables.ToScript());
            }
            DecreaseIndent();
            PreQuestionsScript.AppendLine(m_sIndent + "End Sub");
            PreQuestionsScript.Replace(GROUP_FUNC_PARAM_VALUES, MethodParameters.ToString());
            Clear();

            // call the subroutine  
            StringBuilder conditionEvalWrapper = new StringBuilder();

            IncreaseIndent();
            conditionEvalWrapper.AppendLine(m_sIndent + "Dim tmpCondition As Boolean");
            // Each group Sub declares its own oWindow and sets it from SourceWindow after the
            // extra lines, so code in the body can use the same name as the main override.
            conditionEvalWrapper.AppendLine(m_sIndent + "Dim oWindow As AWindow = Nothing");
            if (OtherMethodInterior.Length > 0)
                conditionEvalWrapper.AppendLine(OtherMethodInterior.ToString());
            conditionEvalWrapper.AppendLine();
            conditionEvalWrapper.AppendLine(m_sIndent + "oWindow = SourceWindow");

            DecreaseIndent();

            StringBuilder conditionEvaluatorFunction;

            // Each group Sub carries the caching attribute and the shared preamble, followed by
            // that group's body.
            foreach (KeyValuePair<string, StringBuilder> item in GroupFunctions)
            {
                conditionEvaluatorFunction = new StringBuilder();
                conditionEvaluatorFunction.AppendLine(m_sIndent + "<WeltaRia.JitInPKCachingAttribute()> _");
                conditionEvaluatorFunction.AppendLine(m_sIndent + "Private Sub " + item.Key + "(" + MethodInterior.ToString() + ")");
                IncreaseIndent();
                conditionEvaluatorFunction.AppendLine(conditionEvalWrapper.ToString());
                conditionEvaluatorFunction.AppendLine(item.Value.ToString());
                DecreaseIndent();
                conditionEvaluatorFunction.AppendLine(m_sIndent + "End Sub");
                AdditionalScripts.Add(new ScriptComponent(ScriptComponentTypes.Subroutine, conditionEvaluatorFunction.ToString()));
            }

            // The main Sub is followed by all group Subs, with the placeholder replaced in both.
            string MainFunction = WindowOverridesScript.Append(PreQuestionsScript.Replace(GROUP_FUNC_PARAM_VALUES, MethodParameters.ToString())).ToString();
            ScriptsGenerated.Add(new ScriptComponent(ScriptComponentTypes.Subroutine, MainFunction));
            if (AdditionalScripts.Count > 0)
            {
                foreach (var item in AdditionalScripts)
                    item.Script = item.Script.Replace(GROUP_FUNC_PARAM_VALUES, MethodParameters.ToString());
                ScriptsGenerated.AddRange(AdditionalScripts);
            }

            return ScriptsGenerated;
        }

        #endregion

        #region Container Classes - questions and calculations

        protected partial class WindowInfo : VariableContainerClass
        {
            protected int m_iSupportsCustomSizingPK;

            private bool SubUnitConditionUsesUnitGrilles { get; set; }
        }

        /// <summary>
        /// Holds wrapping-level script variables under the object name wrapProps with oWrap as
        /// context. Width and height are read through GetWidth and GetHeight.
        /// </summary>
        protected class WrapInfo : VariableContainerClass
        {
            public WrapInfo(string ClassName)
                : base(ClassName, "wrapProps", new ScriptVariable("oWrap", "AVSAWrapping", "Nothing", "wrapProps"))
            {
                Variables.Add(new ScriptVariable(VAR_WRAPWIDTH, "Single", "0", this.ObjectName, "oWrap.GetWidth()"));
                Variables.Add(new ScriptVariable(VAR_WRAPHEIGHT, "Single", "0", this.ObjectName, "oWrap.GetHeight()"));
            }
            /// <summary>
            /// Looks up the question group by backend name through QuestionGroups.Item and sets its
            /// questions only when the group is found. The value statements are emitted after End
            /// If, outside that guard.
            /// </summary>
            protected override void CreateBodyInitializeQuestions(System.Text.StringBuilder script, QuestionListVariable qlv)
            {
                script.Append(m_sIndent + qlv.VariableName + " = " + ContextVariable.VariableName);
                script.AppendLine(".QuestionGroups.Item(" + SimpleRuleScriptGenerator.StringInQuotes(qlv.GroupBackendName) + ")");
                script.AppendLine(m_sIndent + "If Not " + qlv.VariableName + " Is Nothing Then");
                IncreaseIndent();

                CreateSetQuestionStatements(script, qlv);

                DecreaseIndent();
                script.AppendLine(m_sIndent + "End If");

                this.CreateSetQuestionValueStatements(script, qlv);
            }
        }

        /// <summary>
        /// Holds grille-app variables under gaProps with ga as context. It adds the GAI value and
        /// one question list on ga stored in the VAR_PROPS_GA container.
        /// </summary>
        protected class GrilleAppInfo : VariableContainerClass
        {
            public GrilleAppInfo(string ClassName)
                : base(ClassName, "gaProps", new ScriptVariable("ga", "AGrilleApp", "Nothing", "gaProps"))
            {
                Variables.Add(new ScriptVariable(VAR_GAI, "Integer", (0).ToString(), VAR_PROPS_GA, "ga.GAI"));
                QuestionLists.Add(
                    new QuestionListVariable(VAR_GA, "AGrilleApp")
                    {
                        ContainerName = VAR_PROPS_GA
                    });
            }

            /// <summary>
            /// Unlike WrapInfo, there is no group lookup or Nothing check before the question and
            /// value statements.
            /// </summary>
            protected override void CreateBodyInitializeQuestions(System.Text.StringBuilder script, QuestionListVariable qlv)
            {
                CreateSetQuestionStatements(script, qlv);
                this.CreateSetQuestionValueStatements(script, qlv);
            }
        }

        /// <summary>
        /// Holds mull variables under mullProps with mull as context. It also keeps two extra
        /// lists, extensible mull questions and mull answer values, that take part in Used,
        /// property declaration and initialization.
        /// </summary>
        protected class MullInfo : VariableContainerClass
        {
            public List<QuestionValueVariable> MullValueVariables { get; set; }
            public List<QuestionVariable<int>> ExtensibleMullQuestions { get; set; }

            /// <summary>
            /// Reports used when the base flag or any entry in either extra list is used. The
            /// setter only changes the base flag, so setting false leaves an item-driven true
            /// unchanged.
            /// </summary>
            public override bool Used
            {
                get
                {
                    if (base.Used) return true;
                    foreach (var item in ExtensibleMullQuestions)
                    {
                        if(item.Used)return true;
                    }
                    foreach (var item in MullValueVariables)
                    {
                        if (item.Used) return true;
                    }
                    return false;
                }
                set
                {
                    base.Used = value;
                }
            }

            /// <summary>
            /// Length and thickness depend on orientation. A horizontal mull with width 30 and
            /// height 2 gives length 30 and thickness 2, and a vertical one swaps them.
            /// </summary>
            public MullInfo(string ClassName)
                : base(ClassName, "mullProps", new ScriptVariable("mull", "Mull", "Nothing", "mullProps"))
            {
                ExtensibleMullQuestions = new List<QuestionVariable<int>>();
                MullValueVariables = new List<QuestionValueVariable>();
                Variables.Add(new ScriptVariable(VAR_MULLOPTION, "String", "Nothing", this.ObjectName, "mull.SelectedMullOptionBackendName"));
                Variables.Add(new ScriptVariable(VAR_MULLVALUE, "Single", "0", this.ObjectName, "mull.Value"));
                Variables.Add(new ScriptVariable(VAR_MULLHEIGHT, "Single", "0", this.ObjectName, "mull.Height"));
                Variables.Add(new ScriptVariable(VAR_MULLWIDTH, "Single", "0", this.ObjectName, "mull.Width"));
                Variables.Add(new ScriptVariable(VAR_MULLORIENTATION, "MullOrientations", "MullOrientations.Horizontal", this.ObjectName, "mull.MullOrientation"));
                Variables.Add(new ScriptVariable(VAR_MULLTYPE, "MullTypes", "MullTypes.AlignedWith", this.ObjectName, "mull.MullType"));
                Variables.Add(new ScriptVariable(VAR_MULLLENGTH, "Single", "0", this.ObjectName, "IIf(mull.MullOrientation = MullOrientations.Horizontal, mull.Width,mull.Height)"));
                Variables.Add(new ScriptVariable(VAR_MULLTHICKNESS, "Single", "0", this.ObjectName, "IIf(mull.MullOrientation = MullOrientations.Horizontal, mull.Height,mull.Width)"));
            }

            /// <summary>
            /// Every extensible mull question gets a property, but its value variable gets one only
            /// when used. Mull value variables are likewise declared only when used.
            /// </summary>
            protected override void CreateProperties(System.Text.StringBuilder script)
            {
                base.CreateProperties(script);

                foreach (var item in ExtensibleMullQuestions)
                {
                    script.AppendLine(m_sIndent + item.GetPropertyDeclaration());
                    if (item.ValueVariable.Used)
                    {
                        script.AppendLine(m_sIndent + item.ValueVariable.GetPropertyDeclaration());
                    }
                }

                foreach (var item in MullValueVariables)
                {
                    if (item.Used)
                    {
                        script.AppendLine(m_sIndent + item.GetPropertyDeclaration());
                    }
                }

            }

            /// <summary>
            /// When extensible mull questions exist, adds an InitEMQuestions routine and registers
            /// its name in initializationMethodNames. Each question is fetched by backend name and
            /// the selected option's MullID, and its value is copied only when the question is
            /// found.
            /// </summary>
            protected override void CreateRoutinesForInitialization(System.Text.StringBuilder script, List<string> initializationMethodNames)
            {
                base.CreateRoutinesForInitialization(script, initializationMethodNames);
                if (ExtensibleMullQuestions != null && ExtensibleMullQuestions.Count > 0)
                {
                    string sMethodName = "InitEMQuestions";
                    initializationMethodNames.Add(sMethodName);
                    script.AppendLine();
                    script.AppendLine(m_sIndent + "<WeltaRia.JitInPKCachingAttribute()> _");
                    script.AppendLine(m_sIndent + "Private Sub " + sMethodName + "()");
                    IncreaseIndent();
                    script.AppendLine(m_sIndent + "If mull Is Nothing Then Exit Sub");
                    script.AppendLine(m_sIndent + "If Not mull.Questions Is Nothing AndAlso Not mull.SelectedMullOption Is Nothing Then");
                    IncreaseIndent();

                    foreach (var item in ExtensibleMullQuestions)
                    {
                        script.AppendLine(m_sIndent + item.VariableName + " = mull.Questions(" + SimpleRuleScriptGenerator.StringInQuotes(item.QuestionBackendName) + ",mull.SelectedMullOption.MullID)");
                        if (item.ValueVariable.Used)
                        {
                            script.AppendLine(m_sIndent + "If Not " + item.VariableName + " Is Nothing Then");
                            script.AppendLine(m_sIndent + "    " + item.ValueVariable.VariableName + " = " + item.VariableName + item.ValueVariable.ValueProperty);
                            script.AppendLine(m_sIndent + "End If");
                        }
                    }

                    DecreaseIndent();
                    script.AppendLine(m_sIndent + "End If");
                    DecreaseIndent();
                    script.AppendLine(m_sIndent + "End Sub");
                }
            }

            /// <summary>
            /// An initialization routine is needed when the base requires one or any mull value
            /// variable is used.
            /// </summary>
            protected override bool NeedsInitializeVariablesRoutine()
            {
                if (!base.NeedsInitializeVariablesRoutine())
                {
                    return MullValueVariables.Exists(x => x.Used);
                }
                return true;

            }

            /// <summary>
            /// Each used value variable is copied from mull.CurrentAnswer plus its ValueProperty,
            /// and only when CurrentAnswer is not Nothing.
            /// </summary>
            protected override void CreateBodyInitializeVariables(System.Text.StringBuilder script)
            {
                base.CreateBodyInitializeVariables(script);

                foreach (var item in MullValueVariables)
                {
                    if (item.Used)
                    {
                        script.AppendLine(m_sIndent + "If mull.CurrentAnswer IsNot Nothing Then");
                        script.AppendLine(m_sIndent + "    " + item.VariableName + " = mull.CurrentAnswer" + item.ValueProperty);
                        script.AppendLine(m_sIndent + "End If");
                    }
                }
            }
        }

        #endregion
    }
}
