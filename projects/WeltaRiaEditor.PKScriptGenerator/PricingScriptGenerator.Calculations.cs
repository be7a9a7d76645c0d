using System.Text;
using WeltaRiaEditor.Data;

namespace WeltaRiaEditor.PKScriptGenerator
{
    partial class PricingScriptGenerator
    {
        /// <summary>
        /// A calculation's own arguments, after the unit and glass ones (GetCalculationParameterString),
        /// written as the dimensional lookup's are: the dimension set, then the precision and
        /// direction of its rounding before and after; an other pricing variable names itself last.
        /// </summary>
        private void AppendCustomCalculationParametersAfterUnit(StringBuilder sb, CustomCalculation pv, PriceModTypes TargetModType)
        {
            sb.Append(", DimensionSets." + pv.Dimension.ToString());
            sb.Append(", " + FloatConstant(pv.PreRoundingPrecision) + ", RoundingDirections." + pv.PreRoundingDirection.ToString());
            sb.Append(", " + FloatConstant(pv.PostRoundingPrecision) + ", RoundingDirections." + pv.PostRoundingDirection.ToString());
            if (pv.Variable == CustomCalculationVariables.OtherPricingVariable)
                sb.Append(", " + StringInQuotes(pv.BackendName));
        }

        /// <summary>
        /// Whether a calculation adds up over the unit's glasses, as the dimensional lookup does: for a
        /// subunit price mod other than glass, on the overall rough opening, where subunit conditions use
        /// the unit's grilles.
        /// </summary>
        private bool UseGlassLoopForCustomCalculation(CustomCalculation pv, PriceModTypes TargetModType)
        {
            return SubUnitConditionUsesUnitGrilles && (pv.Dimension == CustomCalculationDimensions.OverallRoughOpening)
                && PriceMod.IsSubUnitMod(TargetModType) && TargetModType != PriceModTypes.Glass;
        }
    }
}
