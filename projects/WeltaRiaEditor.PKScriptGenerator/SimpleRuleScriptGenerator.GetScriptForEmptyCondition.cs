/*
 * Turns simple rule and filter definitions into lines of Visual Basic script, appending text to
 * StringBuilder instances at the current indent held in m_sIndent. The Set* methods write a header
 * that declares oWindow, oWrap, ga, windowSet and windowGroup in the script and fills them from
 * whichever source object the rule runs on. They can also copy those values onto oRule. Condition
 * methods write expressions built from condition-type operators, VB Like-style patterns and cached
 * custom-condition results. The filter action methods write the script that shows or hides grille
 * apps and patterns, log a history entry, or hand off to custom actions and rule lookups.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Text;

using ZALDETIA.Versioning;

using WeltaRiaEditor;

namespace WeltaRiaEditor.PKScriptGenerator
{
    partial class SimpleRuleScriptGenerator
    {
        /// <summary>
        /// A condition with no content, always returns true
        /// </summary>
        /// <returns></returns>
        private string GetScriptForEmptyCondition()
        {
            // Writes a statement that compares tmpCondition with True, using the operator
            // registered for Equal (or "=" if that lookup fails), so an empty condition never
            // blocks the rule.
            return m_sIndent + "tmpCondition " + GetConditionTypeCharacter(ConditionTypes.Equal) + " True" + Environment.NewLine;
        }
        /// <summary>
        /// Appends one search or like test on a variable, prefixed by AND_SCRIPT so it joins the
        /// conditions already written to script.
        /// </summary>
        private void GenerateSingleConditionForSearchType(StringBuilder script, SimpleRule simpleRule, VariableContainerClass variableContainer, string variableName, string variableOwner, ConditionTypes conditionType)
        {
            // The variable is looked up by name in the container; both branches below dereference
            // oVar, so variableName must resolve to an existing variable.
            ScriptVariable oVar = variableContainer.FindVariable(variableName);

            // The connector is written before either branch, so every call adds exactly one joined
            // term to the running expression.
            script.Append(AND_SCRIPT);

            if (simpleRule.ConditionTarget != ConditionTargetType.Window)
            {
                // For targets other than Window, the test runs across units inside a generated
                // function, and only a call to that function is written here.
                MultipleUnitsConditionFunction muf = FindOrCreateMultipleUnitsConditionFunction(variableContainer, simpleRule, oVar, conditionType);
                // The call is written without arguments, so the generated function has to reach
                // the units it tests through state in the script rather than through parameters.
                script.Append(muf.FullVariableName + "()");
            }
            else
            {
                // Marking the variable Used is what makes the header code emit its declaration;
                // without it the expression would name an undeclared variable.
                oVar.Used = true;
                // Search and Like produce a positive match and any other condition type produces a
                // "Not" match; addQuotes is true, so the rule's search string is used as written,
                // without stripping an outer pair of quote characters.
                script.Append(GetLikeNotLikeCondition(conditionType == ConditionTypes.Search || conditionType == ConditionTypes.Like, oVar.FullVariableName, simpleRule.RuleConditionSearchString, true));
            }
        }
        /// <summary>
        /// Hook for derived generators to append extra condition text for a rule; the base class
        /// writes nothing.
        /// </summary>
        protected virtual void GenerateSingleExtraCondition(StringBuilder sb, SimpleRule rule)
        {
            return;
        }
        /// <summary>
        /// Returns the script that evaluates the rule's custom condition function, or null when the
        /// rule has none. When CheckConditionVar is true the block runs only if tmpCondition is
        /// already True.
        /// </summary>
        private string GenerateSingleCustomCondition(SimpleRule rule, bool CheckConditionVar)
        {
            if (rule.CustomConditionFunction != null)
            {
                // One result variable is kept per custom function name, so several rules that use
                // the same function share a single stored result.
                CustomFunctionResultVariable oVar = m_CustomConditionContainer.FindCustomResultVariable(rule.CustomConditionFunction.Name);
                if (oVar == null)
                {
                    // The result variable is created as Boolean and owned by the custom-condition
                    // container; both it and its "not set" flag are marked Used only when first
                    // created, which makes their declarations part of the output.
                    oVar = new CustomFunctionResultVariable(rule.CustomConditionFunction.Name, "Boolean", m_CustomConditionContainer.ObjectName);
                    m_CustomConditionContainer.CustomFunctionResults.Add(oVar);
                    oVar.Used = true;
                    oVar.NotSetVariable.Used = true;
                }

                StringBuilder sb = new StringBuilder();

                // The optional outer If is what lets an earlier False result skip the custom call
                // entirely.
                if (CheckConditionVar)
                {
                    sb.AppendLine(m_sIndent + "If tmpCondition Then");
                    // Every IncreaseIndent here is matched by a DecreaseIndent further down, so
                    // m_sIndent is back at its starting level when the method returns.
                    IncreaseIndent();
                }

                // The call is guarded by the "not set" flag, so the custom function runs at most
                // once per evaluation of the script; later uses just read the stored result.
                sb.AppendLine(m_sIndent + "If " + oVar.NotSetVariable.FullVariableName + " Then");
                IncreaseIndent();

                sb.Append(m_sIndent + oVar.FullVariableName + " = CustomCondition(");
                // The function name is passed as a quoted literal, followed by the parameter list
                // held in m_sCustomConditionParams.
                sb.AppendLine(StringInQuotes(oVar.FunctionName) + ", " + m_sCustomConditionParams + ")");
                // Clearing the flag right after the call is what stops later blocks that share
                // this result variable from calling the function again.
                sb.AppendLine(m_sIndent + oVar.NotSetVariable.FullVariableName + " = False");

                DecreaseIndent();
                sb.AppendLine(m_sIndent + "End If");

                // The stored result is compared with True using the rule's own condition operator.
                // For example, an operator of "<>" makes tmpCondition true when the custom
                // function returned False.
                sb.AppendLine(m_sIndent + "tmpCondition = " + oVar.FullVariableName + " " + GetConditionTypeCharacter(rule.ConditionTypes.CustomConditionCondition) + " True");

                if (CheckConditionVar)
                {
                    DecreaseIndent();
                    sb.AppendLine(m_sIndent + "End If");
                }

                return sb.ToString();
            }
            // A rule without a custom condition function yields null rather than an empty string,
            // so callers have to test for null before appending.
            return null;
        }
        /// <summary>
        /// Builds a VB string literal by doubling embedded quote characters. For example, ab"c
        /// becomes "ab""c". sValue must not be null, since Replace is called on it.
        /// </summary>
        internal static string StringInQuotes(string sValue)
        {
            // Doubling quotes, rather than escaping them with a backslash, follows VB literal
            // syntax, so text taken from rules cannot end the literal early.
            return "\"" + sValue.Replace("\"", "\"\"") + "\"";
        }
        /// <summary>
        /// Formats a number as a VB Single literal: G9 keeps up to nine significant digits and
        /// InvariantCulture keeps '.' as the decimal separator on any machine. For example, 1.5
        /// becomes "1.5F".
        /// </summary>
        internal static string FloatConstant(float fValue)
        {
            return fValue.ToString("G9", CultureInfo.InvariantCulture) + "F";
        }
        /// <summary>
        /// Same output form as the float overload; the value is written with at most nine
        /// significant digits followed by the Single suffix.
        /// </summary>
        internal static string FloatConstant(double dValue)
        {
            return dValue.ToString("G9", CultureInfo.InvariantCulture) + "F";
        }
        /// <summary>
        /// Decimal overload with the same G9, invariant-culture and "F" suffix formatting.
        /// </summary>
        internal static string FloatConstant(decimal dValue)
        {
            return dValue.ToString("G9", CultureInfo.InvariantCulture) + "F";
        }

        #region Scripting Generation Methods
        /// <summary>
        /// Writes the header for rules whose source is a window: it declares the five context
        /// variables, fills them from SourceWindow, optionally declares HistoryEnabled and helper
        /// variables, and optionally copies the context onto oRule.
        /// </summary>
        protected void SetWrapGAppFromWindow(StringBuilder sbTop, bool ApplyToRule, 
            Version oStandardPKVersion, string requiredPKVersionToLogHistory = "", 
            List<string> configsToCheckToLogHistory = null)
        {
            // All five variables are declared up front and start as Nothing, so later script can
            // test them for Nothing even when a parent object is missing.
            sbTop.AppendLine(m_sIndent + "Dim oWindow As AWindow = Nothing");
            sbTop.AppendLine(m_sIndent + "Dim oWrap As AVSAWrapping = Nothing");
            sbTop.AppendLine(m_sIndent + "Dim ga As AGrilleApp = Nothing");
            sbTop.AppendLine(m_sIndent + "Dim windowSet As AWindowSet = Nothing");
            sbTop.AppendLine(m_sIndent + "Dim windowGroup As AWindowGroup = Nothing");
            sbTop.AppendLine(m_sIndent + "oWindow = SourceWindow");
            sbTop.AppendLine(m_sIndent + "oWrap = SourceWindow.ParentWrapping");
            // The template setting decides whether the grille app may come from a parent of the
            // window or only from the window itself.
            if (this.SubUnitConditionUsesUnitGrilles)
            {
                sbTop.AppendLine(m_sIndent + "ga = SourceWindow.GetGrilleAppFromThisOrParent()");
            }
            else
            {
                sbTop.AppendLine(m_sIndent + "ga = SourceWindow.Grilleapp");
            }

            //debug mode / history
            if (requiredPKVersionToLogHistory == string.Empty ||
                ApplicationVersioning.VersionGreaterThanOrEqualTo(oStandardPKVersion,
                    ApplicationVersioning.CreateVersionFromText(requiredPKVersionToLogHistory)))
            {
                sbTop.Append(m_sIndent);
                // The line is built with Append so that config checks can be chained onto the same
                // statement before it is ended at the AppendLine below.
                sbTop.Append("Dim HistoryEnabled As Boolean = Me.DebugMode");
                //config
                if (configsToCheckToLogHistory != null)
                {
                    // Each config name is joined with AndAlso. For configs A and B the line reads
                    // "... = Me.DebugMode AndAlso Me.ParadigmPlusAppConfig.A AndAlso
                    // Me.ParadigmPlusAppConfig.B". A null or empty list leaves only DebugMode.
                    foreach (string config in configsToCheckToLogHistory)
                    {
                        sbTop.Append(" AndAlso Me.ParadigmPlusAppConfig.");
                        sbTop.Append(config);
                    }
                }
                sbTop.AppendLine();
            }

            //helpful variables
            if (m_Attr1.Used)
            {
                sbTop.AppendLine(m_sIndent + m_Attr1.GetDeclaration());
            }
            if (m_Attr2.Used)
            {
                sbTop.AppendLine(m_sIndent + m_Attr2.GetDeclaration());
            }
            if (m_Attr3.Used)
            {
                sbTop.AppendLine(m_sIndent + m_Attr3.GetDeclaration());
            }
            if (m_TmpStr.Used)
            {
                sbTop.AppendLine(m_sIndent + m_TmpStr.GetDeclaration());
            }
            if (_tempSingle.Used)
            {
                sbTop.AppendLine(m_sIndent + _tempSingle.GetDeclaration());
            }
            // Unlike the window, the window set is checked for Nothing before its group is read,
            // because a window need not belong to a set.
            sbTop.AppendLine(m_sIndent + "windowSet = SourceWindow.ParentWindowset");
            sbTop.AppendLine(m_sIndent + "If Not windowSet Is Nothing Then");
            sbTop.AppendLine(m_sIndent + "    windowGroup = windowSet.ParentWindowGroup");
            sbTop.AppendLine(m_sIndent + "End If");
            // Rule properties are assigned last, after every variable they copy has been filled.
            if (ApplyToRule)
            {
                SetRuleProperties(sbTop, false);
            }
        }
        /// <summary>
        /// Sets the first window from a wrap as the source window (independent of popups, etc.),
        /// the wrap as the wrapping, and the grille app from that window.
        /// 
        /// The window is checked, because the wrap may not have any windows.
        /// </summary>
        /// <param name="sbTop"></param>
        /// <param name="ApplyToRule"></param>
        protected void SetWindowGAppFromWrap(StringBuilder sbTop, bool ApplyToRule, Version oStandardPKVersion)
        {
            // Same five declarations as the other Set* methods, so script written after any of
            // them can use the same variable names.
            sbTop.AppendLine(m_sIndent + "Dim oWindow As AWindow = Nothing");
            sbTop.AppendLine(m_sIndent + "Dim oWrap As AVSAWrapping = Nothing");
            sbTop.AppendLine(m_sIndent + "Dim ga As AGrilleApp = Nothing");
            sbTop.AppendLine(m_sIndent + "Dim windowSet As AWindowSet = Nothing");
            sbTop.AppendLine(m_sIndent + "Dim windowGroup As AWindowGroup = Nothing");

            // HistoryEnabled is declared only when the standard library version is at or above the
            // fixed threshold, and here it also requires the CanViewQAScriptHistory config.
            if (ApplicationVersioning.VersionGreaterThanOrEqualTo(oStandardPKVersion,
                ApplicationVersioning.CreateVersionFromText("1019.1.0.0")))
            {
                sbTop.AppendLine(m_sIndent + "Dim HistoryEnabled As Boolean = Me.ParadigmPlusAppConfig.CanViewQAScriptHistory AndAlso Me.DebugMode");
            }

            sbTop.AppendLine(m_sIndent + "oWrap = SourceWrap");
            // The wrap may have no windows; in that case oWindow stays Nothing and the whole block
            // below is skipped, leaving ga, windowSet and windowGroup as Nothing.
            sbTop.AppendLine(m_sIndent + "If oWrap.Windows.Count > 0 Then");
            sbTop.AppendLine(m_sIndent + "    oWindow = SourceWrap.Windows.Item(0)");
            sbTop.AppendLine(m_sIndent + "End If");
            sbTop.AppendLine(m_sIndent + "If Not oWindow Is Nothing Then");
            // The grille app line is written inside the Nothing check on oWindow, which is why it
            // carries the extra four spaces.
            if (this.SubUnitConditionUsesUnitGrilles)
            {
                sbTop.AppendLine(m_sIndent + "    ga = oWindow.GetGrilleAppFromThisOrParent()");
            }
            else
            {
                sbTop.AppendLine(m_sIndent + "    ga = oWindow.Grilleapp");
            }
            sbTop.AppendLine(m_sIndent + "    windowSet = oWindow.ParentWindowset");
            sbTop.AppendLine(m_sIndent + "    If Not windowSet Is Nothing Then");
            sbTop.AppendLine(m_sIndent + "        windowGroup = windowSet.ParentWindowGroup");
            sbTop.AppendLine(m_sIndent + "    End If");
            sbTop.AppendLine(m_sIndent + "End If");
            // The rule's window, wrapping and grille app are copied even when oWindow is Nothing,
            // so oRule may end up with Nothing values.
            if (ApplyToRule)
            {
                SetRuleProperties(sbTop, false);
            }
        }
        /// <summary>
        /// Sets the source grille app as the grille app, its window as the window,
        /// and the wrapping from that window.
        /// 
        /// The window is checked, because the grille app may not have a window.
        /// </summary>
        /// <param name="sbTop"></param>
        /// <param name="ApplyToRule"></param>
        protected void SetWindowWrapFromGApp(StringBuilder sbTop, bool ApplyToRule, Version oStandardPKVersion)
        {
            // Header for rules whose source is a grille app. ga comes straight from SourceGA, so
            // the template setting about unit grilles is not consulted here.
            sbTop.AppendLine(m_sIndent + "Dim oWindow As AWindow = Nothing");
            sbTop.AppendLine(m_sIndent + "Dim oWrap As AVSAWrapping = Nothing");
            sbTop.AppendLine(m_sIndent + "Dim ga As AGrilleApp = Nothing");
            sbTop.AppendLine(m_sIndent + "Dim windowSet As AWindowSet = Nothing");
            sbTop.AppendLine(m_sIndent + "Dim windowGroup As AWindowGroup = Nothing");
            sbTop.AppendLine(m_sIndent + "ga = SourceGA");
            // The grille app may have no window; the wrapping and window set are read only after
            // the Nothing check below.
            sbTop.AppendLine(m_sIndent + "oWindow = SourceGA.window");
            // The HistoryEnabled line uses the same version threshold and config check as the
            // wrap-based header.
            if (ApplicationVersioning.VersionGreaterThanOrEqualTo(oStandardPKVersion,
                ApplicationVersioning.CreateVersionFromText("1019.1.0.0")))
            {
                sbTop.AppendLine(m_sIndent + "Dim HistoryEnabled As Boolean = Me.ParadigmPlusAppConfig.CanViewQAScriptHistory AndAlso Me.DebugMode");
            }
            sbTop.AppendLine(m_sIndent + "If Not oWindow Is Nothing Then");
            sbTop.AppendLine(m_sIndent + "    oWrap = oWindow.ParentWrapping");
            sbTop.AppendLine(m_sIndent + "    windowSet = oWindow.ParentWindowset");
            sbTop.AppendLine(m_sIndent + "    If Not windowSet Is Nothing Then");
            sbTop.AppendLine(m_sIndent + "        windowGroup = windowSet.ParentWindowGroup");
            sbTop.AppendLine(m_sIndent + "    End If");
            sbTop.AppendLine(m_sIndent + "End If");

            // Copied whether or not a window was found; with no window only ga is non-Nothing.
            if (ApplyToRule)
            {
                SetRuleProperties(sbTop, false);
            }
        }
        /// <summary>
        /// Sets the first window of the source item as the window,
        /// its wrapping as the wrapping, and the grille app from that window.
        /// 
        /// The window count is checked, because the source item may not have any windows.
        /// </summary>
        /// <param name="sbTop"></param>
        /// <param name="ApplyToRule"></param>
        protected void SetWindowWrapGAppFromCommon(StringBuilder sbTop, bool ApplyToRule)
        {
            // Header for rules whose source exposes a Windows collection through SourceCommon. The
            // first window, if any, supplies the wrapping, grille app and window set.
            sbTop.AppendLine(m_sIndent + "Dim oWindow As AWindow = Nothing");
            sbTop.AppendLine(m_sIndent + "Dim oWrap As AVSAWrapping = Nothing");
            sbTop.AppendLine(m_sIndent + "Dim ga As AGrilleApp = Nothing");
            sbTop.AppendLine(m_sIndent + "Dim windowSet As AWindowSet = Nothing");
            sbTop.AppendLine(m_sIndent + "Dim windowGroup As AWindowGroup = Nothing");
            // The indent is raised inside this If and lowered before its End If, so all dependent
            // lines, including any rule property lines, sit inside the block.
            sbTop.AppendLine(m_sIndent + "If SourceCommon.Windows.Count > 0 Then");
            IncreaseIndent();
            sbTop.AppendLine(m_sIndent + "oWindow = SourceCommon.Windows.Item(0)");
            sbTop.AppendLine(m_sIndent + "oWrap = oWindow.ParentWrapping");
            if (this.SubUnitConditionUsesUnitGrilles)
            {
                sbTop.AppendLine(m_sIndent + "ga = oWindow.GetGrilleAppFromThisOrParent()");
            }
            else
            {
                sbTop.AppendLine(m_sIndent + "ga = oWindow.Grilleapp");
            }
            sbTop.AppendLine(m_sIndent + "windowSet = oWindow.ParentWindowset");
            sbTop.AppendLine(m_sIndent + "If Not windowSet Is Nothing Then");
            sbTop.AppendLine(m_sIndent + "    windowGroup = windowSet.ParentWindowGroup");
            sbTop.AppendLine(m_sIndent + "End If");
            if (ApplyToRule)
            {
                // Because this call is inside the If block, oRule is updated only when
                // SourceCommon has at least one window; otherwise its properties are left as they
                // were.
                SetRuleProperties(sbTop, false);
            }
            DecreaseIndent();
            sbTop.AppendLine(m_sIndent + "End If");
        }
        /// <summary>
        /// Sets the source mull as the mull, the first window of the source item as the window,
        /// its wrapping as the wrapping, and the grille app from that window.
        /// 
        /// The window count is checked, because the source item may not have any windows.
        /// </summary>
        /// <param name="sbTop"></param>
        /// <param name="ApplyToRule"></param>
        protected void SetWindowWrapGAppFromMull(StringBuilder sbTop, bool ApplyToRule)
        {
            // Same as the common-source header, but also declares mull from SourceMull, which
            // stays set even when there are no windows.
            sbTop.AppendLine(m_sIndent + "Dim oWindow As AWindow = Nothing");
            sbTop.AppendLine(m_sIndent + "Dim oWrap As AVSAWrapping = Nothing");
            sbTop.AppendLine(m_sIndent + "Dim ga As AGrilleApp = Nothing");
            sbTop.AppendLine(m_sIndent + "Dim mull As Mull = SourceMull");
            sbTop.AppendLine(m_sIndent + "Dim windowSet As AWindowSet = Nothing");
            sbTop.AppendLine(m_sIndent + "Dim windowGroup As AWindowGroup = Nothing");
            sbTop.AppendLine(m_sIndent + "If SourceCommon.Windows.Count > 0 Then");
            IncreaseIndent();
            sbTop.AppendLine(m_sIndent + "oWindow = SourceCommon.Windows.Item(0)");
            sbTop.AppendLine(m_sIndent + "oWrap = oWindow.ParentWrapping");
            if (this.SubUnitConditionUsesUnitGrilles)
            {
                sbTop.AppendLine(m_sIndent + "ga = oWindow.GetGrilleAppFromThisOrParent()");
            }
            else
            {
                sbTop.AppendLine(m_sIndent + "ga = oWindow.Grilleapp");
            }
            sbTop.AppendLine(m_sIndent + "windowSet = oWindow.ParentWindowset");
            sbTop.AppendLine(m_sIndent + "If Not windowSet Is Nothing Then");
            sbTop.AppendLine(m_sIndent + "    windowGroup = windowSet.ParentWindowGroup");
            sbTop.AppendLine(m_sIndent + "End If");
            if (ApplyToRule)
            {
                // Passing true adds the oRule.Mull assignment; this is the only header that
                // declares the mull variable that assignment refers to.
                SetRuleProperties(sbTop, true);
            }
            DecreaseIndent();
            sbTop.AppendLine(m_sIndent + "End If");
        }
        /// <summary>
        /// Header for rules whose source is a window set. windowSet and windowGroup come directly
        /// from the source, and the first window supplies the rest.
        /// </summary>
        protected void SetVariablesFromWindowSet(StringBuilder sbTop, bool ApplyToRule)
        {
            sbTop.AppendLine(m_sIndent + "Dim oWindow As AWindow = Nothing");
            sbTop.AppendLine(m_sIndent + "Dim oWrap As AVSAWrapping = Nothing");
            sbTop.AppendLine(m_sIndent + "Dim ga As AGrilleApp = Nothing");
            sbTop.AppendLine(m_sIndent + "Dim windowSet As AWindowSet = Nothing");
            sbTop.AppendLine(m_sIndent + "Dim windowGroup As AWindowGroup = Nothing");
            sbTop.AppendLine(m_sIndent + "windowSet = SourceWindowSet");
            sbTop.AppendLine(m_sIndent + "windowGroup = SourceWindowSet.ParentWindowGroup");
            // With no windows in the set, oWindow, oWrap and ga stay Nothing and oRule is not
            // updated, since SetRuleProperties is written inside this block.
            sbTop.AppendLine(m_sIndent + "If SourceWindowSet.Windows.Count > 0 Then");
            IncreaseIndent();
            sbTop.AppendLine(m_sIndent + "oWindow = SourceWindowSet.Windows.Item(0)");
            sbTop.AppendLine(m_sIndent + "oWrap = oWindow.ParentWrapping");
            if (this.SubUnitConditionUsesUnitGrilles)
            {
                sbTop.AppendLine(m_sIndent + "ga = oWindow.GetGrilleAppFromThisOrParent()");
            }
            else
            {
                sbTop.AppendLine(m_sIndent + "ga = oWindow.Grilleapp");
            }
            if (ApplyToRule)
            {
                SetRuleProperties(sbTop, false);
            }
            DecreaseIndent();
            sbTop.AppendLine(m_sIndent + "End If");
        }
        /// <summary>
        /// Header for rules whose source is a window group: it takes the first window set in the
        /// group, then the first window of that set.
        /// </summary>
        protected void SetVariablesFromWindowGroup(StringBuilder sbTop, bool ApplyToRule)
        {
            sbTop.AppendLine(m_sIndent + "Dim oWindow As AWindow = Nothing");
            sbTop.AppendLine(m_sIndent + "Dim oWrap As AVSAWrapping = Nothing");
            sbTop.AppendLine(m_sIndent + "Dim ga As AGrilleApp = Nothing");
            sbTop.AppendLine(m_sIndent + "Dim windowSet As AWindowSet = Nothing");
            sbTop.AppendLine(m_sIndent + "Dim windowGroup As AWindowGroup = Nothing");
            sbTop.AppendLine(m_sIndent + "windowGroup = SourceWindowGroup");
            sbTop.AppendLine(m_sIndent + "If windowGroup.WindowSets.Count > 0 Then");
            sbTop.AppendLine(m_sIndent + "    windowSet = windowGroup.WindowSets.Item(0)");
            sbTop.AppendLine(m_sIndent + "End If");
            // The combined test covers both an empty group (windowSet is still Nothing) and an
            // empty set; AndAlso short-circuits, so Windows is never read on Nothing.
            sbTop.AppendLine(m_sIndent + "If Not windowSet Is Nothing AndAlso windowSet.Windows.Count > 0 Then");
            IncreaseIndent();
            sbTop.AppendLine(m_sIndent + "oWindow = windowSet.Windows.Item(0)");
            sbTop.AppendLine(m_sIndent + "oWrap = oWindow.ParentWrapping");
            if (this.SubUnitConditionUsesUnitGrilles)
            {
                sbTop.AppendLine(m_sIndent + "ga = oWindow.GetGrilleAppFromThisOrParent()");
            }
            else
            {
                sbTop.AppendLine(m_sIndent + "ga = oWindow.Grilleapp");
            }
            if (ApplyToRule)
            {
                SetRuleProperties(sbTop, false);
            }
            DecreaseIndent();
            sbTop.AppendLine(m_sIndent + "End If");
        }
        /// <summary>
        /// Writes the assignments that copy the script's context variables onto oRule. It assumes a
        /// Set* header has already declared oWindow, oWrap and ga, and also mull when
        /// SetMullVariable is true.
        /// </summary>
        protected void SetRuleProperties(StringBuilder sbTop, bool SetMullVariable)
        {
            sbTop.AppendLine(m_sIndent + "oRule.Window = oWindow");
            sbTop.AppendLine(m_sIndent + "oRule.Wrapping = oWrap");
            sbTop.AppendLine(m_sIndent + "oRule.GrilleApp = ga");
            if (SetMullVariable)
            {
                sbTop.AppendLine(m_sIndent + "oRule.Mull = mull");
            }
        }

        /// <summary>
        /// Maps a condition type to its VB operator text through its descriptor attribute. Any
        /// exception during the lookup, for instance a type with no attribute, is swallowed and "="
        /// is returned instead.
        /// </summary>
        protected static string GetConditionTypeCharacter(ConditionTypes SourceType)
        {
            try
            {
                return ConditionTypeDescriptorAttribute.GetAttribute(SourceType).VBDescription;
            }
            catch
            {
            }
            return "=";
        }
        /// <summary>
        /// Wraps the like expression in a VB Not when a negative match is wanted. For example,
        /// isLike false gives "Not (Not String.IsNullOrEmpty(x) AndAlso ...)".
        /// </summary>
        protected static string GetLikeNotLikeCondition(bool isLike, string searchString, string patternString, bool addQuotes)
        {
            if (isLike)
            {
                return GetLikeCondition(searchString, patternString, addQuotes);
            }
            return "Not " + GetLikeCondition(searchString, patternString, addQuotes);
        }
        /// <summary>
        /// Makes a scripted "like" string look like an actual script "like" that will work
        /// </summary>
        /// <param name="searchString"></param>
        /// <param name="patternString"></param>
        /// <returns></returns>
        private static string GetLikeCondition(string searchString, string patternString, bool addQuotes)
        {
            // Turns a '*'/'?' pattern into the cheapest VB test that matches it: a plain emptiness
            // check, an IndexOf, EndsWith, StartsWith or Equals comparison, or a WildCardMatch
            // call when nothing simpler fits. All string comparisons ignore case under the
            // invariant culture.
            string strToUse;
            // When addQuotes is false the pattern is taken to be already quoted, and its first and
            // last characters are removed. For example, "abc*" with its quotes becomes abc*.
            if (!string.IsNullOrEmpty(patternString) && !addQuotes)
            {
                strToUse = patternString.Substring(1, patternString.Length - 2);
            }
            else
            {
                strToUse = patternString;
            }

            // An empty pattern, or a '?' at either end, cannot be expressed with the string
            // methods below, so it goes to WildCardMatch.
            if (string.IsNullOrEmpty(strToUse) || strToUse[0] == '?' || strToUse[strToUse.Length - 1] == '?')
            {
                return "TormeVex.StringHelper.WildCardMatch(" + searchString + ",  " + StringInQuotes(strToUse) + ")";
            }

            // Only interior characters are scanned; a '*' or '?' between the ends also falls back
            // to WildCardMatch. For example, a*c does, while *abc* does not.
            for (int i = 1; i < strToUse.Length - 1; i++)
            {
                if (strToUse[i] == '*' || strToUse[i] == '?')
                    return "TormeVex.StringHelper.WildCardMatch(" + searchString + ",  " + StringInQuotes(strToUse) + ")";
            }

            // From here on, '*' can appear only as the first and/or last character, and the four
            // cases below cover every combination.
            bool bStarting = (strToUse[0] == '*');
            bool bEnding = (strToUse[strToUse.Length - 1] == '*');

            if (bStarting)
            {
                if (strToUse.Length == 1)
                {
                    // A lone "*" matches any non-empty value.
                    return "(Not String.IsNullOrEmpty(" + searchString + "))";
                }
                if (bEnding)
                {
                    // For *abc*, the text between the two stars ("abc") must occur somewhere in
                    // the value, tested with IndexOf >= 0.
                    string sSub = strToUse.Substring(1, strToUse.Length - 2);
                    return "(Not String.IsNullOrEmpty(" + searchString + ") AndAlso " + searchString + ".IndexOf(" + StringInQuotes(sSub) + ", System.StringComparison.InvariantCultureIgnoreCase) >= 0)";
                }
                // For *abc, everything after the leading star ("abc") must end the value.
                string sEnd = strToUse.Substring(1, strToUse.Length - 1);
                return "(Not String.IsNullOrEmpty(" + searchString + ") AndAlso " + searchString + ".EndsWith(" + StringInQuotes(sEnd) + ", System.StringComparison.InvariantCultureIgnoreCase))";
            }

            if (bEnding)
            {
                // For abc*, everything before the trailing star ("abc") must start the value.
                string sStart = strToUse.Substring(0, strToUse.Length - 1);
                return "(Not String.IsNullOrEmpty(" + searchString + ") AndAlso " + searchString + ".StartsWith(" + StringInQuotes(sStart) + ", System.StringComparison.InvariantCultureIgnoreCase))";
            }

            // With no wildcards left, the value must equal the pattern, ignoring case. The
            // emptiness check comes first, so a Nothing value gives False rather than an error.
            return "(Not String.IsNullOrEmpty(" + searchString + ") AndAlso " + StringInQuotes(strToUse) + ".Equals(" + searchString + ", System.StringComparison.InvariantCultureIgnoreCase))";
        }
        /// <summary>
        /// Builds one comparison expression from a condition type, the variable text and the answer
        /// text. Like-style types are routed to the pattern builder with addQuotes false, so
        /// answerPortion is expected to carry its own quotes.
        /// </summary>
        protected static string GenerateSingleConditionComparisonScript(ConditionTypes conditionType, string variablePortion, string answerPortion)
        {
            string sReturnVal = string.Empty;
            switch (conditionType)
            {
                case ConditionTypes.Search:
                case ConditionTypes.Like:
                    return GetLikeNotLikeCondition(true, variablePortion, answerPortion, false);
                case ConditionTypes.DontSearch:
                case ConditionTypes.NotLike:
                    return GetLikeNotLikeCondition(false, variablePortion, answerPortion, false);
                case ConditionTypes.ExcludeZero:
                    // Exclude types append a zero test after the answer. For example, with "x" and
                    // "5" the template gives "x <op> 5 = 0", where <op> is the operator looked up
                    // for the type.
                    sReturnVal = "{0} " + GetConditionTypeCharacter(conditionType) + " {1} = 0";
                    break;
                case ConditionTypes.ExcludeNotZero:
                    sReturnVal = "{0} " + GetConditionTypeCharacter(conditionType) + " {1} <> 0";
                    break;
                default:
                    // For plain types, variable "x", answer "5" and an operator of "=" give "x =
                    // 5".
                    sReturnVal = "{0} " + GetConditionTypeCharacter(conditionType) + " {1}";
                    break;
            }
            return String.Format(sReturnVal, variablePortion, answerPortion);
        }
        #endregion

        #region common Methods

        /// <summary>
        /// Reads the application and standard library versions from the data access layer, and
        /// builds the generation parameters from the standard version, so it must run before
        /// anything reads ScriptGenerationParameters.
        /// </summary>
        private void SetFunctionalityContext()
        {
            m_sAppVersion = _dataAccess.DBAppVersion;
            m_sStdPKVersion = _dataAccess.StandardPKVersion;
            ScriptGenerationParameters = new ScriptGenerationParameters(m_sStdPKVersion);

            bool isAssembly;
            // The out value isAssembly is received but not kept; only the returned flag is stored.
            this.UsesDynamicNFRCRatingsTable = _dataAccess.UseDynamicNFRCRatings(out isAssembly);
        }
        /// <summary>
        /// Produces an AND-joined IsVisible test on the variable, so it can be chained after other
        /// condition terms.
        /// </summary>
        private string GenerateSingleCondtionVisibilityCheck(ScriptVariable qv)
        {
            return AND_SCRIPT + "IsVisible(" + qv.FullVariableName + ")";
        }

        /// <summary>
        /// Get the SubUnitConditionUsesUnitGrilles value from the template.  
        /// Custom code needs to make sure it grabs the right grille app for subunits.
        /// </summary>
        protected bool SubUnitConditionUsesUnitGrilles
        {
            // The template setting is read on first access and cached in the nullable field, so
            // the data access layer is queried at most once per generator instance.
            get
            {
                if (!_subUnitConditionUsesUnitGrilles.HasValue)
                {
                    _subUnitConditionUsesUnitGrilles = _dataAccess.GetTemplateSettings().SubUnitConditionUsesUnitGrilles;
                }
                return _subUnitConditionUsesUnitGrilles.Value;
            }
        }

        /// <summary>
        /// Generates just the action portion of a QA type of filter
        /// </summary>
        /// <param name="sb"></param>
        /// <param name="ruleDef"></param>
        private void GenerateFilterAction(StringBuilder sb, RuleDefinition ruleDef, Version oStandardPKVersion)
        {
            // The rule description comment is written before any check, so it appears even when
            // the action is None or an exception follows.
            sb.AppendLine(GetDescriptionAsMultiLineCommment(ruleDef));
            if (ruleDef.ActionInformation.Action == SRActions.None)
            {
                return;
            }
            // A custom action takes priority over the target question, and is rejected outright
            // when the libraries do not support custom functions, rather than writing a call that
            // cannot run.
            if (ruleDef.ActionInformation.CustomAction != null)
            {
                if (!SupportsCustomFunctions())
                {
                    throw new NotSupportedException("Custom action functions are not supported by your version of the standard PK libraries. Contact FENMERO for updated libraries. (rule ID " + ruleDef.RuleID.ToString() + ")");
                }
                // The custom action is called by its quoted name, followed by the parameter list
                // held in m_sCustomActionParams.
                sb.Append(m_sIndent + "CustomAction(" + StringInQuotes(ruleDef.ActionInformation.CustomAction.Name));
                sb.AppendLine(", " + m_sCustomActionParams + ")");
                return;
            }
            else if (ruleDef.ActionInformation.RuleLookup != null && ruleDef.ActionInformation.Action != SRActions.GetQuestion)
            {
                //this isn't totally consistent, but there's already a huge divergence from how we treat rule lookups 
                // in a filter rule vs. a question rule (in a filter rule, the target is a specific question or answer in each,
                // whereas with a QuestionRule, the target is a differently-named entity in each).
                GenerateRuleLookup(sb, ruleDef.ActionInformation.RuleLookup, ruleDef, oStandardPKVersion);
                return;
            }

            // Only actions that reach this point need a target question; its absence is reported
            // with the rule ID so the bad rule can be found.
            if (ruleDef.ActionInformation.TargetQuestion == null)
            {
                throw new ApplicationException("One of the filter rules does not have a target question. Rule ID = " + ruleDef.RuleID.ToString());
            }
            
            // Question-answer targets and grille targets are written by different methods; a None
            // type and any other type each raise their own error.
            switch (ruleDef.ActionInformation.TargetQuestion.Type)
            {
                case SimpleRuleQuestionTypes.WindowQuestion:
                case SimpleRuleQuestionTypes.WrappingQuestion:
                case SimpleRuleQuestionTypes.GrilleAppQuestion:
                    GenerateFilterActionForQA(sb, ruleDef, oStandardPKVersion);
                    break;
                case SimpleRuleQuestionTypes.GrilleApp:
                case SimpleRuleQuestionTypes.GrillePattern:
                    GenerateFilterActionForGrille(sb, ruleDef, oStandardPKVersion);
                    break;
                case SimpleRuleQuestionTypes.None:
                    throw new ApplicationException("One of the filter rules does not have a target question group, question, answer, grille app, or grille pattern. Rule ID = " + ruleDef.RuleID.ToString());
                default:
                    throw new NotImplementedException("Script generation does not handle filter actions for target type " + ruleDef.ActionInformation.TargetQuestion.Type.ToString() + ".  Rule ID = " + ruleDef.RuleID.ToString());
            }
        }
        /// <summary>
        /// Writes the script that shows or hides either all grille apps or patterns of oWindow, or
        /// a single one, and then logs the change in the QA script history.
        /// </summary>
        private void GenerateFilterActionForGrille(StringBuilder sb, RuleDefinition ruleDef, Version oStandardPKVersion)
        {
            string sList;
            // The synthetic question exists only to describe the change in the history log; its
            // group and question names stand in for a real QA question.
            SimpleRuleQuestion ruleQuestion = new SimpleRuleQuestion();
            ruleQuestion.Type = ruleDef.ActionInformation.TargetQuestion.Type;
            ruleQuestion.GroupName = "Grilles";
            ruleQuestion.AnswerValue = ruleDef.ActionInformation.TargetQuestion.AnswerValue;
            if (ruleDef.ActionInformation.TargetQuestion.Type == SimpleRuleQuestionTypes.GrilleApp)
            {
                sList = ".AllGrilleApps";
                ruleQuestion.QuestionName = "Grille Type";
            }
            else
            {
                sList = ".AllGrillePatterns";
                ruleQuestion.QuestionName = "Grille Pattern";
            }
            bool bVisible;
            // Only Disallow (hide) and Allow or AllowByDefault (show) are meaningful for grilles;
            // any other action throws, naming the rule ID.
            switch (ruleDef.ActionInformation.Action)
            {
                case SRActions.Disallow: bVisible = false;                             
                    break;
                case SRActions.Allow:
                case SRActions.AllowByDefault: bVisible = true;                             
                    break;
                default:
                    throw new NotImplementedException("Script generation does not handle action " + ruleDef.ActionInformation.Action.ToString() + " for grille app or pattern filtering rules. Rule ID = " + ruleDef.RuleID.ToString());
            }

            // An answer value of "-1" selects every item in the list rather than a single one.
            if (ruleDef.ActionInformation.TargetQuestion.AnswerValue == "-1")
            {
                //run through all the grille apps
                sb.AppendLine(m_sIndent + "If Not oWindow Is Nothing Then");
                sb.AppendLine(m_sIndent + "    Dim iCount As Integer");
                sb.AppendLine(m_sIndent + "    For iCount = 0 To oWindow" + sList + ".Count - 1");
                // bool.ToString gives "True" or "False", which are also the VB literals, so the
                // value can be written directly into the script.
                sb.AppendLine(m_sIndent + "        oWindow" + sList + "(iCount).Visible = " + bVisible.ToString());
                sb.AppendLine(m_sIndent + "    Next");
                sb.AppendLine(m_sIndent + "End If");
                ruleQuestion.AnswerName = "All Grille Answers";
            }
            else
            {//just do the one grille app
                sb.AppendLine(m_sIndent + "If Not oWindow Is Nothing Then");
                sb.Append(m_sIndent + "    oWindow" + sList);
                // The answer value is written into the call as raw text, not quoted, so it has to
                // already be a valid VB argument.
                sb.AppendLine(".SetVisible(" + bVisible.ToString() + ", " + ruleDef.ActionInformation.TargetQuestion.AnswerValue + ")");
                sb.AppendLine(m_sIndent + "End If");
                ruleQuestion.AnswerName = ruleDef.ActionInformation.TargetQuestion.AnswerValue;

            }
            // The history entry records show or hide to match bVisible, using the window variable
            // as its target.
            if (bVisible)
            {
                AddQAScriptHistoryLogEntry(sb, ruleQuestion, ruleDef.RuleID, QAHISTORYACTIONS_SHOW, VAR_WINDOW, oStandardPKVersion);
            }
            else
            {
                AddQAScriptHistoryLogEntry(sb, ruleQuestion, ruleDef.RuleID, QAHISTORYACTIONS_HIDE, VAR_WINDOW, oStandardPKVersion);
            }
        }
        #endregion
    }
}
