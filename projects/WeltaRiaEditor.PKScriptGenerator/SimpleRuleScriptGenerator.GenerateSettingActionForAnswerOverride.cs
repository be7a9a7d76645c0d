/*
 * Builds Visual Basic script text for simple rules by appending lines to a shared StringBuilder,
 * covering display-property overrides for answers and grilles, NFRC dictionary setting, default
 * answers for questions and grilles, and the assembled NFRC script function with its helper
 * functions. Every generator writes at the current m_sIndent, and each IncreaseIndent must be
 * paired with a DecreaseIndent so later blocks line up. Lookup-based branches call
 * GenerateRuleLookup first and then rely on the generated script leaving its result in the sTmp
 * variable. UsesDynamicNFRCRatingsTable decides both the dictionary value type declared by
 * GenerateNFRCScript and the temp variable name the NFRC setters write into, so both sides must
 * agree.
 */
using System;
using System.Text;
using System.Collections;
using System.Collections.Generic;
using TormeVex;
using ZALDETIA.Versioning;
using WeltaRiaEditor.Data;

namespace WeltaRiaEditor.PKScriptGenerator
{
    internal partial class SimpleRuleScriptGenerator
    {
        /// <summary>
        /// Emits one If block that stores an overridden display property in
        /// param.OverriddenAnswerDisplayProperties. Answer-override rules match on the question
        /// backend name, and grille-override rules match on GAI or GPI. Each family has two paths:
        /// a lookup-table path that sets the property from sTmp, and a fixed path that writes
        /// TargetPropertyValue as a literal. Rule types that belong to neither family produce no
        /// output. Every literal is escaped by doubling its double quotes, so a name My"Q is
        /// emitted as "My""Q".
        /// </summary>
        private void GenerateSettingActionForAnswerOverride(StringBuilder sb, RuleDefinition ruleDef, Version oStandardPKVersion)
        {
            // Getting question container or creating a new one to avoid NPE errors.
            QuestionListVariable qvContainer = this.FindOrCreateQuestionList(ruleDef.ActionInformation.TargetQuestion);
            QuestionVariable<Guid> qv = this.FindOrCreateQuestion(ruleDef.ActionInformation.TargetQuestion, qvContainer);

            // Answer-level override rules are handled here, and grille-level ones in the else-if
            // branch below.
            if (DisplayPropertyOverrideRuleHelper.IsDisplayPropertyOverrideAnswerRule(ruleDef.RuleType))
            {
                // The lookup path needs both a positive table ID and a loaded RuleLookup. A
                // positive ID with a null RuleLookup falls through to the fixed-value path.
                if ((ruleDef.ActionInformation.RuleLookupTableID > 0)
                    && (ruleDef.ActionInformation.RuleLookup != null))
                {
                    sb.Append(this.m_sIndent).Append("If param.QuestionBackendName = \"").Append(ruleDef.ActionInformation.TargetQuestion.QuestionName.Replace("\"", "\"\"")).Append("\" ");
                    // Grille-application answer overrides skip the group-name test, so they match
                    // the question in any group. All other answer overrides also require the group
                    // backend name.
                    if (!DisplayPropertyOverrideRuleHelper.IsGrilleApplicationAnswersDisplayPropertyOverride(ruleDef.RuleType))
                    {
                        sb.Append("AndAlso param.QuestionGroupBackendName = \"").Append(ruleDef.ActionInformation.TargetQuestion.GroupName.Replace("\"", "\"\"")).Append("\" ");
                    }
                    sb.AppendLine("Then");
                    this.IncreaseIndent();
                    // The generated lookup code runs inside the question-matching If. It has to
                    // assign sTmp, which the next emitted line tests.
                    this.GenerateRuleLookup(sb, ruleDef.ActionInformation.RuleLookup, ruleDef, oStandardPKVersion);
                    // A lookup result of Nothing means no row matched, so the property is left as
                    // it was.
                    sb.Append(this.m_sIndent).AppendLine("If Not sTmp Is Nothing");
                    this.IncreaseIndent();
                    sb.Append(this.m_sIndent).Append("SharedLibrary.QnAHelpers.SetOverriddenAnswerDisplayProperty(param.OverriddenAnswerDisplayProperties, \"")
                        .Append(ruleDef.ActionInformation.TargetPropertyName.Replace("\"", "\"\"")).AppendLine("\", sTmp)");
                    this.DecreaseIndent();
                    sb.Append(this.m_sIndent).AppendLine("End If");
                    this.DecreaseIndent();
                    sb.Append(this.m_sIndent).AppendLine("End If");
                }
                else if ((ruleDef.ActionInformation.TargetQuestion.AnswerName != null)
                         && (ruleDef.ActionInformation.TargetQuestion.AnswerName.Length > 0))
                {
                    // The emitted text has two spaces before AndAlso. Example output: If
                    // param.QuestionBackendName = "Q1"  AndAlso param.AnswerBackEndName = "A2"
                    // Then.
                    sb.Append(this.m_sIndent).Append("If param.QuestionBackendName = \"").Append(ruleDef.ActionInformation.TargetQuestion.QuestionName.Replace("\"", "\"\"")).Append("\"  AndAlso param.AnswerBackEndName = \"").Append(ruleDef.ActionInformation.TargetQuestion.AnswerName.Replace("\"", "\"\"")).Append("\" ");
                    if (!DisplayPropertyOverrideRuleHelper.IsGrilleApplicationAnswersDisplayPropertyOverride(ruleDef.RuleType))
                    {
                        sb.Append("AndAlso param.QuestionGroupBackendName = \"").Append(ruleDef.ActionInformation.TargetQuestion.GroupName.Replace("\"", "\"\"")).Append("\" ");
                    }
                    sb.AppendLine("Then");
                    this.IncreaseIndent();
                    // Only SetPropertyForAnswer is supported for a fixed answer override. Any
                    // other action stops generation with NotImplementedException after the If and
                    // Then have already been appended to sb.
                    if (ruleDef.ActionInformation.Action == SRActions.SetPropertyForAnswer)
                    {
                        sb.Append(this.m_sIndent).Append("SharedLibrary.QnAHelpers.SetOverriddenAnswerDisplayProperty(param.OverriddenAnswerDisplayProperties, \"")
                        .Append(ruleDef.ActionInformation.TargetPropertyName.Replace("\"", "\"\"")).Append("\", \"")
                        .Append(ruleDef.ActionInformation.TargetPropertyValue.Replace("\"", "\"\"")).AppendLine("\")");
                    }
                    else
                    {
                        throw new NotImplementedException("Script generation does not handle action " + ruleDef.ActionInformation.Action.ToString()
                                                  + " for answer filtering rules. Rule ID = " + ruleDef.RuleID.ToString());
                    }
                    this.DecreaseIndent();
                    sb.Append(this.m_sIndent).AppendLine("End If");
                }
            }
            else if (DisplayPropertyOverrideRuleHelper.IsDisplayPropertyOverrideGrilleRule(ruleDef.RuleType))
            {
                // The grille lookup path uses the same table-ID and RuleLookup test as the answer
                // path above.
                if ((ruleDef.ActionInformation.RuleLookupTableID > 0)
                    && (ruleDef.ActionInformation.RuleLookup != null))
                {
                    // The guard checks only that the grille index has a value, because the lookup
                    // itself decides the result for the current grille.
                    if (ruleDef.ActionInformation.TargetQuestion.Type == SimpleRuleQuestionTypes.GrilleApp)
                    {
                        sb.Append(this.m_sIndent).AppendLine("If param.GAI.HasValue Then");
                    }
                    else if (ruleDef.ActionInformation.TargetQuestion.Type == SimpleRuleQuestionTypes.GrillePattern)
                    {
                        sb.Append(this.m_sIndent).AppendLine("If param.GPI.HasValue Then");
                    }
                    this.IncreaseIndent();
                    this.GenerateRuleLookup(sb, ruleDef.ActionInformation.RuleLookup, ruleDef, oStandardPKVersion);
                    sb.Append(this.m_sIndent).AppendLine("If Not sTmp Is Nothing");
                    this.IncreaseIndent();
                    sb.Append(this.m_sIndent).Append("SharedLibrary.QnAHelpers.SetOverriddenAnswerDisplayProperty(param.OverriddenAnswerDisplayProperties, \"")
                        .Append(ruleDef.ActionInformation.TargetPropertyName.Replace("\"", "\"\"")).AppendLine("\", sTmp)");
                    this.DecreaseIndent();
                    sb.Append(this.m_sIndent).AppendLine("End If");
                    this.DecreaseIndent();
                    sb.Append(this.m_sIndent).AppendLine("End If");
                }
                else
                {
                    // For a fixed grille override, AnswerValue must parse as an integer grille
                    // index. If parsing fails, nothing is emitted for this rule.
                    int iAnswerID;
                    if (int.TryParse(ruleDef.ActionInformation.TargetQuestion.AnswerValue, out iAnswerID))
                    {
                        if (ruleDef.ActionInformation.TargetQuestion.Type == SimpleRuleQuestionTypes.GrilleApp)
                        {
                            // Example: AnswerValue "7" on a GrilleApp target emits If
                            // param.GAI.HasValue AndAlso param.GAI.Value = 7 Then.
                            sb.Append(this.m_sIndent).AppendLine("If param.GAI.HasValue AndAlso param.GAI.Value = " + iAnswerID.ToString() + " Then");
                        }
                        else if (ruleDef.ActionInformation.TargetQuestion.Type == SimpleRuleQuestionTypes.GrillePattern)
                        {
                            sb.Append(this.m_sIndent).AppendLine("If param.GPI.HasValue AndAlso param.GPI.Value = " + iAnswerID.ToString() + " Then");
                        }
                        this.IncreaseIndent();
                        sb.Append(this.m_sIndent).Append("SharedLibrary.QnAHelpers.SetOverriddenAnswerDisplayProperty(param.OverriddenAnswerDisplayProperties, \"")
                        .Append(ruleDef.ActionInformation.TargetPropertyName.Replace("\"", "\"\"")).Append("\", \"")
                        .Append(ruleDef.ActionInformation.TargetPropertyValue.Replace("\"", "\"\"")).AppendLine("\")");
                        this.DecreaseIndent();
                        sb.Append(this.m_sIndent).AppendLine("End If");
                    }
                }
            }            
        }

        /// <summary>
        /// Emits script that writes one NFRC field into oDictionary. The value comes either from a
        /// rule lookup (held in sTmp) or from the target question's answer, and the action can set,
        /// remove or append. Every applied change is followed by a history log entry. In dynamic
        /// mode the dictionary holds CommonLibrary.NFRCFieldInfo objects with ID and Value.
        /// Otherwise it holds plain strings.
        /// </summary>
        private void GenerateSettingDictionaryForNFRC(StringBuilder sb, RuleDefinition ruleDef, Version oStandardPKVersion)
        {

            // Getting question container or creating a new one to avoid NPE errors.
            QuestionListVariable qvContainer = this.FindOrCreateQuestionList(ruleDef.ActionInformation.TargetQuestion);
            QuestionVariable<Guid> qv = this.FindOrCreateQuestion(ruleDef.ActionInformation.TargetQuestion, qvContainer);

            // GenericIntID is cast to an NFRCFields member, and its name forms the key. For a
            // member named X, the key expression is CommonLibrary.NFRCFields.X.
            NFRCFields oNFRCField = (NFRCFields)ruleDef.ActionInformation.TargetQuestion.GenericIntID;
            string sDictionaryKey = "CommonLibrary.NFRCFields." + oNFRCField.ToString();
            // The temp variable name must match the Dim that GenerateNFRCScript emits through its
            // extra-definitions callback.
            string sDictionaryNFRCFieldElement = this.UsesDynamicNFRCRatingsTable ? "oTempNFRCFieldInfo" : "sTempNFRCFieldInfo";
            sb.AppendLine();

            sb.Append(m_sIndent);
            // Writes a VB comment line naming the rule, so the generated script can be traced back
            // to its rule ID and description.
            sb.AppendFormat("'Rule ID: {0} - {1}", ruleDef.RuleID, ruleDef.Description);
            sb.AppendLine();

            if ((ruleDef.ActionInformation.RuleLookupTableID > 0) && (ruleDef.ActionInformation.RuleLookup != null))
            {
                this.GenerateRuleLookup(sb, ruleDef.ActionInformation.RuleLookup, ruleDef, oStandardPKVersion);

                // An empty lookup result leaves the dictionary untouched, and no history entry is
                // written.
                sb.AppendLine(m_sIndent + "If Not sTmp = String.Empty Then");
                IncreaseIndent();

                if (UsesDynamicNFRCRatingsTable)
                {
                    // In dynamic mode the lookup can return the marker ###NULL###. The marker
                    // clears both ID and Value instead of storing the marker text.
                    sb.AppendLine(m_sIndent + "If sTmp = \"###NULL###\" Then ");
                    sb.AppendLine(m_sIndent + "    If oDictionary.TryGetValue(" + sDictionaryKey + ", " + sDictionaryNFRCFieldElement + ") Then ");
                    sb.AppendLine(m_sIndent + "        " + sDictionaryNFRCFieldElement + ".Value = Nothing");
                    sb.AppendLine(m_sIndent + "        " + sDictionaryNFRCFieldElement + ".ID = Nothing");
                    sb.AppendLine(m_sIndent + "    Else");
                    sb.AppendLine(m_sIndent + "        oDictionary(" + sDictionaryKey + ") = New CommonLibrary.NFRCFieldInfo(Nothing, Nothing)");
                    sb.AppendLine(m_sIndent + "    End If");
                    sb.AppendLine(m_sIndent + "Else");
                    sb.AppendLine(m_sIndent + "    If oDictionary.TryGetValue(" + sDictionaryKey + ", " + sDictionaryNFRCFieldElement + ") Then ");
                    // A lookup value always clears the ID, because the lookup only supplies text.
                    sb.AppendLine(m_sIndent + "        " + sDictionaryNFRCFieldElement + ".Value = sTmp");
                    sb.AppendLine(m_sIndent + "        " + sDictionaryNFRCFieldElement + ".ID = Nothing");
                    sb.AppendLine(m_sIndent + "    Else");
                    sb.AppendLine(m_sIndent + "        oDictionary(" + sDictionaryKey + ") = New CommonLibrary.NFRCFieldInfo(Nothing, sTmp)");
                    sb.AppendLine(m_sIndent + "    End If");
                    sb.AppendLine(m_sIndent + "End If");
                }
                else
                {                    
                    // In string mode the lookup text is stored directly, replacing any earlier
                    // value for the key.
                    sb.AppendLine(m_sIndent + "oDictionary(" + sDictionaryKey + ") = sTmp");
                }
                sb.AppendLine();

                // Add rule to history log:
                this.AddNFRCRuleHistoryLogEntry(sb, ruleDef.RuleID, sDictionaryKey + ".ToString()", SRActions.SetEnumString,
                                                                    VAR_TMPSTR,
                                                                    string.Format("{0}({1}){2}", PARAM_DICTIONARY, sDictionaryKey,
                                                                                 (this.UsesDynamicNFRCRatingsTable ? ".Value" : string.Empty)),
                                                                    oStandardPKVersion);
                this.DecreaseIndent();
                sb.AppendLine(m_sIndent + "End If");
            }
            else
            {
                // Without a lookup, the value comes from the target question. AnswerValue is the
                // stored text and AnswerName is the coded backend name.
                SimpleRuleQuestion srqTarget = ruleDef.ActionInformation.TargetQuestion;
                string sConvertedValue = srqTarget.AnswerValue;
                string sCodedValueBackendName = srqTarget.AnswerName;
                bool bQuestionValueAndBackendNameMatch = string.Equals(sCodedValueBackendName, sConvertedValue);

                // AnswerValue is turned into a quoted VB literal. A null AnswerValue throws
                // NullReferenceException at Replace.
                string sValueVariableAssignment = "\"" + sConvertedValue.Replace("\"", "\"\"") + "\"";
                string sIDVariableAssignment;
                // An ID is only written for fields that keep unique value IDs, and only when the
                // backend name differs from the value. Example: AnswerValue "Clear" with
                // AnswerName "C1" gives ID "C1". If both are "Clear", the ID is Nothing.
                if (NFRCConfigurationValue.UsesUniqueValuesIDInLocalDatabase(oNFRCField)
                    && (!bQuestionValueAndBackendNameMatch))
                {
                    sIDVariableAssignment = "\"" + sCodedValueBackendName.Replace("\"", "\"\"") + "\"";
                }
                else
                {
                    sIDVariableAssignment = "Nothing";
                }

                switch (ruleDef.ActionInformation.Action)
                {
                    case SRActions.SetEnumString:
                        if (UsesDynamicNFRCRatingsTable)
                        {
                            // Strips the surrounding quotes so the literal can be compared with
                            // the ###NULL### marker.
                            if (sValueVariableAssignment.Trim(new char[] { '"' }).Equals("###NULL###"))
                            {
                                sb.AppendLine(this.m_sIndent + "If oDictionary.TryGetValue(" + sDictionaryKey + ", " + sDictionaryNFRCFieldElement + ") Then ");
                                // INDENT_ONCE nests the SetData call under the emitted If. SetData
                                // updates the entry already in the dictionary instead of replacing
                                // it.
                                sb.AppendLine(this.m_sIndent + INDENT_ONCE + sDictionaryNFRCFieldElement + ".SetData(Nothing, Nothing)");
                                sb.AppendLine(this.m_sIndent + "Else");
                                sb.AppendLine(this.m_sIndent + "    oDictionary(" + sDictionaryKey + ") = New CommonLibrary.NFRCFieldInfo(Nothing, Nothing)");
                                sb.AppendLine(this.m_sIndent + "End If");
                            }
                            else
                            {
                                sb.AppendLine(this.m_sIndent + "If oDictionary.TryGetValue(" + sDictionaryKey + ", " + sDictionaryNFRCFieldElement + ") Then ");
                                sb.AppendLine(this.m_sIndent + INDENT_ONCE + sDictionaryNFRCFieldElement + ".SetData(" + sIDVariableAssignment + "," + sValueVariableAssignment + ")");
                                sb.AppendLine(this.m_sIndent + "Else");
                                sb.AppendLine(this.m_sIndent + "    oDictionary(" + sDictionaryKey + ") = New CommonLibrary.NFRCFieldInfo(" + sIDVariableAssignment + ", " + sValueVariableAssignment + ")");
                                sb.AppendLine(this.m_sIndent + "End If");
                            }
                        }
                        else
                        {
                            // In string mode the literal overwrites any existing value for the
                            // key.
                            sb.AppendLine(m_sIndent + "oDictionary(" + sDictionaryKey + ") = " + sValueVariableAssignment);
                        }
                        sb.AppendLine();
                        // Add rule to history log:
                        this.AddNFRCRuleHistoryLogEntry(sb, ruleDef.RuleID, sDictionaryKey + ".ToString()", SRActions.SetEnumString,
                                                                            sValueVariableAssignment,
                                                                            sValueVariableAssignment,
                                                                            oStandardPKVersion);
                        break;
                    case SRActions.RemoveEnumString:
                        // The ContainsKey guard lets the generated removal run on a key that was
                        // never set.
                        sb.AppendLine(m_sIndent + "If oDictionary.ContainsKey(" + sDictionaryKey + ") Then ");
                        sb.AppendLine(m_sIndent + "    oDictionary.Remove(" + sDictionaryKey + ")");
                        sb.AppendLine(m_sIndent + "End If");
                        sb.AppendLine();

                        // Add rule to history log:
                        this.AddNFRCRuleHistoryLogEntry(sb, ruleDef.RuleID, sDictionaryKey + ".ToString()", SRActions.RemoveEnumString,
                                                                            "String.Empty",
                                                                            "String.Empty",
                                                                            oStandardPKVersion);
                        break;

                    case SRActions.AppendToEnumString:
                        if (this.UsesDynamicNFRCRatingsTable)
                        {
                            // Appending only extends an entry whose Value is non-empty. A missing
                            // or empty entry is replaced by a new NFRCFieldInfo built from this
                            // rule's ID and value.
                            sb.AppendLine(m_sIndent + "If oDictionary.TryGetValue(" + sDictionaryKey + ", " + sDictionaryNFRCFieldElement + ") AndAlso (Not String.IsNullOrEmpty(" + sDictionaryNFRCFieldElement + ".Value)) Then ");
                            //---Clearing the ID
                            sb.AppendLine(m_sIndent + INDENT_ONCE + sDictionaryNFRCFieldElement + ".ID = Nothing");
                            sb.AppendLine(m_sIndent + INDENT_ONCE + sDictionaryNFRCFieldElement + ".Value += " + sValueVariableAssignment);
                            sb.AppendLine(m_sIndent + "Else");
                            sb.AppendLine(m_sIndent + "    oDictionary(" + sDictionaryKey + ") = New CommonLibrary.NFRCFieldInfo(" + sIDVariableAssignment + ", " + sValueVariableAssignment + ")");
                            sb.AppendLine(m_sIndent + "End If");
                        }
                        else
                        {
                            // In string mode TryGetValue loads the old string into
                            // sTempNFRCFieldInfo, and the new text is concatenated after it.
                            // Example: "A" followed by an append of "B" gives "AB".
                            sb.AppendLine(m_sIndent + "If oDictionary.TryGetValue(" + sDictionaryKey + ", " + sDictionaryNFRCFieldElement + ") Then ");
                            sb.AppendLine(m_sIndent + "    oDictionary(" + sDictionaryKey + ") = " + sDictionaryNFRCFieldElement + " + " + sValueVariableAssignment);
                            sb.AppendLine(m_sIndent + "Else");
                            sb.AppendLine(m_sIndent + "    oDictionary(" + sDictionaryKey + ") = " + sValueVariableAssignment);
                            sb.AppendLine(m_sIndent + "End If");
                        }

                        sb.AppendLine();

                        // Add rule to history log:
                        this.AddNFRCRuleHistoryLogEntry(sb, ruleDef.RuleID, sDictionaryKey + ".ToString()", SRActions.AppendToEnumString,
                                                                            sValueVariableAssignment,
                                                                            string.Format("{0}({1}){2}", PARAM_DICTIONARY, sDictionaryKey,
                                                                                (this.UsesDynamicNFRCRatingsTable ? ".Value" : string.Empty)),
                                                                            oStandardPKVersion);
                        break;

                    default:
                        // Any action other than set, remove or append stops generation for this
                        // rule.
                        throw new NotImplementedException("Script generation does not handle action " + ruleDef.ActionInformation.Action.ToString()
                                                          + " for answer filtering rules. Rule ID = " + ruleDef.RuleID.ToString());

                }
            }
        }

        /// <summary>
        /// Collects the question variables targeted by all rules, nested ones included through
        /// GetFlatList(true). Only rules with a scripting action and a non-null target question
        /// count. Duplicates collapse according to the HashSet's equality for QuestionVariable.
        /// </summary>
        private HashSet<QuestionVariable<Guid>> FindQuestionsTargeted(RuleDefinitionList rules)
        {
            HashSet<QuestionVariable<Guid>> oRc = new HashSet<QuestionVariable<Guid>>();
            foreach (RuleDefinition r in rules.GetFlatList(true))
            {
                if (r.HasActionForScripting && r.ActionInformation.TargetQuestion != null)
                {
                    // FindOrCreate makes sure each target has a variable, so the return-value code
                    // can refer to it even when no other generator touched it.
                    QuestionListVariable qvContainer = this.FindOrCreateQuestionList(r.ActionInformation.TargetQuestion);
                    QuestionVariable<Guid> qv = this.FindOrCreateQuestion(r.ActionInformation.TargetQuestion, qvContainer);
                    oRc.Add(qv);
                }
            }
            return oRc;
        }

        /// <summary>
        /// For each targeted question whose value variable was marked Used, emits an OrElse term.
        /// rc becomes True when that question exists and its current value differs from the value
        /// held in its value variable. Questions whose value variable is not Used add no term.
        /// </summary>
        private void AppendReturnValueForQASettingRules(StringBuilder sb, RuleDefinitionList rules)
        {
            foreach (QuestionVariable<Guid> qv in FindQuestionsTargeted(rules))
            {
                if (qv.ValueVariable.Used)
                {
                    sb.Append(m_sIndent).AppendLine("rc = rc OrElse (" + qv.FullVariableName
                                                              + " IsNot Nothing AndAlso " + qv.FullVariableName
                                                              + qv.ValueVariable.ValueProperty + " <> " + qv.ValueVariable.FullVariableName + ")");
                }
            }
        }

        /// <summary>
        /// Only flags the question's value variable as Used, which makes
        /// AppendReturnValueForQASettingRules emit a comparison for it. This method writes nothing
        /// to sb.
        /// </summary>
        private void AppendReturnValueForSingleQASettingRule(StringBuilder sb, QuestionVariable<Guid> qv, string extraIndent)
        {
            qv.ValueVariable.Used = true;
        }

        /// <summary>
        /// Writes the rule description as a multi-line comment, then dispatches on the target type.
        /// Question-style targets go to GenerateDefaultActionForQA and grille targets go to
        /// GenerateDefaultActionForGrille. Any other type throws NotImplementedException after the
        /// description has been appended.
        /// </summary>
        private void GenerateDefaultAction(StringBuilder sb, RuleDefinition ruleDef, Version oStandardPKVersion)
        {
            sb.AppendLine( this.GetDescriptionAsMultiLineCommment(ruleDef) );
            switch (ruleDef.ActionInformation.TargetQuestion.Type)
            {
                case SimpleRuleQuestionTypes.MedicalHistory:
                case SimpleRuleQuestionTypes.Other:
                case SimpleRuleQuestionTypes.General:
                    {
                        this.GenerateDefaultActionForQA(sb, ruleDef, oStandardPKVersion);
                        break;
                    }
                case SimpleRuleQuestionTypes.GrilleApp:
                case SimpleRuleQuestionTypes.GrillePattern:
                    {
                        this.GenerateDefaultActionForGrille(sb, ruleDef);
                        break;
                    }
                default:
                    {
                        throw new NotImplementedException("Script generation does not handle defaulting for target type " + ruleDef.ActionInformation.TargetQuestion.Type.ToString() + ". Rule ID = " + ruleDef.RuleID.ToString());
                    }
            }
        }

        /// <summary>
        /// Emits code that sets the window's grille application or pattern by default, skipping
        /// null windows and sub-units. Any type other than GrilleApp is treated as GrillePattern.
        /// </summary>
        private void GenerateDefaultActionForGrille(StringBuilder sb, RuleDefinition ruleDef)
        {
            string sGrillePropertyName;
            string sGrilleGetFunctionName;
            string sGrilleAnsweredByPropertyName;

            if (ruleDef.ActionInformation.TargetQuestion.Type == SimpleRuleQuestionTypes.GrilleApp)
            {
                sGrillePropertyName = ".Grilleapp = ";
                sGrilleGetFunctionName = ".GetGrilleApp(";
                sGrilleAnsweredByPropertyName = ".GrilleAppAnsweredBy = AnsweredBy.Code";
            }
            else
            {
                sGrillePropertyName = ".Grillepattern = ";
                sGrilleGetFunctionName = ".GetGrillePattern(";
                sGrilleAnsweredByPropertyName = ".GrillePatternAnsweredBy = AnsweredBy.Code";
            }
            sb.Append(m_sIndent).AppendLine("If Not oWindow Is Nothing AndAlso Not oWindow.IsSubUnit Then");
            sb.Append(m_sIndent).Append("    oWindow").Append(sGrillePropertyName);

            // An AnswerValue of "0" clears the grille to Nothing, and AnsweredBy is not updated in
            // that case.
            if (ruleDef.ActionInformation.TargetQuestion.AnswerValue == "0")
            {
                sb.AppendLine("Nothing");
            }
            else
            {
                // AnswerValue is inserted unquoted as the argument to the get function, so it must
                // be a valid VB expression such as an integer. Example: "12" gives VAR_WINDOW
                // followed by .GetGrilleApp(12).
                sb.Append(VAR_WINDOW).Append(sGrilleGetFunctionName).Append(ruleDef.ActionInformation.TargetQuestion.AnswerValue).AppendLine(")");
                sb.Append(m_sIndent).Append("    oWindow").AppendLine(sGrilleAnsweredByPropertyName);
            }

            sb.Append(m_sIndent).AppendLine("End If");
        }
        
        /// <summary>
        /// Emits code that sets a default answer on the target question when its variable exists.
        /// Numeric and free-text questions get a value marked AnsweredBy.Code. Cell and code
        /// questions get a default answer that honours ApplyUnansweredInsteadOfDefaultAnswer when
        /// the app config is available. Any other question type produces only the empty null-check
        /// block.
        /// </summary>
        private void GenerateDefaultActionForQA(StringBuilder sb, RuleDefinition ruleDef, Version oStandardPKVersion)
        {
            // Getting question container or creating a new one to avoid NPE errors.
            QuestionListVariable qvContainer = this.FindOrCreateQuestionList(ruleDef.ActionInformation.TargetQuestion);
            QuestionVariable<Guid> qv = this.FindOrCreateQuestion(ruleDef.ActionInformation.TargetQuestion, qvContainer);

            sb.Append(m_sIndent).AppendLine("If Not " + qv.FullVariableName + " Is Nothing Then");
            IncreaseIndent();
            switch (ruleDef.ActionInformation.TargetQuestion.QuestionType)
            {
                case QuestionTypes.Numeric:
                    {
                        // The numeric AnswerValue is emitted raw, not quoted, so it must already
                        // be a valid VB numeric literal.
                        sb.Append(m_sIndent).AppendLine(qv.FullVariableName + ".SetCurrentFloatValueAndAnsweredBy (" + ruleDef.ActionInformation.TargetQuestion.AnswerValue + ", AnsweredBy.Code )");
                        // Window individual, group-cycle and set-cycle rules log history against
                        // VAR_WRAP. Every other rule type logs against VAR_WINDOW.
                        if (ruleDef.RuleType == SimpleRuleTypes.WindowIndividual 
                            || ruleDef.RuleType == SimpleRuleTypes.WindowGroupCycle
                            || ruleDef.RuleType == SimpleRuleTypes.WindowSetCycle)
                        {
                            this.AddQAScriptHistoryLogEntry(sb, ruleDef.ActionInformation.TargetQuestion, ruleDef.RuleID, QAHISTORYACTIONS_INITIALSET, VAR_WRAP, oStandardPKVersion);
                        }
                        else
                        {
                            this.AddQAScriptHistoryLogEntry(sb, ruleDef.ActionInformation.TargetQuestion, ruleDef.RuleID, QAHISTORYACTIONS_INITIALSET, VAR_WINDOW, oStandardPKVersion);
                        }
                        break;
                    }
                case QuestionTypes.FreeText:
                    {
                        // StringInQuotes turns the free-text answer into a VB string literal.
                        sb.Append(m_sIndent).AppendLine(qv.FullVariableName + ".SetCurrentStringValueAndAnsweredBy (" + StringInQuotes(ruleDef.ActionInformation.TargetQuestion.AnswerValue) + ", AnsweredBy.Code )");
                        if (ruleDef.RuleType == SimpleRuleTypes.WindowIndividual
                            || ruleDef.RuleType == SimpleRuleTypes.WindowGroupCycle
                            || ruleDef.RuleType == SimpleRuleTypes.WindowSetCycle)
                        {
                            this.AddQAScriptHistoryLogEntry(sb, ruleDef.ActionInformation.TargetQuestion, ruleDef.RuleID, QAHISTORYACTIONS_INITIALSET, VAR_WRAP, oStandardPKVersion);
                        }
                        else
                        {
                            this.AddQAScriptHistoryLogEntry(sb, ruleDef.ActionInformation.TargetQuestion, ruleDef.RuleID, QAHISTORYACTIONS_INITIALSET, VAR_WINDOW, oStandardPKVersion);
                        }
                        break;
                    }
                case QuestionTypes.Cell:
                case QuestionTypes.Code:
                    {
                        // The config cast is only safe when LibraryObject and its
                        // ParadigmPlusAppConfig both exist. Otherwise the script passes False,
                        // which always applies the default answer.
                        sb.Append(m_sIndent).AppendLine("If Not Me.LibraryObject Is Nothing AndAlso Not Me.LibraryObject.ParadigmPlusAppConfig Is Nothing Then");
                        IncreaseIndent();
                        sb.Append(m_sIndent).AppendLine(qv.FullVariableName + ".SetDefaultAndCurrentAnswer("
                                                        + StringInQuotes(ruleDef.ActionInformation.TargetQuestion.AnswerName)
                                                        + " , CType(Me.LibraryObject.ParadigmPlusAppConfig, WeltaRia.ParadigmPlusAppConfig).ApplyUnansweredInsteadOfDefaultAnswer)");
                        DecreaseIndent();
                        sb.Append(m_sIndent).AppendLine("Else");
                        IncreaseIndent();
                        sb.Append(m_sIndent).AppendLine(qv.FullVariableName + ".SetDefaultAndCurrentAnswer("
                                                        + StringInQuotes(ruleDef.ActionInformation.TargetQuestion.AnswerName)
                                                        + " , False)");
                        DecreaseIndent();
                        sb.Append(m_sIndent).AppendLine("End If");

                        if (ruleDef.RuleType == SimpleRuleTypes.WindowIndividual
                            || ruleDef.RuleType == SimpleRuleTypes.WindowGroupCycle
                            || ruleDef.RuleType == SimpleRuleTypes.WindowSetCycle)
                        {
                            this.AddQAScriptHistoryLogEntry(sb, ruleDef.ActionInformation.TargetQuestion, ruleDef.RuleID, QAHISTORYACTIONS_INITIALSET, VAR_WRAP, oStandardPKVersion);
                        }
                        else
                        {
                            this.AddQAScriptHistoryLogEntry(sb, ruleDef.ActionInformation.TargetQuestion, ruleDef.RuleID, QAHISTORYACTIONS_INITIALSET, VAR_WINDOW, oStandardPKVersion);
                        }
                        break;
                    }
            }

            DecreaseIndent();
            sb.Append(m_sIndent).AppendLine("End If");
        }

        /// <summary>
        /// Builds the NFRC script components: the variable containers, the overriding
        /// NFRCFieldSetting or NFRCFieldSettingDynamic function, and one private function for each
        /// calculation group. State is reset with Clear, and the custom condition and calculation
        /// containers are pointed at the window variables before the rules are preprocessed. The
        /// indent level is raised while building the main function and lowered again before the
        /// group functions, so their headers start at the outer indent.
        /// </summary>
        internal IEnumerable<ScriptComponent> GenerateNFRCScript(Version oStandardPKVersion)
        {
            List<ScriptComponent> scriptCollection = new List<ScriptComponent>(4);

            // WINDOW
            StringBuilder sbTop;
            StringBuilder oGroupFuncVarDefs;

            this.Clear("WNS");
            this.m_CustomConditionContainer = this.m_WindowVariables;
            this.m_sCustomConditionParams = "new CustomWindowQuestionSettingConditionParam(SourceWindow)";
            this.m_CustomCalculationContainer = this.m_WindowVariables;
            RuleDefinitionList rulesWindow = _dataAccess.GetFullRules(SimpleRuleTypes.NFRC);
            this.PreprocessRules(rulesWindow);
            // Below the version threshold no script is produced. That case throws only when NFRC
            // rules exist, and otherwise returns the empty list.
            if(ApplicationVersioning.VersionGreaterThanOrEqualTo(oStandardPKVersion, ApplicationVersioning.CreateVersionFromText("3.5.1018.9")))
            {

                sbTop = new StringBuilder();
                StringBuilder sbMain = new StringBuilder();
                string funcName;
                StringBuilder funcParamsForCalls = new StringBuilder();
                StringBuilder funcParamDef = new StringBuilder();

                oGroupFuncVarDefs = new StringBuilder();
                Dictionary<string, StringBuilder> calcGroupLabelNameToScriptMap = new Dictionary<string, StringBuilder>();
                List<ScriptComponent> lstSetBlkLvlSubFuncsScritp = new List<ScriptComponent>();

                string nfrcDictionaryFieldType;
                if(UsesDynamicNFRCRatingsTable)
                {
                    funcName = "NFRCFieldSettingDynamic";
                    nfrcDictionaryFieldType = "CommonLibrary.NFRCFieldInfo";
                }
                else
                {
                    funcName = "NFRCFieldSetting";
                    nfrcDictionaryFieldType = "String";
                }

                // These parameter strings serve two roles. One supplies the argument list that
                // replaces GROUP_FUNC_PARAM_VALUES in group function calls, and the other is the
                // parameter declaration of each group function.
                funcParamsForCalls.Append("SourceWindow, oDictionary");

                funcParamDef.Append("SourceWindow As WeltaRia.AWindow");
                funcParamDef.Append(", ByRef oDictionary As System.Collections.Generic.Dictionary(Of CommonLibrary.NFRCFields, " + nfrcDictionaryFieldType + ")");

                sbTop.AppendLine(m_sIndent + "Public Overrides Function " + funcName + "(ByVal SourceWindow As WeltaRia.AWindow, ByRef oDictionary As System.Collections.Generic.Dictionary(Of CommonLibrary.NFRCFields, " + nfrcDictionaryFieldType + ")) As Boolean");
                // The override first calls the base implementation. The rc it returns is later
                // replaced by the dictionary check emitted near the end of the function.
                sbTop.AppendLine(m_sIndent + "    Dim rc As Boolean = MyBase." + funcName + "(SourceWindow, oDictionary)");

                // With no NFRC rules the method returns an empty list, so even the variable
                // containers are not emitted. This return happens before IncreaseIndent, so the
                // indent level is left unchanged.
                if (rulesWindow.Count == 0)
                {
                    scriptCollection.Clear();
                    return scriptCollection;
                }
                this.IncreaseIndent();
                sbTop.Append(this.m_sIndent).AppendLine("If SourceWindow Is Nothing Then Return rc");
                this.SetWrapGAppFromWindow(sbTop, false, oStandardPKVersion, "1033.0.0.0", null);

                // Writes the rule bodies into sbMain and fills calcGroupLabelNameToScriptMap with
                // the script for each calculation group, keyed by function name.
                this.GenerateRuleListFilterScript(sbMain, rulesWindow, funcName, calcGroupLabelNameToScriptMap, oStandardPKVersion);
                // The callback declares the NFRC temp variable in both the main function and the
                // group functions, because the setters write into it in either place. For a
                // standard version at or above the given threshold, group functions also get
                // HistoryEnabled from DebugMode.
                Action oExtraStuffForDefining = () =>
                {
                    string sTempVarDefScript;
                    if (UsesDynamicNFRCRatingsTable)
                    {
                        sTempVarDefScript = m_sIndent + "Dim oTempNFRCFieldInfo As CommonLibrary.NFRCFieldInfo = Nothing";
                    }
                    else
                    {
                        sTempVarDefScript = m_sIndent + "Dim sTempNFRCFieldInfo As String = Nothing";
                    }
                    sbTop.AppendLine(sTempVarDefScript);
                    oGroupFuncVarDefs.AppendLine(sTempVarDefScript);

                    if (ApplicationVersioning.VersionGreaterThanOrEqualTo(oStandardPKVersion, ApplicationVersioning.CreateVersionFromText("1033.0.0.0")))
                    {
                        oGroupFuncVarDefs.Append(this.m_sIndent);
                        oGroupFuncVarDefs.AppendLine("Dim HistoryEnabled As Boolean = Me.DebugMode");
                    }


                };
                this.SetupVariables(sbTop, funcParamsForCalls, funcParamDef, oGroupFuncVarDefs, oExtraStuffForDefining);
                // The window, GA, wrap and window-set containers are always included, while the
                // window-group container is only included when it was used.
                scriptCollection.Add(this.m_WindowVariables.ToScript());
                scriptCollection.Add(this.m_GAVariables.ToScript());
                scriptCollection.Add(this.m_WrapVariables.ToScript());
                scriptCollection.Add(this.m_WindowSetVariables.ToScript());
                if (this.m_WindowGroupVariables.Used)
                {
                    scriptCollection.Add(this.m_WindowGroupVariables.ToScript());
                }
                // Example for string mode: rc = (oDictionary.Count > 0 And Not
                // oDictionary.ContainsValue(String.Empty) And Not
                // oDictionary.ContainsValue(Nothing)). Dynamic mode checks only Count, because its
                // values are NFRCFieldInfo objects.
                string returnStr = "rc = (oDictionary.Count > 0";
                if (!UsesDynamicNFRCRatingsTable)
                {
                    returnStr = returnStr + " And Not oDictionary.ContainsValue(String.Empty) And Not oDictionary.ContainsValue(Nothing)";                     
                }
                returnStr = returnStr + ")";
                sbMain.AppendLine(m_sIndent + returnStr);
                sbMain.AppendLine(m_sIndent + "Return rc");
                this.DecreaseIndent();
                sbMain.AppendLine(m_sIndent + "End Function");
                // Replaces the call placeholder with the real argument list, SourceWindow,
                // oDictionary.
                sbMain.Replace(GROUP_FUNC_PARAM_VALUES, funcParamsForCalls.ToString());

                this.Clear();
                StringBuilder oWindowVarsForFriendFunctions = new StringBuilder();
                this.IncreaseIndent();
                // The group functions need their own locals: tmpCondition, rc, an oWindow alias
                // for SourceWindow, and the definitions gathered in oGroupFuncVarDefs.
                oWindowVarsForFriendFunctions.AppendLine(this.m_sIndent + "Dim tmpCondition As Boolean");
                oWindowVarsForFriendFunctions.AppendLine(this.m_sIndent + "Dim rc As Boolean");
                oWindowVarsForFriendFunctions.AppendLine(this.m_sIndent + "Dim oWindow As AWindow = SourceWindow");
                oWindowVarsForFriendFunctions.AppendLine(oGroupFuncVarDefs.ToString());
                this.DecreaseIndent();
                foreach (KeyValuePair<string, StringBuilder> oFuncParamScriptPair in calcGroupLabelNameToScriptMap)
                {
                    StringBuilder oFuncScript = new StringBuilder();
                    // Each group becomes a Private Function taking the same SourceWindow and ByRef
                    // oDictionary parameters as the main function. Because oDictionary is passed
                    // ByRef, its changes are seen by the caller.
                    oFuncScript.Append(m_sIndent + "Private Function " + oFuncParamScriptPair.Key + "(");
                    oFuncScript.AppendLine(funcParamDef.ToString() + ") As Boolean");
                    this.IncreaseIndent();
                    oFuncScript.AppendLine(oWindowVarsForFriendFunctions.ToString());
                    oFuncScript.AppendLine(oFuncParamScriptPair.Value.ToString());
                    oFuncScript.AppendLine(m_sIndent + "Return rc");
                    this.DecreaseIndent();
                    oFuncScript.AppendLine(m_sIndent + "End Function");
                    lstSetBlkLvlSubFuncsScritp.Add(new ScriptComponent(ScriptComponentTypes.Subroutine, oFuncScript.ToString()));
                }

                // The main function script is the header and setup in sbTop followed by the rule
                // body in sbMain, added as a single Subroutine component.
                string windowScript = sbTop.Append(sbMain.Replace(GROUP_FUNC_PARAM_VALUES, funcParamsForCalls.ToString())).ToString();
                scriptCollection.Add(new ScriptComponent(ScriptComponentTypes.Subroutine, windowScript));

                if (lstSetBlkLvlSubFuncsScritp.Count > 0)
                {
                    foreach(ScriptComponent lstSetBlkLvlscript in lstSetBlkLvlSubFuncsScritp)
                    {
                        // Group scripts can themselves call other group functions, so the
                        // placeholder is replaced in each of them as well.
                        lstSetBlkLvlscript.Script = lstSetBlkLvlscript.Script.Replace(GROUP_FUNC_PARAM_VALUES, funcParamsForCalls.ToString());
                    }
                    scriptCollection.AddRange(lstSetBlkLvlSubFuncsScritp);
                }

            }
            else if (rulesWindow.Count > 0)
            {
                throw new ApplicationException("NFRC setting rules cannot be generated for standard PK before PK version 1018.13"
                                               + ". Please update your standard PK to this version"
                                               + " or later, or remove the NFRC setting rules.");
            }

            return scriptCollection;
        }

        /// <summary>
        /// Convenience overload that passes null for the last two arguments of the full
        /// AddQAScriptHistoryLogEntry.
        /// </summary>
        private void AddQAScriptHistoryLogEntry(StringBuilder scriptBuilder, SimpleRuleQuestion targetQuestion, int ruleID, string action, string historyOwner, Version standardPKVersion)
        {
            this.AddQAScriptHistoryLogEntry(scriptBuilder, targetQuestion, ruleID, action, historyOwner, standardPKVersion, null, null);
        }
    }
}
