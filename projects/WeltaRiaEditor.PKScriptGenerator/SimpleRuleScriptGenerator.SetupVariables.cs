/*
 * Builds the script text for a rule. SetupVariables writes the local declarations and
 * property-object setups that the rule code uses. GenerateCondition turns a rule's condition tree
 * into statements that leave their result in tmpCondition. Helper variables flagged Used are
 * declared both at the top and inside group functions, while property objects are created once at
 * the top and passed to group functions as extra parameters. Condition generation shifts the
 * shared m_sIndent through IncreaseIndent and DecreaseIndent, so each opened If is matched by a
 * decrease before the text returns.
 */
using System;
using System.Linq;
using System.Text;
using WeltaRiaEditor;
using ZALDETIA.Labels;
using ZALDETIA.LanguageGeneratorVU;

namespace WeltaRiaEditor.PKScriptGenerator
{
    internal partial class SimpleRuleScriptGenerator
    {
        /// <summary>
        /// The four builders only receive appended text. Each entry added to groupFuncParams and
        /// groupFuncParamDefs begins with a comma, so both lists are meant to follow an existing
        /// parameter list. If nothing is Used, sbTop still gets tmpCondition between two blank
        /// lines and the other builders stay untouched.
        /// </summary>
        private void SetupVariables(StringBuilder sbTop, StringBuilder groupFuncParams, StringBuilder groupFuncParamDefs, StringBuilder groupFunctionVariableDefs, Action AdditionalSetup)
        {
            //Setup Var Defs
            sbTop.AppendLine();
            // Always declared, and in sbTop only, because the statements from GenerateCondition
            // test it; it is not added to groupFunctionVariableDefs.
            sbTop.AppendLine(m_sIndent + "Dim tmpCondition As Boolean");
            if (m_Attr1.Used)
            {
                sbTop.AppendLine(m_sIndent + m_Attr1.GetDeclaration()); 
                // The same declaration is repeated for group functions so they get their own local
                // copy of each Used helper.
                groupFunctionVariableDefs.AppendLine(m_sIndent + m_Attr1.GetDeclaration());
            }
            if (m_Attr2.Used)
            {
                sbTop.AppendLine(m_sIndent + m_Attr2.GetDeclaration());
                groupFunctionVariableDefs.AppendLine(m_sIndent + m_Attr2.GetDeclaration()); 
            }
            if (m_Attr3.Used)
            {
                sbTop.AppendLine(m_sIndent + m_Attr3.GetDeclaration());
                groupFunctionVariableDefs.AppendLine(m_sIndent + m_Attr3.GetDeclaration()); 
            }
            if (m_TmpStr.Used)
            {
                sbTop.AppendLine(m_sIndent + m_TmpStr.GetDeclaration());
                groupFunctionVariableDefs.AppendLine(m_sIndent + m_TmpStr.GetDeclaration()); 
            }

            if (m_TmpWidth.Used)
            {
                sbTop.AppendLine(m_sIndent + m_TmpWidth.GetDeclaration());
                groupFunctionVariableDefs.AppendLine(m_sIndent + m_TmpWidth.GetDeclaration()); 
            }
            if (m_TmpHeight.Used)
            {
                sbTop.AppendLine(m_sIndent + m_TmpHeight.GetDeclaration());
                groupFunctionVariableDefs.AppendLine(m_sIndent + m_TmpHeight.GetDeclaration()); 
            }
            if (_tempSingle.Used)
            {
                sbTop.AppendLine(m_sIndent + _tempSingle.GetDeclaration());
                groupFunctionVariableDefs.AppendLine(m_sIndent + _tempSingle.GetDeclaration());
            }

            // Setup Variables
            if (m_GAVariables.Used)
            {
                // Each property object is built once at the top, here from ga, and then passed on:
                // groupFuncParams carries the argument name and groupFuncParamDefs the matching
                // typed parameter, so both lists stay in the same order.
                sbTop.Append(m_sIndent + "Dim gaProps As " + m_GAVariables.ClassName);
                sbTop.AppendLine(" = New " + m_GAVariables.ClassName + "(ga)");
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
		
			if(m_MullVariables.Used)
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

            // Runs after the built-in declarations, so any setup it writes follows them and comes
            // before the closing blank line.
            if(AdditionalSetup != null)
            {
                AdditionalSetup();
            }

            sbTop.AppendLine();
        }

        /// <summary>
        /// Shorthand that always passes false for ApplyRuleVariableOverride.
        /// </summary>
        protected String GenerateCondition(RuleDefinition ruleDef, Version oStandardPKVersion)
    	{
    		return GenerateCondition(ruleDef, false, oStandardPKVersion);
    	}
    	
    	protected String GenerateCondition(RuleDefinition ruleDef, bool ApplyRuleVariableOverride, Version oStandardPKVersion)
        {
            // A rule with no condition information gets the script from GetScriptForEmptyCondition
            // instead of any If structure.
            if (ruleDef.ConditionInformation == null)
            {
                return GetScriptForEmptyCondition(); 
            }
            
            StringBuilder sbScript = new StringBuilder();
            
            SimpleRule ruleCondition = ruleDef.ConditionInformation;
            // Alternatives become sequential blocks guarded by the previous result. With OrRules A
            // and B the output is A, If Not tmpCondition Then, B, End If, If Not tmpCondition
            // Then, then the rule's own condition and a final End If. Each later check runs only
            // while tmpCondition is still false.
            if (ruleCondition.OrRules != null && ruleCondition.OrRules.Count > 0)
            {
                bool bIsFirstInOrStructure = true;
                foreach (SimpleRule ruleOrCondition in ruleCondition.OrRules)
                {
                    // Each alternative is wrapped in a fresh RuleDefinition carrying only its
                    // condition, so the recursion also expands that alternative's own OrRules and
                    // AndedRules.
                    RuleDefinition ruleDefOrCondition = new RuleDefinition();
                    ruleDefOrCondition.ConditionInformation = ruleOrCondition;

                    sbScript.Append(GenerateCondition(ruleDefOrCondition, ApplyRuleVariableOverride, oStandardPKVersion));
                    if (bIsFirstInOrStructure)
                        bIsFirstInOrStructure = false;
                    else
                    {
                        // Closes the block opened on the previous pass; the first pass has nothing
                        // to close.
                        DecreaseIndent();
                        sbScript.AppendLine(m_sIndent + "End If");
                    }
                    sbScript.AppendLine(m_sIndent + "If Not tmpCondition Then");
                    IncreaseIndent();                    
                }
            }

            // With anded rules, the first part passes false for AndEqual and every later part
            // passes true. For anded rules X and Y the calls are X with false, Y with true, then
            // the rule itself with true.
            if (ruleCondition.AndedRules == null || ruleCondition.AndedRules.Count == 0)
            {
            	sbScript.Append(GenerateSingleCondition(ruleCondition, false, ApplyRuleVariableOverride, oStandardPKVersion));
            }
            else
            {
                 sbScript.Append(GenerateSingleCondition(ruleCondition.AndedRules[0], false, ApplyRuleVariableOverride, oStandardPKVersion));
                 for (int i = 1; i < ruleCondition.AndedRules.Count; i++)
                 {
                     sbScript.Append(GenerateSingleCondition(ruleCondition.AndedRules[i], true, ApplyRuleVariableOverride, oStandardPKVersion));
                 }
                 sbScript.Append(GenerateSingleCondition(ruleCondition, true, ApplyRuleVariableOverride, oStandardPKVersion));
            }
            // Closes the last If Not opened in the loop, which balances the indent: n alternatives
            // give n increases and n decreases.
            if (ruleCondition.OrRules != null && ruleCondition.OrRules.Count > 0)
            {
                DecreaseIndent();
                sbScript.AppendLine(m_sIndent + "End If");
            }

            return sbScript.ToString();
        }

        /// <summary>
        /// Shorthand for the four-argument overload with the override argument set to false.
        /// </summary>
        private String GenerateSingleCondition(SimpleRule rule, bool AndEqual, Version oStandardPKVersion)
        {
            return GenerateSingleCondition(rule, AndEqual, false, oStandardPKVersion);
        }        
    }
}
