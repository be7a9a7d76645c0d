/*
 * Emits VB script text into a StringBuilder for the rule lookup tables and setting actions of
 * simple rules. The lookup routines first write statements that load the script temporaries
 * fTmpWidth and fTmpHeight from unit, glass, window-group or named dimension values. They then
 * write a DataAccess lookup call, guarded by those sizes, that leaves its result in sTmp. The
 * setting-action routines read sTmp, or a fixed answer stored on the rule, and write code that
 * sets the target question's answer and adds a history log entry. Every emitted line starts with
 * the shared m_sIndent, and the routines set the Used flag on the script variables they reference.
 */
using System;
using System.Text;

using ZALDETIA.Versioning;
using WeltaRiaEditor.Data;
using ZALDETIA.PKToolsBusinessLogic.ExpressionEngine;

namespace WeltaRiaEditor.PKScriptGenerator
{
    internal partial class SimpleRuleScriptGenerator
    {
        #region Generate routines - other classes derived from this one may override the default behavior in these methods

        /// <summary>
        /// Returns the text of a script expression that yields the dimension value a lookup column
        /// points at, and flags that dimension's value variable as used. It throws when the
        /// column's question does not resolve to a dimension. For Decimal dimensions the expression
        /// is wrapped so that it produces a string.
        /// </summary>
        protected string GetRuleLookupColumnDimensionValue(RuleLookup rl, RuleLookupColumn rlc)
        {
            DimensionVariable dv = FindOrCreateDimension(rlc.SRQ, false, true);
            // A null result means no dimension variable exists for the column's question, so
            // generation stops here instead of emitting a reference to a variable that does not
            // exist.
            if (dv == null)
            {
                throw new ApplicationException("Rule lookup " + rl.Name + " does not specify a dimension");
            }
            else
            {
                DimensionValueVariable dvv = dv.ValueVariable;
                dvv.Used = true;
                string val;
                val = dvv.FullVariableName;
                // Round-trip ("R") formatting with the invariant culture gives the same text in
                // every locale. For example, 2.5 becomes "2.5" and never "2,5", and the value is
                // not rounded.
                if (dv.QuestionConditionType == QuestionConditionTypes.Decimal)
                    val += ".ToString(\"R\", System.Globalization.CultureInfo.InvariantCulture)";

                return val;
            }
        }

        /// <summary>
        /// Writes a two-dimensional lookup: load fTmpWidth and fTmpHeight, reset sTmp, then call
        /// the lookup only when both sizes are positive. The rule definition's action lookup type
        /// decides whether extra arguments are passed.
        /// </summary>
        private void GenerateRuleLookupDim(StringBuilder sb, RuleLookup rl, RuleDefinition rd)
        {
            // The calculation dimension assigns both temporaries first. The explicit main/compare
            // dimensions below are written afterwards, so when both IDs are set their values
            // overwrite the calculated ones in the emitted script.
            if (rl.CalcDimension != CustomCalculationDimensions.None)
                GenerateCalculationDimension(sb, rl.CalcDimension, rd);

            // depending on the calcultion dimension, a dimensional lookup may require both width and height parameters, but
            // only have one dimension specified in the rule lookup thereby indicating the other dimension is implied from
            // the calculation dimension
            if (rl.MainDimensionID != Guid.Empty && rl.CompareDimensionID != Guid.Empty)
            {
                GenerateDimLookupWindowDimensions(sb, rl.MainDimension, rl.CompareDimension);
            }

            // Limitation lookups call LookupLimitationDimAttr with a height-first rounding
            // argument. Every other use type goes to LookupDimAttrBestFit in the else branch.
            if (rl.UseType == RuleLookupUseTypes.LimitationDimensionLookup)
            {
                // For limitation lookups sTmp is reset beforehand. When either dimension is
                // zero, sTmp stays empty.
                sb.AppendLine(m_sIndent + "sTmp = " + StringInQuotes(""));
                // Both sizes must be positive. For example, width 0 and height 30 skip the call,
                // and sTmp keeps the empty string assigned just above.
                sb.AppendLine(m_sIndent + "If fTmpWidth > 0 AndAlso fTmpHeight > 0 Then");
                sb.Append(m_sIndent + "    sTmp = DataAccess.LookupLimitationDimAttr(" + StringInQuotes(rl.Name));
                sb.Append(", " + StringInQuotes(rl.GroupID.ToString()) +  ", fTmpWidth");
                sb.Append(", fTmpHeight, WeltaRia.Data.PricingReturnCodes.NoRound, WeltaRia.Data.RoundFirst.Height");
                // Only a Direct lookup type on the rule's action adds the trailing True argument.
                // Any other type uses the shorter call.
                if (rd.ActionInformation.RuleLookup.LookupType == RuleLookupTypes.Direct)
                {
                    sb.Append(", True");
                }                
                sb.AppendLine(")");
                sb.AppendLine(m_sIndent + "End If");
            }
            else
            {
                // Same guard and reset as the limitation branch, but without a rounding-order
                // argument.
                sb.AppendLine(m_sIndent + "sTmp = " + StringInQuotes(""));
                sb.AppendLine(m_sIndent + "If fTmpWidth > 0 AndAlso fTmpHeight > 0 Then");
                sb.Append(m_sIndent + "    sTmp = DataAccess.LookupDimAttrBestFit(" + StringInQuotes(rl.Name));
                sb.Append(", " + StringInQuotes(rl.GroupID.ToString()) +  ", fTmpWidth");
                sb.AppendLine(", fTmpHeight, WeltaRia.Data.PricingReturnCodes.NoRound)");
                sb.AppendLine(m_sIndent + "End If");
            }

            // All three temporaries are read or written by the emitted code, so each one is
            // flagged.
            m_TmpHeight.Used = true;
            m_TmpWidth.Used = true;
            m_TmpStr.Used = true;
        }

        /// <summary>
        /// Writes a one-dimensional range lookup. The value comes from a standard calculation or a
        /// custom calculation and ends up in fTmpWidth, and the lookup passes 0.0F as the height.
        /// </summary>
        private void GenerateRuleLookupRange(StringBuilder sb, RuleLookup rl, RuleDefinition rd, Version oStandardPKVersion)
        {
            SimpleRule sr = rd.ConditionInformation;
            // A standard calculation takes precedence over a custom calculation ID. If neither is
            // set, the lookup has no source value and a NotImplementedException is thrown.
            if (rl.StandardCalculation != StandardCalculations.NotSet)
                GenerateCustomCalculationStandardValue(sb, rl.StandardCalculation, rd);
            else if (rl.CustomCalculationID != 0)
            {
                // Custom calculations need the standard PK version to be at least the version
                // given here. Anything older throws instead of generating code.
                if (ApplicationVersioning.VersionGreaterThanOrEqualTo(oStandardPKVersion, ApplicationVersioning.CreateVersionFromText("3.5.1017.4")))
                {
                    // A null calculation or a non-positive ID means the lookup still refers to a
                    // custom calculation record that is gone.
                    if(rl.CustomCalculation == null || rl.CustomCalculation.ID <= 0)
                    {
                        throw new ApplicationException(String.Format("The custom calculation used for range lookup table {0} no longer exists.", rl.Name));
                    }

                    // The custom calculation's generated code is inserted ahead of the lookup
                    // call, built from the rule's condition information.
                    sb.Append(GenerateSingleCustomCalculation(sr, rl.CustomCalculation, true, true).ToString());
                }
                else
                    throw new ApplicationException("Custom calculations cannot be generated for standard PK before PK version 1017.4. Please update your standard PK to this version or later, or remove the custom calculations from your rules.");
            
            }
            else
                throw new NotImplementedException(String.Format("The variable used for range lookup table {0} is not recognized.", rl.Name));

            // sTmp is reset first, so a width that is zero or negative leaves it empty. The action
            // code that follows tests for exactly that.
            sb.AppendLine(m_sIndent + "sTmp = " + StringInQuotes(""));
            sb.AppendLine(m_sIndent + "If fTmpWidth > 0 Then");
            sb.Append(m_sIndent + "    sTmp = DataAccess.LookupDimAttr(" + StringInQuotes(rl.Name));
            sb.Append(", " + StringInQuotes(rl.GroupID.ToString()) + ", fTmpWidth");
            sb.Append(", 0.0F, WeltaRia.Data.PricingReturnCodes.NoRound, Data.RoundFirst.Width");
            // if we are supposed to return the limitation grille, we need to call this version of LookupDimAttr,
            // which will return the limitation grill if no rule lookup table value exists for a given dimension
            if (rd.ActionInformation.RuleLookup.LookupType == RuleLookupTypes.Range && rl.UseType == RuleLookupUseTypes.LimitationDimensionLookup)
                sb.Append(", String.Empty, True");
            sb.AppendLine(")");
            sb.AppendLine(m_sIndent + "End If");

            m_TmpWidth.Used = true;
            m_TmpStr.Used = true;
        }

        /// <summary>
        /// Looks up a question's order through data access by the question's type, using the
        /// matching query for window, wrapping or application questions. Any other type returns 0.
        /// </summary>
        private int GetQuestionOrderFromSimpleRuleQuestion(SimpleRuleQuestion oSRQ)
        {
            int nQuestionOrder = 0;
            switch (oSRQ.Type)
            {
                case SimpleRuleQuestionTypes.Window:
                    nQuestionOrder = _dataAccess.GetWindowQuestionOrder(oSRQ.QuestionID);
                    break;
                case SimpleRuleQuestionTypes.Wrapping:
                    nQuestionOrder = _dataAccess.GetWrappingQuestionOrder(oSRQ.QuestionID);
                    break;
                case SimpleRuleQuestionTypes.Application:
                    nQuestionOrder = _dataAccess.GetGrilleAppQuestionOrder(oSRQ.QuestionID);
                    break;
            }
            return nQuestionOrder;
        }

        /// <summary>
        /// Writes code that loads fTmpHeight from MainDimension and fTmpWidth from
        /// CompareDimension. Nothing is emitted when either dimension is null.
        /// </summary>
        protected void GenerateDimLookupWindowDimensions(StringBuilder sb, RecordIdAndName MainDimension, RecordIdAndName CompareDimension)
        {
            if (MainDimension != null && CompareDimension != null)
            {
                // Without unit grilles, both sizes come from the context variable's Dimensions
                // collection by backend name. Each is reset to 0 first, so a missing dimension
                // stays 0 and the positive-size guard of the lookup skips the call.
                if (!SubUnitConditionUsesUnitGrilles)
                {
                    // fTmpWidth must be a dimension-defining question in the same group
                    // as the side we're processing
                    
                    m_UnitOrSubunitVariables.Used = true;
                    sb.AppendLine(m_sIndent + "fTmpWidth = 0");
                    sb.AppendLine(m_sIndent + "fTmpHeight = 0");

                    sb.AppendLine(m_sIndent + "If " + m_UnitOrSubunitVariables.ContextVariable.FullVariableName +
                        ".Dimensions.DimensionExists(" + 
                        StringInQuotes(MainDimension.BackendName) +
                        ") Then");
                    sb.AppendLine(m_sIndent + "    fTmpHeight = " + m_UnitOrSubunitVariables.ContextVariable.FullVariableName +
                        ".Dimensions.GetDimensionValue(" + 
                        StringInQuotes(MainDimension.BackendName) +
                        ")");
                    sb.AppendLine(m_sIndent + "End If");
                
                    sb.AppendLine(m_sIndent + "If " + m_UnitOrSubunitVariables.ContextVariable.FullVariableName +
                        ".Dimensions.DimensionExists(" +
                        StringInQuotes(CompareDimension.BackendName) +
                        ") Then");
                    sb.AppendLine(m_sIndent + "    fTmpWidth = " + m_UnitOrSubunitVariables.ContextVariable.FullVariableName +
                        ".Dimensions.GetDimensionValue(" + 
                        StringInQuotes(CompareDimension.BackendName) +
                        ")");
                    sb.AppendLine(m_sIndent + "End If");
                }
                else
                {
                    // With unit grilles, each dimension is read through its own value variable,
                    // found or created as a Decimal grille dimension. No existence check or reset
                    // to 0 is emitted in this branch.
                    DimensionValueVariable dv = FindOrCreateDimension(MainDimension.ID,
                        MainDimension.BackendName,
                        SimpleRuleQuestionTypes.Grille,
                        QuestionConditionTypes.Decimal, false, true).ValueVariable;
                    dv.Used = true;

                    sb.AppendLine(m_sIndent + "fTmpHeight = " + dv.FullVariableName);

                    dv = FindOrCreateDimension(CompareDimension.ID,
                        CompareDimension.BackendName,
                        SimpleRuleQuestionTypes.Grille,
                        QuestionConditionTypes.Decimal, false, true).ValueVariable;
                    dv.Used = true;

                    sb.AppendLine(m_sIndent + "fTmpWidth = " + dv.FullVariableName);
                }

            }
        }

        /// <summary>
        /// Writes code that fills fTmpWidth and fTmpHeight from the chosen calculation dimension.
        /// Any value without a case throws, including None, which GenerateRuleLookupDim filters out
        /// before calling.
        /// </summary>
        protected void GenerateCalculationDimension(StringBuilder sb, CustomCalculationDimensions ccd, RuleDefinition rd)
        {
            switch (ccd)
            {
                case CustomCalculationDimensions.UnitSizes:
                    m_UnitOrSubunitVariables.Used = true;
                    // When sub-unit conditions use unit grilles, the sizes come from the context's
                    // main window rather than from the context object itself.
                    if (SubUnitConditionUsesUnitGrilles)
                    {
                        sb.AppendLine(m_sIndent + "fTmpWidth = " + m_UnitOrSubunitVariables.ContextVariable.FullVariableName + ".GetMainWindow().Width");
                        sb.AppendLine(m_sIndent + "fTmpHeight = " + m_UnitOrSubunitVariables.ContextVariable.FullVariableName + ".GetMainWindow().Height");
                    }
                    else
                    {
                        sb.AppendLine(m_sIndent + "fTmpWidth = " + m_UnitOrSubunitVariables.ContextVariable.FullVariableName + ".Width");
                        sb.AppendLine(m_sIndent + "fTmpHeight = " + m_UnitOrSubunitVariables.ContextVariable.FullVariableName + ".Height");
                    }
                    break;
                // Uses the first glass in the glass list. Both sizes are reset to 0 first, so an
                // empty list leaves 0 and the later lookup guard skips the call.
                case CustomCalculationDimensions.GlassSizes:
                    sb.AppendLine(m_sIndent + "fTmpWidth = 0.0F");
                    sb.AppendLine(m_sIndent + "fTmpHeight = 0.0f");

                    ScriptVariable sv = m_UnitOrSubunitVariables.FindVariable(VAR_GLASS_LIST);
                    sv.Used = true;
                    sb.AppendLine(m_sIndent + "If " + sv.FullVariableName + ".Count > 0 Then");
                    sb.AppendLine(m_sIndent + "    fTmpWidth = " + sv.FullVariableName + "(0).Width");
                    sb.AppendLine(m_sIndent + "    fTmpHeight = " + sv.FullVariableName + "(0).Height");
                    sb.AppendLine(m_sIndent + "End If");
                    break;
                // Window group width and height come from the window group variables, not from the
                // unit or sub-unit context.
                case CustomCalculationDimensions.WindowGroupSizes:
                    ScriptVariable svWGWidth = m_WindowGroupVariables.FindVariable(VAR_WGWIDTH);
                    svWGWidth.Used = true;
                    sb.AppendLine(m_sIndent + "fTmpWidth = " + svWGWidth.FullVariableName);

                    ScriptVariable svWGHeight = m_WindowGroupVariables.FindVariable(VAR_WGHEIGHT);
                    svWGHeight.Used = true;
                    sb.AppendLine(m_sIndent + "fTmpHeight = " + svWGHeight.FullVariableName);
                    break;
                default:
                    throw new NotImplementedException("This calculation dimension has not been implemented for the dimensional lookups");
            }
        }

        /// <summary>
        /// Writes code that puts one standard calculation value into fTmpWidth for a range lookup.
        /// Heights and areas go into that same variable because range lookups read only the width.
        /// </summary>
        private void GenerateCustomCalculationStandardValue(StringBuilder sb, StandardCalculations sc, RuleDefinition rd)
        {
            // Emitted before anything else, so a calculation without a case below, or an empty
            // glass list, leaves 0. This line is appended even when the rule type check then
            // throws.
            sb.AppendLine(m_sIndent + "fTmpWidth = 0.0F");

            // No need to support these standard calculations except in rules that actually use them
            if (RuleDefinition.RuleTypeSupportsCustomCalculationLookupTables(rd.RuleType))
            {
                switch (sc)
                {
                    // The call dimensions are read by name with a default of 0.0F, so a missing
                    // dimension yields 0 instead of failing. With unit grilles the main window's
                    // dimensions are used.
                    case StandardCalculations.DesignCallWidth:
                    case StandardCalculations.CallHeight:
                        m_UnitOrSubunitVariables.Used = true;
                        sb.Append(m_sIndent + "fTmpWidth = " + m_UnitOrSubunitVariables.ContextVariable.FullVariableName);
                        if(SubUnitConditionUsesUnitGrilles)
                            sb.Append(".GetMainWindow()");

                        if(sc == StandardCalculations.DesignCallWidth)
                            sb.AppendLine(".Dimensions.GetDimensionValue(CommonConstants.CallWidthDimensionName, 0.0F)");
                        else
                            sb.AppendLine(".Dimensions.GetDimensionValue(CommonConstants.CallHeightDimensionName, 0.0F)");
                        break;
                    // GetMainWindow is inserted only for the window sizes when grilles are in use.
                    // Unit sizes are always read directly from the context variable.
                    case StandardCalculations.WindowWidth:
                    case StandardCalculations.WindowHeight:
                    case StandardCalculations.UnitWidth:
                    case StandardCalculations.UnitHeight:
                        m_UnitOrSubunitVariables.Used = true;
                        sb.Append(m_sIndent + "fTmpWidth = " + m_UnitOrSubunitVariables.ContextVariable.FullVariableName);
                        if(SubUnitConditionUsesUnitGrilles)
                        {
                            if(sc == StandardCalculations.WindowWidth 
                                || sc == StandardCalculations.WindowHeight)
                            {
                                sb.Append(".GetMainWindow()");
                            }
                        }

                        if (sc == StandardCalculations.WindowWidth || 
                            sc == StandardCalculations.UnitWidth)
                            sb.AppendLine(".Width");
                        else
                            sb.AppendLine(".Height");
                        break;
                    // Reads the first glass in the list, inside a Count check so that an empty
                    // list keeps the 0 written above.
                    case StandardCalculations.GlassWidth:
                    case StandardCalculations.GlassHeight:
                        ScriptVariable sv = m_UnitOrSubunitVariables.FindVariable(VAR_GLASS_LIST);
                        sv.Used = true;
                        sb.AppendLine(m_sIndent + "If " + sv.FullVariableName + ".Count > 0 Then");
                        sb.Append(m_sIndent + "    fTmpWidth = " + sv.FullVariableName + "(0)");
                        if (sc == StandardCalculations.GlassWidth)
                            sb.AppendLine(".Width");
                        else
                            sb.AppendLine(".Height");
                        sb.AppendLine(m_sIndent + "End If");
                        break;
                    // Each of these calculations picks one SharedLibrary function, which the
                    // emitted code calls with the context variable and the first glass, guarded by
                    // the list count.
                    case StandardCalculations.SubWindowsGlassArea:
                    case StandardCalculations.SubWindowsPlenumArea:
                    case StandardCalculations.SubWindowsGlassFrontArea:
                    case StandardCalculations.SubWindowsGlassRearArea:
                    case StandardCalculations.SubWindowsGlassPerimeter:
                    case StandardCalculations.SubWindowsGlassSquareTotalPerimeter:
                        string sCalc = string.Empty;
                        switch(sc)
                        {
                            case StandardCalculations.SubWindowsGlassArea:
                                sCalc = "SharedLibrary.GetNumberOfLites(";
                                break;
                            case StandardCalculations.SubWindowsPlenumArea:
                                sCalc = "SharedLibrary.GetNumberOfLitesRectangle(";
                                break;
                            case StandardCalculations.SubWindowsGlassFrontArea:
                                sCalc = "SharedLibrary.GetNumberOfLitesRadius(";
                                break;
                            case StandardCalculations.SubWindowsGlassRearArea:
                                sCalc = "SharedLibrary.GetNumberOfLitesSpoke(";
                                break;
                            case StandardCalculations.SubWindowsGlassPerimeter:
                                sCalc = "SharedLibrary.GetNumberOfLitesGothic(";
                                break;
                            case StandardCalculations.SubWindowsGlassSquareTotalPerimeter:
                                sCalc = "SharedLibrary.GetNumberOfLitesSpider(";
                                break;
                        }

                        ScriptVariable sv2 = m_UnitOrSubunitVariables.FindVariable(VAR_GLASS_LIST);
                        sv2.Used = true;   
                        sb.AppendLine(m_sIndent + "If " + sv2.FullVariableName + ".Count > 0 Then");
                        sb.AppendLine(m_sIndent + "    fTmpWidth = " + sCalc + 
                                                            m_UnitOrSubunitVariables.ContextVariable.FullVariableName + ", " + sv2.FullVariableName + "(0))");
                        sb.AppendLine(m_sIndent + "End If");
                        break;
                    // The window group variable is chosen by the calculation: width for
                    // WindowGroupWidth, height otherwise.
                    case StandardCalculations.WindowGroupWidth:
                    case StandardCalculations.WindowGroupHeight:
                        ScriptVariable svWG = m_WindowGroupVariables.FindVariable((sc == StandardCalculations.WindowGroupWidth) ? VAR_WGWIDTH : VAR_WGHEIGHT);
                        svWG.Used = true;
                        sb.AppendLine(m_sIndent + "fTmpWidth = " + svWG.FullVariableName);
                        break;
                }
            }
            else
                throw new NotSupportedException("Standard Calculations are not supported for Rule Lookups used in this rule type.");
        }

        /// <summary>
        /// Writes the code for a setting rule. The rule description comment is always emitted
        /// first, even when the action is None and nothing else follows. A custom action takes
        /// precedence over the target question; otherwise the target question's type decides the
        /// generator.
        /// </summary>
        private void GenerateSettingAction(StringBuilder sb, RuleDefinition ruleDef, Version oStandardPKVersion)
        {
            sb.AppendLine(GetDescriptionAsMultiLineCommment(ruleDef));

            if (ruleDef.ActionInformation.Action == SRActions.None)
                return;

            if (ruleDef.ActionInformation.CustomAction != null)
            {
                // Custom actions are called with the shared m_sCustomActionParams argument text.
                // When the standard libraries lack custom functions, generation stops with an
                // error.
                if (!SupportsCustomFunctions())
                    throw new NotSupportedException("Custom action functions are not supported by your version of the standard PK libraries. Contact FENMERO for updated libraries. (rule ID " + ruleDef.RuleID.ToString() + ")");

                sb.Append(m_sIndent + "CustomAction(");
                sb.Append(StringInQuotes(ruleDef.ActionInformation.CustomAction.Name));
                sb.AppendLine(", " + m_sCustomActionParams + ")");
                return;
            }

            if (ruleDef.ActionInformation.TargetQuestion == null)
                throw new ApplicationException("One of the setting rules does not have a target question. Rule ID = " + ruleDef.RuleID.ToString());

            switch (ruleDef.ActionInformation.TargetQuestion.Type)
            {
                case SimpleRuleQuestionTypes.Window:
                case SimpleRuleQuestionTypes.Wrapping:
                case SimpleRuleQuestionTypes.Application:
                    GenerateSettingActionForQA(sb, ruleDef, oStandardPKVersion);
                    break;
                case SimpleRuleQuestionTypes.UnitGrille:
                    GenerateSettingActionForQA(sb, ruleDef, oStandardPKVersion);
                    break;
                // A target type of None is an error. The two dimension target types emit nothing
                // beyond the description comment.
                case SimpleRuleQuestionTypes.None:
                    throw new ApplicationException("One of the setting rules does not have a target question group or question. Rule ID = " + ruleDef.RuleID.ToString());
                case SimpleRuleQuestionTypes.WindowDimension:
                case SimpleRuleQuestionTypes.WrappingDimension:
                    break;
                default:
                    throw new NotImplementedException("Script generation does not handle setting actions for target type " + ruleDef.ActionInformation.TargetQuestion.Type.ToString() + ".  Rule ID = " + ruleDef.RuleID.ToString());
            }
        }

        /// <summary>
        /// Same preamble as GenerateSettingAction, but every target question type goes to
        /// GenerateSettingActionForAnswerOverride without a type dispatch.
        /// </summary>
        private void GenerateOverrideAnswerAction(StringBuilder sb, RuleDefinition ruleDef, Version oStandardPKVersion)
        {
            sb.AppendLine(GetDescriptionAsMultiLineCommment(ruleDef));

            if (ruleDef.ActionInformation.Action == SRActions.None)
                return;

            if (ruleDef.ActionInformation.CustomAction != null)
            {
                if (!SupportsCustomFunctions())
                    throw new NotSupportedException("Custom action functions are not supported by your version of the standard PK libraries. Contact FENMERO for updated libraries. (rule ID " + ruleDef.RuleID.ToString() + ")");

                sb.Append(m_sIndent + "CustomAction(");
                sb.Append(StringInQuotes(ruleDef.ActionInformation.CustomAction.Name));
                sb.AppendLine(", " + m_sCustomActionParams + ")");
                return;
            }

            if (ruleDef.ActionInformation.TargetQuestion == null)
                throw new ApplicationException("One of the setting rules does not have a target question. Rule ID = " + ruleDef.RuleID.ToString());

            GenerateSettingActionForAnswerOverride(sb, ruleDef, oStandardPKVersion);
        }

        /// <summary>
        /// Writes the code that sets one target question. The first of these that applies is used:
        /// a rule lookup (answer taken from sTmp), a fixed AnswerName, then a fixed AnswerValue.
        /// When none applies, no script lines are written.
        /// </summary>
        private void GenerateSettingActionForQA(StringBuilder sb, RuleDefinition ruleDef, Version oStandardPKVersion)
        {
            string sWindow;
            // The variable name chosen here is passed only to the history log entries: wrapping
            // for WrappingActivation rules and window for every other rule type.
            if( ruleDef.RuleType == SimpleRuleTypes.WrappingActivation )
            {
                sWindow = VAR_WRAP;
            }
            else
            {
                sWindow = VAR_WINDOW;
            }

            // The question list variable is resolved first because the question variable is found
            // or created inside that list.
            QuestionListVariable qlv = FindOrCreateQuestionList(ruleDef.ActionInformation.TargetQuestion);

            QuestionVariable<Guid> qv = FindOrCreateQuestion(ruleDef.ActionInformation.TargetQuestion, qlv);

            if (ruleDef.ActionInformation.RuleLookupTableID > 0 && ruleDef.ActionInformation.RuleLookup != null)
            {
                GenerateRuleLookup(sb, ruleDef.ActionInformation.RuleLookup, ruleDef, oStandardPKVersion);

                // The emitted guard skips everything when the question is absent from the list or
                // when the lookup left sTmp empty, for example when a size was 0.
                sb.AppendLine(m_sIndent + "If Not " + qv.FullVariableName + " Is Nothing Andalso sTmp <> String.Empty Then");
                IncreaseIndent();
                // Condition types other than Combo, Text and Decimal produce this guard with an
                // empty body.
                switch (ruleDef.ActionInformation.TargetQuestion.QuestionConditionType)
                {
                    // The answer is set only when the current backend name differs from sTmp, so
                    // an unchanged answer is not set again. The history entry is written after the
                    // inner End If, so it runs whenever the outer guard passes.
                    case QuestionConditionTypes.Combo:
                        sb.AppendLine(m_sIndent + "If " + qv.FullVariableName + ".CurrentAnswerBackendName <> sTmp Then");
                        sb.AppendLine(m_sIndent + INDENT_ONCE + qv.FullVariableName + ".SetCurrentAnswerByAnswerNameAndAnsweredBy(sTmp,AnsweredBy.Code)");
                        AppendReturnValueForSingleQASettingRule(sb, qv, INDENT_ONCE);
                        sb.AppendLine(m_sIndent + "End If");
                        AddQAScriptHistoryLogEntry(sb, ruleDef.ActionInformation.TargetQuestion, ruleDef.RuleID, QAHISTORYACTIONS_INITIALSET, sWindow, oStandardPKVersion, VAR_TMPSTR, null);
                        break;
                    case QuestionConditionTypes.Text:
                        // Besides an unchanged value, one fixed marker string returned in sTmp
                        // also leaves the text answer untouched.
                        sb.AppendLine(m_sIndent + "If " + qv.FullVariableName + ".CurrentStringValue <> sTmp AndAlso sTmp <> " + StringInQuotes("NoValueNV123") + " Then");
                        sb.AppendLine(m_sIndent + INDENT_ONCE + qv.FullVariableName + ".SetCurrentStringValueAndAnsweredBy ( sTmp, AnsweredBy.Code )");
                        AppendReturnValueForSingleQASettingRule(sb, qv, INDENT_ONCE);
                        sb.AppendLine(m_sIndent + "End If");
                        AddQAScriptHistoryLogEntry(sb, ruleDef.ActionInformation.TargetQuestion, ruleDef.RuleID, QAHISTORYACTIONS_INITIALSET, sWindow, oStandardPKVersion, null, VAR_TMPSTR);
                        break;
                    case QuestionConditionTypes.Decimal:
                        _tempSingle.Used = true;
                        // sTmp is parsed as a float with the invariant culture into tempSingle.
                        // Text that cannot be parsed leaves the question unchanged. For example,
                        // "12.5" parses to 12.5 in any locale, while "12,5" fails.
                        sb.AppendLine(m_sIndent + "If (Single.TryParse(sTmp, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, tempSingle) AndAlso " + qv.FullVariableName + ".CurrentFloatValue <> tempSingle) Then");
                        IncreaseIndent();
                        sb.AppendLine(m_sIndent + qv.FullVariableName + ".SetCurrentFloatValueAndAnsweredBy (tempSingle, AnsweredBy.Code )");
                        AppendReturnValueForSingleQASettingRule(sb, qv, string.Empty);
                        DecreaseIndent();
                        sb.AppendLine(m_sIndent + "End If");
                        AddQAScriptHistoryLogEntry(sb, ruleDef.ActionInformation.TargetQuestion, ruleDef.RuleID, QAHISTORYACTIONS_INITIALSET, sWindow, oStandardPKVersion, null, VAR_TMPSTR);
                        break;
                }
                DecreaseIndent();
                sb.AppendLine(m_sIndent + "End If");
            }
            else if (ruleDef.ActionInformation.TargetQuestion.AnswerName != null && ruleDef.ActionInformation.TargetQuestion.AnswerName.Length > 0)
            {
                // The generated guard compares the current backend name with the rule's fixed
                // answer, so the answer is set only when it differs.
                sb.AppendLine(m_sIndent + "If Not " + qv.FullVariableName + " Is Nothing AndAlso " + qv.FullVariableName + ".CurrentAnswerBackendName <> " + StringInQuotes(ruleDef.ActionInformation.TargetQuestion.AnswerName) + " Then");
                IncreaseIndent();
                // Only OverrideAnswer is handled. A non-Combo target produces a guard with an
                // empty body, and any other action throws.
                if (ruleDef.ActionInformation.Action == SRActions.OverrideAnswer)
                {
                    if (ruleDef.ActionInformation.TargetQuestion.QuestionConditionType == QuestionConditionTypes.Combo)
                    {
                        sb.AppendLine(m_sIndent + qv.FullVariableName + ".SetCurrentAnswerByAnswerNameAndAnsweredBy(" + StringInQuotes(ruleDef.ActionInformation.TargetQuestion.AnswerName) + ", AnsweredBy.Code)");
                        AppendReturnValueForSingleQASettingRule(sb, qv, string.Empty);
                        AddQAScriptHistoryLogEntry(sb, ruleDef.ActionInformation.TargetQuestion, ruleDef.RuleID, QAHISTORYACTIONS_INITIALSET, sWindow, oStandardPKVersion, null, null);
                    }
                }
                else
                {
                    throw new NotImplementedException("Script generation does not handle action " + ruleDef.ActionInformation.Action.ToString() + " for answer filtering rules. Rule ID = " + ruleDef.RuleID.ToString());
                }
                DecreaseIndent();
                sb.AppendLine(m_sIndent + "End If");
            }
            else if (ruleDef.ActionInformation.TargetQuestion.AnswerValue != null && ruleDef.ActionInformation.TargetQuestion.AnswerValue.Length > 0)
            {
                // Unlike the AnswerName branch, this guard checks only that the question exists.
                // The value comparisons are emitted per condition type inside it.
                sb.AppendLine(m_sIndent + "If Not " + qv.FullVariableName + " Is Nothing Then");
                IncreaseIndent();
                if (ruleDef.ActionInformation.Action == SRActions.OverrideAnswer)
                {
                    switch (ruleDef.ActionInformation.TargetQuestion.QuestionConditionType)
                    {
                        case QuestionConditionTypes.Text:
                            sb.AppendLine(m_sIndent + "If " + qv.FullVariableName + ".CurrentStringValue <> " + StringInQuotes(ruleDef.ActionInformation.TargetQuestion.AnswerValue) + " Then");
                            sb.AppendLine(m_sIndent + INDENT_ONCE + qv.FullVariableName + ".SetCurrentStringValueAndAnsweredBy (" + StringInQuotes(ruleDef.ActionInformation.TargetQuestion.AnswerValue) + ", AnsweredBy.Code )");
                            AppendReturnValueForSingleQASettingRule(sb, qv, INDENT_ONCE);
                            sb.AppendLine(m_sIndent + "End If");
                            AddQAScriptHistoryLogEntry(sb, ruleDef.ActionInformation.TargetQuestion, ruleDef.RuleID, QAHISTORYACTIONS_INITIALSET, sWindow, oStandardPKVersion, null, null);
                            break;
                        case QuestionConditionTypes.Decimal:
                            // AnswerValue is inserted unquoted as a numeric literal, so it must
                            // already be valid VB numeric text with '.' as the decimal separator,
                            // such as 3.25. Otherwise the generated script will not compile.
                            sb.AppendLine(m_sIndent + "If " + qv.FullVariableName + ".CurrentFloatValue <> " + ruleDef.ActionInformation.TargetQuestion.AnswerValue + " Then");
                            sb.AppendLine(m_sIndent + INDENT_ONCE + qv.FullVariableName + ".SetCurrentFloatValueAndAnsweredBy (" + ruleDef.ActionInformation.TargetQuestion.AnswerValue + ", AnsweredBy.Code )");
                            AppendReturnValueForSingleQASettingRule(sb, qv, INDENT_ONCE);
                            sb.AppendLine(m_sIndent + "End If");
                            AddQAScriptHistoryLogEntry(sb, ruleDef.ActionInformation.TargetQuestion, ruleDef.RuleID, QAHISTORYACTIONS_INITIALSET, sWindow, oStandardPKVersion, null, null);
                            break;
                    }
                }
                else
                {
                    throw new NotImplementedException("Script generation does not handle action " + ruleDef.ActionInformation.Action.ToString() + " for answer filtering rules. Rule ID = " + ruleDef.RuleID.ToString());
                }
                DecreaseIndent();
                sb.AppendLine(m_sIndent + "End If");
            }

        }

        #endregion
    }
}
