/*
 * Decides whether a rule is a limitation rule. The RuleDefinition and SimpleRule overloads read
 * RuleType and pass it to the enum overload, which accepts four application types: door, glass,
 * grille and window. A null rule object throws when its RuleType is read.
 */
using System.Windows.Forms;

using WeltaRia;
using WeltaRia.BusinessLogic;
using WeltaRia.BusinessLogic.Participants;
using ZALDETIA.TFLBusinessLogic;


using EntityCollection = WeltaRia.BusinessLogic.Participants.EntityCollection;

namespace WeltaRiaEditor
{
    public class LimitationRuleHelper
    {
        public static bool IsLimitationRule(RuleDefinition SourceRuleDef)
        {
            return IsLimitationRule(SourceRuleDef.RuleType);
        }

        public static bool IsLimitationRule(SimpleRule SourceRule)
        {
            return IsLimitationRule(SourceRule.RuleType);
        }

        public static bool IsLimitationRule(SimpleRuleTypes SourceType)
        {

            if (SourceType == SimpleRuleTypes.DoorApplicationLimitation ||
                SourceType == SimpleRuleTypes.GlassApplicationLimitation ||
                SourceType == SimpleRuleTypes.GrilleApplicationLimitation ||
                SourceType == SimpleRuleTypes.WindowApplicationLimitation)
                return true;
            else
                return false;
        }

    }
}
