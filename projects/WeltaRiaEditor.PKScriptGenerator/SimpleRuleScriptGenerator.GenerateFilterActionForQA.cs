/*
 * Generates Visual Basic-style script text for filtering-rule actions and for the lookup tables
 * those rules use, appending every line to a shared StringBuilder at the current m_sIndent.
 * GenerateFilterActionForQA treats the rule's target as one of three shapes: a question group, an
 * answer, or a single question. For each shape it writes an If Not … Is Nothing block and, for
 * most actions, a QA history log entry. Question targets first call GenerateRuleLookup, which
 * picks a generator by lookup type. Attribute lookups on filtering rules become either combination
 * filtering or GenerateRuleLookupAttr, whose composite keys feed DataAccess.LookupAttribute into
 * the temporary string that SetAsDefault reads. Every IncreaseIndent is paired with a
 * DecreaseIndent before End If, and Used flags and iRuleCombinationCounter are state shared with
 * the rest of the generator.
 */
using System;

namespace WeltaRiaEditor.PKScriptGenerator
{
    partial class SimpleRuleScriptGenerator
    {
        #region Window Filtering Functions
        /// <summary>
        /// Generates script for a standard PK filter rule where the Target question is either a question, answer, or question group
        /// </summary>
        /// <param name="sb">The Script StringBuilder</param>
        /// <param name="ruleDef">The RuleDefinition to generate the script for</param>
        private void GenerateFilterActionForQA(System.Text.StringBuilder sb, RuleDefinition ruleDef, System.Version oStandardPKVersion)
        {
            // ANY ACTIONS THAT EXIST IN THIS FUNCTION NEED TO EXIST IN BOTH IsWindowFilteringRule and IsWrapFilteringRule, if they should be generated for wrap pages.

            // Find the group
            QuestionListVariable oActionQL = FindOrCreateQuestionList(ruleDef.ActionInformation.TargetQuestion);
            // Find the question
            QuestionVariable<System.Guid> oActionQ = FindOrCreateQuestion(ruleDef.ActionInformation.TargetQuestion, oActionQL, true, true);

            // If we don't have a question that means we have a question group
            if ((oActionQ == null) && (ruleDef.ActionInformation.RuleLookup == null))
            {
                // This branch runs only when FindOrCreateQuestion returned no question and the
                // rule has no lookup, so the target is treated as a whole question group. The
                // group variable is flagged Used because the emitted block names it.
                oActionQL.Used = true;
                // The emitted If Not … Is Nothing guard makes the generated script skip the action
                // when the group object is absent at run time instead of failing on it.
                sb.AppendLine(m_sIndent + "If Not " + oActionQL.FullVariableName + " Is Nothing Then");
                IncreaseIndent();

                // Lock and Unlock write only the bulk lock call and add no history entry. Each
                // show or hide variant also logs one entry, with the context taken from RuleType:
                // Wrap gives VAR_WRAP and any other rule type gives VAR_WINDOW.
                switch (ruleDef.ActionInformation.Action)
                {
                    case SRActions.Lock:
                        sb.AppendLine(m_sIndent + oActionQL.FullVariableName + ".Questions.LockAllQuestions(True)");
                        break;
                    case SRActions.Unlock:
                        sb.AppendLine(m_sIndent + oActionQL.FullVariableName + ".Questions.LockAllQuestions(False)");
                        break;
                    case SRActions.Hide:
                        sb.AppendLine(m_sIndent + oActionQL.FullVariableName + ".Questions.HideAllQuestions()");
                        if (ruleDef.RuleType == SimpleRuleTypes.Wrap)
                        {
                            AddQAScriptHistoryLogEntry(sb, ruleDef.ActionInformation.TargetQuestion, ruleDef.RuleID, QAHISTORYACTIONS_HIDE, VAR_WRAP, oStandardPKVersion);
                        }
                        else
                        {
                            AddQAScriptHistoryLogEntry(sb, ruleDef.ActionInformation.TargetQuestion, ruleDef.RuleID, QAHISTORYACTIONS_HIDE, VAR_WINDOW, oStandardPKVersion);
                        }
                        break;
                    case SRActions.Show:
                        sb.AppendLine(m_sIndent + oActionQL.FullVariableName + ".Questions.ShowAllQuestions()");
                        if (ruleDef.RuleType == SimpleRuleTypes.Wrap)
                        {
                            AddQAScriptHistoryLogEntry(sb, ruleDef.ActionInformation.TargetQuestion, ruleDef.RuleID, QAHISTORYACTIONS_SHOW, VAR_WRAP, oStandardPKVersion);
                        }
                        else
                        {
                            AddQAScriptHistoryLogEntry(sb, ruleDef.ActionInformation.TargetQuestion, ruleDef.RuleID, QAHISTORYACTIONS_SHOW, VAR_WINDOW, oStandardPKVersion);
                        }
                        break;
                    // The show line is written before the lock line. The combined action is logged
                    // only as QAHISTORYACTIONS_SHOW, and the lock part has no entry of its own.
                    case SRActions.ShowAndLock:
                        sb.AppendLine(m_sIndent + oActionQL.FullVariableName + ".Questions.ShowAllQuestions()");
                        sb.AppendLine(m_sIndent + oActionQL.FullVariableName + ".Questions.LockAllQuestions(True)");
                        if (ruleDef.RuleType == SimpleRuleTypes.Wrap)
                        {
                            AddQAScriptHistoryLogEntry(sb, ruleDef.ActionInformation.TargetQuestion, ruleDef.RuleID, QAHISTORYACTIONS_SHOW, VAR_WRAP, oStandardPKVersion);
                        }
                        else
                        {
                            AddQAScriptHistoryLogEntry(sb, ruleDef.ActionInformation.TargetQuestion, ruleDef.RuleID, QAHISTORYACTIONS_SHOW, VAR_WINDOW, oStandardPKVersion);
                        }
                        break;
                    case SRActions.ShowAndUnlock:
                        sb.AppendLine(m_sIndent + oActionQL.FullVariableName + ".Questions.ShowAllQuestions()");
                        sb.AppendLine(m_sIndent + oActionQL.FullVariableName + ".Questions.LockAllQuestions(False)");
                        if (ruleDef.RuleType == SimpleRuleTypes.Wrap)
                        {
                            AddQAScriptHistoryLogEntry(sb, ruleDef.ActionInformation.TargetQuestion, ruleDef.RuleID, QAHISTORYACTIONS_SHOW, VAR_WRAP, oStandardPKVersion);
                        }
                        else
                        {
                            AddQAScriptHistoryLogEntry(sb, ruleDef.ActionInformation.TargetQuestion, ruleDef.RuleID, QAHISTORYACTIONS_SHOW, VAR_WINDOW, oStandardPKVersion);
                        }
                        break;
                    default:
                        {
                            // Any action not listed, such as SetAsDefault or SetInitialValue, has
                            // no group form here and throws with the rule ID in the message.
                            throw new NotImplementedException("Script generation does not handle action " + ruleDef.ActionInformation.Action.ToString() + " for question group filtering rules. Rule ID = " + ruleDef.RuleID.ToString());
                        }
                }

                // The indent is lowered before End If so the closing line lines up with its If.
                // The return keeps the answer and question branches below from also writing code
                // for this rule.
                DecreaseIndent();
                sb.AppendLine(m_sIndent + "End If");
                return;
            }

            // If we don't have a rule lookup and we do have an answer name, then they want to filter an answer 
            // We don't have to worry about checking to find out what type of rule it is, because if there's no lookup and there's 
            // an answer that means it's an answer filtering rule
            if (((ruleDef.ActionInformation.TargetQuestion != null) && (!string.IsNullOrEmpty(ruleDef.ActionInformation.TargetQuestion.AnswerName))) && (ruleDef.ActionInformation.RuleLookup == null))
            {
                // oActionQ cannot be null here. The group branch already returned whenever the
                // question was null with no lookup, and this branch also requires that there is no
                // lookup. A non-empty AnswerName on the target marks the rule as an answer rule.
                sb.AppendLine(m_sIndent + "If Not " + oActionQ.FullVariableName + " Is Nothing Then");
                IncreaseIndent();

                switch (ruleDef.ActionInformation.Action)
                {
                    // Answer actions can only change visibility, the default answer, or the
                    // initial value. Show and ShowAndUnlock write the same SetVisible(True, …)
                    // line, because answers cannot be disabled (see the Lock case below).
                    case SRActions.Hide:
                        sb.AppendLine(m_sIndent + oActionQ.FullVariableName + ".Answers.SetVisible(False, " + StringInQuotes(ruleDef.ActionInformation.TargetQuestion.AnswerName) + ")");
                        if (ruleDef.RuleType == SimpleRuleTypes.Wrap)
                        {
                            AddQAScriptHistoryLogEntry(sb, ruleDef.ActionInformation.TargetQuestion, ruleDef.RuleID, QAHISTORYACTIONS_HIDE, VAR_WRAP, oStandardPKVersion);
                        }
                        else
                        {
                            AddQAScriptHistoryLogEntry(sb, ruleDef.ActionInformation.TargetQuestion, ruleDef.RuleID, QAHISTORYACTIONS_HIDE, VAR_WINDOW, oStandardPKVersion);
                        }
                        break;
                    case SRActions.Show:
                    case SRActions.ShowAndUnlock:
                        sb.AppendLine(m_sIndent + oActionQ.FullVariableName + ".Answers.SetVisible(True, " + StringInQuotes(ruleDef.ActionInformation.TargetQuestion.AnswerName) + ")");
                        if (ruleDef.RuleType == SimpleRuleTypes.Wrap)
                        {
                            AddQAScriptHistoryLogEntry(sb, ruleDef.ActionInformation.TargetQuestion, ruleDef.RuleID, QAHISTORYACTIONS_SHOW, VAR_WRAP, oStandardPKVersion);
                        }
                        else
                        {
                            AddQAScriptHistoryLogEntry(sb, ruleDef.ActionInformation.TargetQuestion, ruleDef.RuleID, QAHISTORYACTIONS_SHOW, VAR_WINDOW, oStandardPKVersion);

                        }
                        break;
                    case SRActions.SetAsDefault:
                        // The default answer here is the target's AnswerName as a quoted literal.
                        // In the question branch it is the lookup result held in sTmp.
                        sb.AppendLine(m_sIndent + oActionQ.FullVariableName + ".DefaultAnswer = " +  StringInQuotes(ruleDef.ActionInformation.TargetQuestion.AnswerName));
                        if (ruleDef.RuleType == SimpleRuleTypes.Wrap)
                        {
                            AddQAScriptHistoryLogEntry(sb, ruleDef.ActionInformation.TargetQuestion, ruleDef.RuleID, QAHISTORYACTIONS_SETDEFAULTANSWER, VAR_WRAP, oStandardPKVersion);
                        }
                        else
                        {
                            AddQAScriptHistoryLogEntry(sb, ruleDef.ActionInformation.TargetQuestion, ruleDef.RuleID, QAHISTORYACTIONS_SETDEFAULTANSWER, VAR_WINDOW, oStandardPKVersion);
                        }
                        break;
                    case SRActions.Lock:
                    case SRActions.ShowAndLock:
                        // Lock and ShowAndLock are rejected for answers, and the message names
                        // both the answer and the rule ID.
                        throw new NotImplementedException("A rule is attempting to use action " + ruleDef.ActionInformation.Action.ToString() + " on answer " + ruleDef.ActionInformation.TargetQuestion.AnswerName + ". You cannot disable answers, only change their visibility. Rule ID = " + ruleDef.RuleID.ToString());
                    // The setter is chosen from the target's QuestionConditionType. Quantity
                    // passes the quoted AnswerValue, while Text and Answer pass the quoted
                    // AnswerName. Each marks the value as answered by code and then emits rc =
                    // True. No line is emitted inside the If block for any other condition type.
                    case SRActions.SetInitialValue:
                        switch (ruleDef.ActionInformation.TargetQuestion.QuestionConditionType)
                        {
                            case QuestionConditionTypes.Quantity:
                                sb.AppendLine(m_sIndent + oActionQ.FullVariableName + ".SetCurrentFloatValueAndAnsweredBy ( " + StringInQuotes(ruleDef.ActionInformation.TargetQuestion.AnswerValue) + ", AnsweredBy.Code )");
                                sb.AppendLine(m_sIndent + "rc = True");
                                if (ruleDef.RuleType == SimpleRuleTypes.Wrap)
                                {
                                    AddQAScriptHistoryLogEntry(sb, ruleDef.ActionInformation.TargetQuestion, ruleDef.RuleID, QAHISTORYACTIONS_INITIALSET, VAR_WRAP, oStandardPKVersion);
                                }
                                else
                                {
                                    AddQAScriptHistoryLogEntry(sb, ruleDef.ActionInformation.TargetQuestion, ruleDef.RuleID, QAHISTORYACTIONS_INITIALSET, VAR_WINDOW, oStandardPKVersion);
                                }
                                break;
                            case QuestionConditionTypes.Text:
                                sb.AppendLine(m_sIndent + oActionQ.FullVariableName + ".SetCurrentStringValueAndAnsweredBy ( " + StringInQuotes(ruleDef.ActionInformation.TargetQuestion.AnswerName) + ", AnsweredBy.Code )");
                                sb.AppendLine(m_sIndent + "rc = True");
                                if (ruleDef.RuleType == SimpleRuleTypes.Wrap)
                                {
                                    AddQAScriptHistoryLogEntry(sb, ruleDef.ActionInformation.TargetQuestion, ruleDef.RuleID, QAHISTORYACTIONS_INITIALSET, VAR_WRAP, oStandardPKVersion);
                                }
                                else
                                {
                                    AddQAScriptHistoryLogEntry(sb, ruleDef.ActionInformation.TargetQuestion, ruleDef.RuleID, QAHISTORYACTIONS_INITIALSET, VAR_WINDOW, oStandardPKVersion);
                                }
                                break;
                            case QuestionConditionTypes.Answer:
                                sb.AppendLine(m_sIndent + oActionQ.FullVariableName + ".SetCurrentAnswerAndAnsweredBy (" + StringInQuotes(ruleDef.ActionInformation.TargetQuestion.AnswerName) + ", AnsweredBy.Code)");
                                sb.AppendLine(m_sIndent + "rc = True");
                                if (ruleDef.RuleType == SimpleRuleTypes.Wrap)
                                {
                                    AddQAScriptHistoryLogEntry(sb, ruleDef.ActionInformation.TargetQuestion, ruleDef.RuleID, QAHISTORYACTIONS_INITIALSET, VAR_WRAP, oStandardPKVersion);
                                }
                                else
                                {
                                    AddQAScriptHistoryLogEntry(sb, ruleDef.ActionInformation.TargetQuestion, ruleDef.RuleID, QAHISTORYACTIONS_INITIALSET, VAR_WINDOW, oStandardPKVersion);
                                }
                                break;
                        }
                        break;
                    default:
                        {
                            throw new NotImplementedException("Script generation does not handle action " + ruleDef.ActionInformation.Action.ToString() + " for answer filtering rules. Rule ID = " + ruleDef.RuleID.ToString());
                        }
                }

                DecreaseIndent();
                sb.AppendLine(m_sIndent + "End If");
                return;
            }

            // This path runs when the rule has a lookup, or when it has no answer name. The lookup
            // script is written before the If block so its result is already in sTmp when the
            // SetAsDefault case reads it. GenerateRuleLookup writes nothing unless the rule has a
            // positive RuleLookupTableID and a lookup.
            GenerateRuleLookup(sb, ruleDef.ActionInformation.RuleLookup, ruleDef, oStandardPKVersion);
            sb.AppendLine(m_sIndent + "If Not " + oActionQ.FullVariableName + " Is Nothing Then");
            IncreaseIndent();

            // A single question gets its Locked and Visible properties set directly instead of the
            // group's bulk calls. As in the group branch, Lock and Unlock add no history entry.
            switch (ruleDef.ActionInformation.Action)
            {
                case SRActions.Lock:
                    sb.AppendLine(m_sIndent + oActionQ.FullVariableName + ".Locked = True");
                    break;
                case SRActions.Unlock:
                    sb.AppendLine(m_sIndent + oActionQ.FullVariableName + ".Locked = False");
                    break;
                case SRActions.Hide:
                    sb.AppendLine(m_sIndent + oActionQ.FullVariableName + ".Visible = False");
                    if (ruleDef.RuleType == SimpleRuleTypes.Wrap)
                    {
                        AddQAScriptHistoryLogEntry(sb, ruleDef.ActionInformation.TargetQuestion, ruleDef.RuleID, QAHISTORYACTIONS_HIDE, VAR_WRAP, oStandardPKVersion);
                    }
                    else
                    {
                        AddQAScriptHistoryLogEntry(sb, ruleDef.ActionInformation.TargetQuestion, ruleDef.RuleID, QAHISTORYACTIONS_HIDE, VAR_WINDOW, oStandardPKVersion);
                    }
                    break;
                case SRActions.Show:
                    sb.AppendLine(m_sIndent + oActionQ.FullVariableName + ".Visible = True");
                    if (ruleDef.RuleType == SimpleRuleTypes.Wrap)
                    {
                        AddQAScriptHistoryLogEntry(sb, ruleDef.ActionInformation.TargetQuestion, ruleDef.RuleID, QAHISTORYACTIONS_SHOW, VAR_WRAP, oStandardPKVersion);
                    }
                    else
                    {
                        AddQAScriptHistoryLogEntry(sb, ruleDef.ActionInformation.TargetQuestion, ruleDef.RuleID, QAHISTORYACTIONS_SHOW, VAR_WINDOW, oStandardPKVersion);
                    }
                    break;
                // ShowAndLock sets Visible before Locked. Like ShowAndUnlock, it is logged only as
                // a show action.
                case SRActions.ShowAndLock:
                    sb.AppendLine(m_sIndent + oActionQ.FullVariableName + ".Visible = True");
                    sb.AppendLine(m_sIndent + oActionQ.FullVariableName + ".Locked = True");
                    if (ruleDef.RuleType == SimpleRuleTypes.Wrap)
                    {
                        AddQAScriptHistoryLogEntry(sb, ruleDef.ActionInformation.TargetQuestion, ruleDef.RuleID, QAHISTORYACTIONS_SHOW, VAR_WRAP, oStandardPKVersion);
                    }
                    else
                    {
                        AddQAScriptHistoryLogEntry(sb, ruleDef.ActionInformation.TargetQuestion, ruleDef.RuleID, QAHISTORYACTIONS_SHOW, VAR_WINDOW, oStandardPKVersion);
                    }
                    break;
                case SRActions.ShowAndUnlock:
                    sb.AppendLine(m_sIndent + oActionQ.FullVariableName + ".Visible = True");
                    sb.AppendLine(m_sIndent + oActionQ.FullVariableName + ".Locked = False");
                    if (ruleDef.RuleType == SimpleRuleTypes.Wrap)
                    {
                        AddQAScriptHistoryLogEntry(sb, ruleDef.ActionInformation.TargetQuestion, ruleDef.RuleID, QAHISTORYACTIONS_SHOW, VAR_WRAP, oStandardPKVersion);
                    }
                    else
                    {
                        AddQAScriptHistoryLogEntry(sb, ruleDef.ActionInformation.TargetQuestion, ruleDef.RuleID, QAHISTORYACTIONS_SHOW, VAR_WINDOW, oStandardPKVersion);
                    }
                    break;
                // The DefaultAnswer = sTmp line is written only when a lookup exists, but the
                // history entry is written either way. Its two extra arguments pass the text
                // "String.Empty" and VAR_TMPSTR to the log entry.
                case SRActions.SetAsDefault:
                    if (ruleDef.ActionInformation.RuleLookup != null)
                    {
                        sb.AppendLine(m_sIndent + oActionQ.FullVariableName + ".DefaultAnswer = sTmp");
                    }
                    if(ruleDef.RuleType == SimpleRuleTypes.Wrap)
                    {
                        AddQAScriptHistoryLogEntry(sb, ruleDef.ActionInformation.TargetQuestion, ruleDef.RuleID, QAHISTORYACTIONS_SETDEFAULTANSWER, VAR_WRAP, oStandardPKVersion, "String.Empty", VAR_TMPSTR);
                    }
                    else
                    {
                        AddQAScriptHistoryLogEntry(sb, ruleDef.ActionInformation.TargetQuestion, ruleDef.RuleID, QAHISTORYACTIONS_SETDEFAULTANSWER, VAR_WINDOW, oStandardPKVersion, "String.Empty", VAR_TMPSTR);
                    }
                    break;
                default:
                    {
                        // SetInitialValue is handled only for answer targets. Here it, and any
                        // other action not listed, throws with the rule ID.
                        throw new NotImplementedException("Script generation does not handle action " + ruleDef.ActionInformation.Action.ToString() + " for question filtering rules. Rule ID = " + ruleDef.RuleID.ToString());
                    }
            }
            DecreaseIndent();
            sb.AppendLine(m_sIndent + "End If");



        }

        /// <summary>
        /// Generate the script for a lookup table whether it be for a list pricing rule, a quantity pricing rule or for list component pricing
        /// </summary>
        /// <param name="sb">StringBuilder the script is begin generated to</param>
        /// <param name="rl">the lookup table we're generating the script for</param>
        /// <param name="rd">the rule we're generating the lookup script for</param>
        protected void GenerateRuleLookup(System.Text.StringBuilder sb, RuleLookup rl, RuleDefinition rd, System.Version oStandardPKVersion)
        {
            // The guard tests the rule's own ActionInformation table ID and lookup, not rl. For
            // nested lookups passed in from GenerateRuleLookupAttr, the test therefore still
            // depends on the outer rule. For example, a RuleLookupTableID of 0 writes nothing even
            // when rl is set.
            if (rd.ActionInformation.RuleLookupTableID > 0 && rd.ActionInformation.RuleLookup != null)
            {
                // The generator is chosen from rl.LookupType. Dimensional and Range lookups have
                // their own generators, and Attribute lookups also depend on the rule type and
                // action.
                switch (rl.LookupType)
                {
                    case RuleLookupTypes.Dimensional:
                        GenerateRuleLookupDim(sb, rl, rd);
                        break;
                    case RuleLookupTypes.Attribute:
                        { 
                        switch (rd.RuleType)
                        {
                            // These three rule types are the filtering rules. Every other rule
                            // type always uses the attribute generator, whatever its action or the
                            // standard PK version.
                            case SimpleRuleTypes.MainWindowFiltering:
                            case SimpleRuleTypes.Wrap:
                            case SimpleRuleTypes.SubunitFiltering:
                                // filtering rules
                                // If rd.ActionInformation.Action == SRActions.SetAsDefault, generate it as the lookup table 3.5 generation and not the "Rule Combination" generation
                                if (rd.ActionInformation.Action == SRActions.SetAsDefault)
                                {
                                    GenerateRuleLookupAttr(sb, rl, rd, oStandardPKVersion);
                                }
                                else
                                {
                                    // Non-default filtering actions need combination filtering.
                                    // That is written only when VersionGreaterThanOrEqualTo
                                    // accepts oStandardPKVersion against 3.5.1017.4; otherwise an
                                    // ApplicationException asks for a newer standard PK or for the
                                    // table to be removed.
                                    if (ZALDETIA.Versioning.ApplicationVersioning.VersionGreaterThanOrEqualTo(oStandardPKVersion, ZALDETIA.Versioning.ApplicationVersioning.CreateVersionFromText("3.5.1017.4")))
                                    {
                                        GenerateRuleCombinationFiltering(sb, rl, rd);
                                    }
                                    else
                                    {
                                        throw new System.ApplicationException("Question filtering tables cannot be generated for standard PK before PK version 1017.4. Please update your standard PK to this version or later, or remove the question filtering table from your filtering rules.");
                                    }
                                }
                                break;
                            default:
                                // other comparison style rules
                                GenerateRuleLookupAttr(sb, rl, rd, oStandardPKVersion);
                                break;
                        }
                    }
                        break;
                    case RuleLookupTypes.Range:
                        GenerateRuleLookupRange(sb, rl, rd, oStandardPKVersion);
                        break;
                    // A lookup whose type is None is rejected with its name in the message. A type
                    // outside the listed values raises NotImplementedException instead.
                    case RuleLookupTypes.None:
                        throw new ApplicationException("Lookup table " + rl.Name + " does not have a lookup type");
                    default:
                        throw new NotImplementedException("Unrecognized rule lookup type " + rl.LookupType.ToString());
                }
                
                return;
            }
        }

        /// <summary>
        /// Writes script that builds a list of CombinationQuestionInfo entries, one per lookup
        /// column, then calls QuestionCombinationFiltering with the window, a wrap reference, the
        /// lookup's GroupID and that list. Unlike the attribute generator, it writes nothing to the
        /// temporary string, so it has no value for SetAsDefault to read.
        /// </summary>
        private void GenerateRuleCombinationFiltering(System.Text.StringBuilder sb, RuleLookup rl, RuleDefinition rd)
        {
            string tempStr = string.Empty;
            // The counter suffix gives each call its own pair of declared names, because Visual
            // Basic rejects a second Dim of the same name in one scope. For example, a counter of
            // 3 yields lCombinationQuestions3 and oTempCombQA3, and the next call uses 4.
            string tempListVar = "lCombinationQuestions" + iRuleCombinationCounter.ToString();
            string tempQAVar = "oTempCombQA" + iRuleCombinationCounter.ToString();
            sb.AppendLine(m_sIndent + "Dim " + tempListVar + " As New System.Collections.Generic.List(Of CombinationQuestionInfo)");
            sb.AppendLine(m_sIndent + "Dim " + tempQAVar + " As New CombinationQuestionInfo()");
            // The counter is advanced only after both names are built, so the declarations and
            // every later reference in this call share one suffix.
            iRuleCombinationCounter++;
            foreach (RuleLookupColumn item in rl.Columns)
            {
                SimpleRuleQuestion question = item.SRQ;
                // Need to add to our list of combination questions that we pass to the ScriptEntryPoints
                sb.AppendLine(m_sIndent + tempQAVar + " = New CombinationQuestionInfo()");
                sb.AppendLine(m_sIndent + "With " + tempQAVar);
                // This line is started with Append and left open. The switch below finishes it
                // with the enum member, so a Wrap question yields ".QuestionSource =
                // QAFilteringType.Wrapping". Any type other than Window, Wrap or GrilleApp throws.
                sb.Append(m_sIndent + "    .QuestionSource = QAFilteringType.");
                switch (question.Type)
                {
                    case SimpleRuleQuestionTypes.Window:
                        {
                            sb.AppendLine("Window");
                            break;
                        }
                    case SimpleRuleQuestionTypes.Wrap:
                        {
                            sb.AppendLine("Wrapping");
                            break;
                        }
                    case SimpleRuleQuestionTypes.GrilleApp:
                        {
                            sb.AppendLine("GrilleApp");
                            break;
                        }
                    default:
                        {
                            throw new System.ApplicationException("Rule Lookup filtering does not support this question type");
                        }    
                }
                sb.AppendLine(m_sIndent + "    .QuestionName = " + StringInQuotes(question.QuestionName));
                // The question order comes from GetQuestionOrderFromSimpleRuleQuestion and is
                // written as a plain number, while the name is quoted as a string.
                sb.AppendLine(m_sIndent + "    .QuestionOrder = " + GetQuestionOrderFromSimpleRuleQuestion(question).ToString());
                sb.AppendLine(m_sIndent + "End With");
                sb.AppendLine(m_sIndent + tempListVar + ".Add(" + tempQAVar + ")");
            }

            sb.Append(m_sIndent + "QuestionCombinationFiltering(New QACombinationFilterParams(");
            // The wrap argument defaults to the window's ParentWrapping. wrapProps.oWrap is used
            // only if the wrap variables are already flagged Used when this method runs, so
            // flagging them later does not change this line.
            tempStr = "winProps.oWindow.ParentWrapping";
            if (m_WrapVariables.Used)
            {
                tempStr = "wrapProps.oWrap";
            }
            sb.AppendLine("winProps.oWindow, " + tempStr + ", " + rl.GroupID.ToString() + ", " + tempListVar + "))");
            // The window variables are flagged Used because the emitted call names
            // winProps.oWindow.
            m_WindowVariables.Used = true;
        }

        /// <summary>
        /// Writes script that builds three composite key strings, sAttr1 to sAttr3, from the
        /// lookup's columns. It then assigns sTmp from DataAccess.LookupAttribute, called with
        /// those strings and the lookup's GroupID. Nothing reaches sb until every column has been
        /// processed, so an exception while processing the columns leaves sb untouched.
        /// </summary>
        private void GenerateRuleLookupAttr(System.Text.StringBuilder sb, RuleLookup rl, RuleDefinition rd, System.Version oStandardPKVersion)
        {
            string tempAttr1 = "";
            string tempAttr2 = "";
            string tempAttr3 = "";
            bool bAttr1 = false;
            bool bAttr2 = false;
            bool bAttr3 = false;
            System.Text.StringBuilder sbAttr1 = new System.Text.StringBuilder();
            System.Text.StringBuilder sbAttr2 = new System.Text.StringBuilder();
            System.Text.StringBuilder sbAttr3 = new System.Text.StringBuilder();
            System.Text.StringBuilder sbTemp = new System.Text.StringBuilder();
            string strSep = " & " + StringInQuotes("||") + " & ";
            byte ctr = 0;
            foreach (RuleLookupColumn item in rl.Columns)
            {
                // Every column is checked for a load error before any column is turned into
                // script. The message gives the 1-based column number, so the first column is
                // reported as column 1, followed by the column's own error text.
                if (item.SRQ != null && item.SRQ.ErrorOnLookup)
                {
                    throw new ApplicationException("Lookup table " + rl.Name + " column " + ((rl.Columns.IndexOf(item) + 1).ToString()) + " failed to load. " + item.SRQ.LookupErrorMessage);
                }
            }

            foreach (RuleLookupColumn item in rl.Columns)
            {
                // For each column, tempStr2 holds a script expression for the column's value.
                // sbTemp optionally holds script lines that must run before that expression is
                // read, and is only filled by nested lookups.
                string tempStr2 = null;
                ScriptVariable var = null;
                sbTemp = new System.Text.StringBuilder();
                bool isDisplayPropertyOverrideRule = false;
                switch (item.ColumnType)
                {
                    // For subunit columns, the template type names a unit or subunit variable.
                    // CStr makes its value text like the other key parts.
                    case RuleLookupColumnTypes.Subunit:
                        switch (item.TemplateType)
                        {
                            case TemplateTypes.BasePrice:
                                tempStr2 = VAR_BASEPTYPE;
                                break;
                            case TemplateTypes.ProductConfig:
                                tempStr2 = VAR_PCONF;
                                break;
                            case TemplateTypes.Product:
                                tempStr2 = VAR_PTYPE;
                                break;
                            case TemplateTypes.Series:
                                tempStr2 = VAR_SERIES;
                                break;
                            case TemplateTypes.Shape:
                                tempStr2 = VAR_SHAPE;
                                break;
                            case TemplateTypes.ProductType:
                                tempStr2 = VAR_SUTYPE;
                                break;
                        }
                        var = m_UnitOrSubunitVariables.FindVariable(tempStr2);
                        var.Used = true;
                        tempStr2 = "CStr(" + var.FullVariableName + ")";
                        
                        break;

                    case RuleLookupColumnTypes.GrilleApp:
                        // Display property override grille rules that target a grille app code
                        // take the value from the rule's param (param.GAI.Value) instead of the
                        // generator's grille app variable.
                        if (DisplayPropertyOverrideRuleHelper.IsDisplayPropertyOverrideGrilleRule(rd.RuleType) && rd.ActionInformation.TargetQuestion.Type == SimpleRuleQuestionTypes.GrilleAppCode)
                        {
                            isDisplayPropertyOverrideRule = true;
                            tempStr2 = "CStr(param.GAI.Value)";
                        }

                        if(!isDisplayPropertyOverrideRule)
                        {
                            var = m_GAVariables.FindVariable(VAR_GAI);
                            var.Used = true;
                            tempStr2 = "CStr(" + var.FullVariableName + ")";
                        }
                        break;

                    case RuleLookupColumnTypes.GrillePattern:
                        // The grille pattern column follows the same rule for a
                        // GrilleProductBOMCode target. It reads param.GPI.Value, and otherwise
                        // uses the GPI variable from the unit or subunit set.
                        if (DisplayPropertyOverrideRuleHelper.IsDisplayPropertyOverrideGrilleRule(rd.RuleType) && rd.ActionInformation.TargetQuestion.Type == SimpleRuleQuestionTypes.GrilleProductBOMCode)
                        {
                            isDisplayPropertyOverrideRule = true;
                            tempStr2 = "CStr(param.GPI.Value)";
                        }
                        
                        if(!isDisplayPropertyOverrideRule)
                        {
                            var = m_UnitOrSubunitVariables.FindVariable(VAR_GPI);
                            var.Used = true;
                            tempStr2 = "CStr(" + var.FullVariableName + ")";
                        }
                        
                        break;

                    case RuleLookupColumnTypes.Question:
                        if (DisplayPropertyOverrideRuleHelper.IsDisplayPropertyOverrideAnswerRule(rd.RuleType) && item.SRQ.QuestionID == rd.ActionInformation.TargetQuestion.QuestionID)
                        {
                            // For answer and answer lookup display property override rules, we need to use the AnswerBackendName for the lookup
                            // since the answer that the DOL is on for this rule is the answer where the rule
                            // lives and should not be get
                            isDisplayPropertyOverrideRule = true;
                            tempStr2 = "param.AnswerBackendName";
                        }

                        // Other question columns are resolved by SRQ.Type. The two code types
                        // reuse the same GAI and GPI variables as the GrilleApp and GrillePattern
                        // columns.
                        if(!isDisplayPropertyOverrideRule)
                        {
                            switch (item.SRQ.Type)
                            {
                                case SimpleRuleQuestionTypes.GrilleAppCode:
                                    var = m_GAVariables.FindVariable(VAR_GAI);
                                    var.Used = true;
                                    tempStr2 = "CStr(" + var.FullVariableName + ")";
                                    break;
                                case SimpleRuleQuestionTypes.GrilleProductBOMCode:
                                    var = m_UnitOrSubunitVariables.FindVariable(VAR_GPI);
                                    var.Used = true;
                                    tempStr2 = "CStr(" + var.FullVariableName + ")";
                                    break;
                                case SimpleRuleQuestionTypes.Window:
                                case SimpleRuleQuestionTypes.Wrap:
                                case SimpleRuleQuestionTypes.GrilleApp:
                                case SimpleRuleQuestionTypes.GrilleProductBOM:
                                case SimpleRuleQuestionTypes.Answer:
                                    // Question-backed types need both a resolvable group and a
                                    // question within it. Each failure throws with the lookup
                                    // name, and the second one also names the group's backend
                                    // name.
                                    QuestionListVariable ql = FindOrCreateQuestionList(item.SRQ);
                                    if (ql == null)
                                    {
                                        throw new ApplicationException("Rule lookup " + rl.Name + " does not specify a question group");
                                    }
                                    QuestionVariable<System.Guid> q = FindOrCreateQuestion(item.SRQ, ql);
                                    if (q == null)
                                    {
                                        throw new ApplicationException("Rule lookup " + rl.Name + " does not specify a question within question group " + ql.GroupBackendName);
                                    }
                                    QuestionValueVariable val = q.ValueVariable;
                                    val.Used = true;
                                    tempStr2 = val.FullVariableName;
                                    // Quantity values are written with the round-trip "R" format
                                    // under the invariant culture. A value of 1.5 therefore
                                    // becomes "1.5" on any machine, whatever its local decimal
                                    // separator.
                                    if (val.QuestionConditionType == QuestionConditionTypes.Quantity)
                                    {
                                        tempStr2 += ".ToString(\"R\", System.Globalization.CultureInfo.InvariantCulture)";
                                    }
                                    break;
                                case SimpleRuleQuestionTypes.Dimension:
                                    tempStr2 = GetRuleLookupColumnDimensionValue(rl, item);
                                    break;
                                case SimpleRuleQuestionTypes.None:
                                    throw new ApplicationException("Rule lookup " + rl.Name + " does not have a question");
                                default:
                                    throw new NotImplementedException("Rule lookup " + rl.Name + " has an unrecognized question type " + item.SRQ.Type.ToString());
                            }
                        }

                        break;
                    case RuleLookupColumnTypes.NonDimensionalLookup:
                        {
                            // A nested lookup of Attribute type is rejected. Any other nested
                            // lookup has its script written into sbTemp, and its result is read
                            // back through VAR_TMPSTR. The recursive call still applies the outer
                            // rule's guard.
                            if (item.RangeLookup.LookupType == RuleLookupTypes.Attribute)
                            {
                                throw new System.NotSupportedException("Non-dimensional lookup table " + rl.Name + " may not use another non-dimensional pricing lookup table " + item.RangeLookup.Name);
                            }
                            GenerateRuleLookup(sbTemp, item.RangeLookup, rd, oStandardPKVersion);
                            tempStr2 = VAR_TMPSTR;
                            break;
                        }
                    default:
                        throw new NotImplementedException("Lookup table " + rl.Name + " has an unrecognized question type " + item.ColumnType.ToString());

                }

                // ctr deals the columns into the three slots in turn. Columns 1, 4, 7… go to
                // sAttr1, columns 2, 5, 8… to sAttr2, and columns 3, 6, 9… to sAttr3. For example,
                // four plain columns A, B, C and D give "sAttr1 = A" followed by strSep and D,
                // then sAttr2 = B and sAttr3 = C.
                switch (ctr)
                {
                    case 0:
                        tempAttr1 = string.Empty;
                        // Lines from a nested lookup must run before its result is read. For the
                        // slot's first part they go before the "sAttr1 = " statement. For a later
                        // part, the open statement is ended, the nested lines follow, and the part
                        // is added with "sAttr1 &= " plus the "||" separator. Each result is thus
                        // read before the next nested lookup overwrites the temporary string.
                        if (sbTemp.Length > 0)
                        {
                            if (bAttr1)
                            {
                                sbAttr1.AppendLine();
                            }
                            sbAttr1.AppendLine(sbTemp.ToString());
                            if (bAttr1)
                            {
                                sbAttr1.Append(m_sIndent + "sAttr1 &= " + StringInQuotes("||") + " & ");
                            }
                        }
                        else if (bAttr1)
                        {
                            // A plain part that is not the slot's first continues the same
                            // statement, prefixed by the "||" concatenation in strSep.
                            tempAttr1 = strSep;
                        }
                        // Only append the "sAttr1 = " once per lookup table
                        if (!bAttr1)
                        {
                            sbAttr1.Append(m_sIndent + "sAttr1 = ");
                        }
                        tempAttr1 += tempStr2;
                        bAttr1 = true;
                        sbAttr1.Append(tempAttr1);
                        ctr++;
                        break;
                    // The second slot repeats the first slot's steps for sAttr2 and then moves ctr
                    // to 2.
                    case 1:
                        tempAttr2 = string.Empty;
                        if (sbTemp.Length > 0)
                        {
                            if (bAttr2)
                            {
                                sbAttr2.AppendLine();
                            }
                            sbAttr2.AppendLine(sbTemp.ToString());
                            if (bAttr2)
                            {
                                sbAttr2.Append(m_sIndent + "sAttr2 &= " + StringInQuotes("||") + " & ");
                            }
                        }
                        else if (bAttr2)
                        {
                            tempAttr2 = strSep;
                        }
                        // Only append the "sAttr2 = " once per lookup table
                        if (!bAttr2)
                        {
                            sbAttr2.Append(m_sIndent + "sAttr2 = ");
                        }
                        tempAttr2 += tempStr2;
                        bAttr2 = true;
                        sbAttr2.Append(tempAttr2);
                        ctr++;
                        break;
                    // The third slot repeats the same steps for sAttr3, but resets ctr to 0 so the
                    // fourth column goes back to sAttr1.
                    case 2:
                        tempAttr3 = string.Empty;
                        if (sbTemp.Length > 0)
                        {
                            if (bAttr3)
                            {
                                sbAttr3.AppendLine();
                            }
                            sbAttr3.AppendLine(sbTemp.ToString());
                            if (bAttr3)
                            {
                                sbAttr3.Append(m_sIndent + "sAttr3 &= " + StringInQuotes("||") + " & ");
                            }
                        }
                        else if (bAttr3)
                        {
                            tempAttr3 = strSep;
                        }
                        // Only append the "sAttr3 = " once per lookup table
                        if (!bAttr3)
                        {
                            sbAttr3.Append(m_sIndent + "sAttr3 = ");
                        }
                        tempAttr3 += tempStr2;
                        bAttr3 = true;
                        sbAttr3.Append(tempAttr3);
                        ctr = 0;
                        break;
                }

            }
            // Slots that received no column are set to "-", so LookupAttribute always gets three
            // assigned strings. A two-column table gives sAttr3 = "-", and an empty column list
            // gives "-" for all three.
            if (sbAttr1.Length == 0)
            {
                sbAttr1.Append(m_sIndent + "sAttr1 = " + StringInQuotes("-"));
            }
            if (sbAttr2.Length == 0)
            {
                sbAttr2.Append(m_sIndent + "sAttr2 = " + StringInQuotes("-"));
            }
            if (sbAttr3.Length == 0)
            {
                sbAttr3.Append(m_sIndent + "sAttr3 = " + StringInQuotes("-"));
            }
            // The slot builders are written in slot order only after all columns are done, so each
            // nested lookup's lines stay inside the block of the slot that uses them. The GroupID
            // is passed to LookupAttribute as quoted text.
            sb.AppendLine(sbAttr1.ToString());
            sb.AppendLine(sbAttr2.ToString());
            sb.AppendLine(sbAttr3.ToString());
            sb.Append(m_sIndent + "sTmp = DataAccess.LookupAttribute(sAttr1, sAttr2");
            sb.AppendLine(", sAttr3, " + StringInQuotes(rl.GroupID.ToString()) + ")");
            // After the lines that name them are written, this flags the three attribute
            // variables, the temporary string and _tempSingle as Used.
            m_Attr1.Used = true;
            m_Attr2.Used = true;
            m_Attr3.Used = true;
            m_TmpStr.Used = true;
            _tempSingle.Used = true;
        }
        #endregion
    }
}
