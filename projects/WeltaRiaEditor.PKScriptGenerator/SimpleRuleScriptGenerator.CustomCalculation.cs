using System.Text;

namespace WeltaRiaEditor.PKScriptGenerator
{
    internal partial class SimpleRuleScriptGenerator
    {
        /// <summary>
        /// The script for a rule's custom calculation, written like its custom condition
        /// (GenerateSingleCustomCondition): one cached result variable per calculation in the custom
        /// condition container, filled by the library's CustomCalculation once per run. A range lookup
        /// (AssignToTmpWidth) takes the result into fTmpWidth; a rule compares it with its
        /// CustomCalculationValue by its CustomCalculationCondition into tmpCondition, after any
        /// earlier term (CheckConditionVar) or its custom condition.
        /// </summary>
        private string GenerateSingleCustomCalculation(SimpleRule rule, CustomCalculation calculation, bool CheckConditionVar, bool AssignToTmpWidth)
        {
            CustomCalculationResultVariable oVar = m_CustomCalculationContainer.FindCustomCalculationResultVariable(calculation.Name);
            if (oVar == null)
            {
                oVar = new CustomCalculationResultVariable(calculation.Name, "Single", m_CustomCalculationContainer.ObjectName, m_CustomCalculationContainer.CustomCalculationResults.Count + 1);
                m_CustomCalculationContainer.CustomCalculationResults.Add(oVar);
            }
            oVar.Used = true;
            oVar.NotSetVariable.Used = true;

            StringBuilder sb = new StringBuilder();
            bool bChained = !AssignToTmpWidth && (CheckConditionVar || rule.CustomConditionFunction != null);
            if (bChained)
            {
                sb.AppendLine(m_sIndent + "If tmpCondition Then");
                IncreaseIndent();
            }

            sb.AppendLine(m_sIndent + "If " + oVar.NotSetVariable.FullVariableName + " Then");
            IncreaseIndent();
            sb.Append(m_sIndent + oVar.FullVariableName + " = CustomCalculation(");
            sb.AppendLine(StringInQuotes(oVar.CalculationName) + ", " + m_sCustomConditionParams + ")");
            sb.AppendLine(m_sIndent + oVar.NotSetVariable.FullVariableName + " = False");
            DecreaseIndent();
            sb.AppendLine(m_sIndent + "End If");

            if (AssignToTmpWidth)
                sb.AppendLine(m_sIndent + "fTmpWidth = " + oVar.FullVariableName);
            else
                sb.AppendLine(m_sIndent + "tmpCondition = " + oVar.FullVariableName + " " + GetConditionTypeCharacter(rule.ConditionTypes.CustomCalculationCondition) + " "
                    + FloatConstant(rule.CustomCalculationValue ?? 0F));

            if (bChained)
            {
                DecreaseIndent();
                sb.AppendLine(m_sIndent + "End If");
            }
            return sb.ToString();
        }
    }
}
