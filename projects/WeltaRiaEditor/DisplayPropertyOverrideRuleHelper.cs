/*
 * Sorts SimpleRuleTypes values into display-property-override groups by direct comparison. Three
 * answer override types form the answer group, GrilleAppPatternDisplayPropertyOverride alone forms
 * the grille group, and IsDisplayPropertyOverrideRule accepts either. The three single-type checks
 * each test one answer type. No method keeps state.
 */
using System.Windows.Forms;

using WeltaRia;
using WeltaRia.BusinessLogic;
using WeltaRia.BusinessLogic.Participants;
using ZALDETIA.TFLBusinessLogic;
using EntityCollection = WeltaRia.BusinessLogic.Participants.EntityCollection;

namespace WeltaRiaEditor
{
	public static class DisplayPropertyOverrideRuleHelper
	{
		public static bool IsDisplayPropertyOverrideRule(SimpleRuleTypes simpleRuleTypes)
		{
			// True for exactly four types: the three answer overrides plus the grille pattern
			// override.
			return IsDisplayPropertyOverrideAnswerRule(simpleRuleTypes) || IsDisplayPropertyOverrideGrilleRule(simpleRuleTypes);
		}
		public static bool IsWindowAnswersDisplayPropertyOverride(SimpleRuleTypes simpleRuleTypes)
		{
			return simpleRuleTypes == SimpleRuleTypes.WindowAnswersDisplayPropertyOverride;
		}
		public static bool IsWrappingAnswersDisplayPropertyOverride(SimpleRuleTypes simpleRuleTypes)
		{
			return simpleRuleTypes == SimpleRuleTypes.WrappingAnswersDisplayPropertyOverride;
		}
        public static bool IsGrilleApplicationAnswersDisplayPropertyOverride(SimpleRuleTypes simpleRuleTypes)
        {
            return simpleRuleTypes == SimpleRuleTypes.GrilleApplicationAnswersDisplayPropertyOverride;
        }
		public static bool IsDisplayPropertyOverrideAnswerRule(SimpleRuleTypes simpleRuleTypes)
		{
			// Window, wrapping and grille application answers are the only answer override types;
			// any other value, including the grille pattern override, returns false.
			if (simpleRuleTypes == SimpleRuleTypes.WindowAnswersDisplayPropertyOverride
				|| simpleRuleTypes == SimpleRuleTypes.WrappingAnswersDisplayPropertyOverride
                || simpleRuleTypes == SimpleRuleTypes.GrilleApplicationAnswersDisplayPropertyOverride)
				return true;
			return false;
		}
		public static bool IsDisplayPropertyOverrideGrilleRule(SimpleRuleTypes simpleRuleTypes)
		{
			if (simpleRuleTypes == SimpleRuleTypes.GrilleAppPatternDisplayPropertyOverride)
				return true;
			return false;
		}
	}
}
