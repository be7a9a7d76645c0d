/*
 * Kinds of pricing value lookup; NotSpecified is zero, so an unset value reads as NotSpecified.
 */
namespace WeltaRiaEditor.RuleBuilder.UI.TargetActionConditionRuleControls.ActionControls
{
    public enum PricingValueLookupTypes
    {
        NotSpecified,
        ExistingPriceMod,
        PricingVariable,
        CustomPricingVariable,
        TableLookup,
        CustomValueFunction,
        Discounts,
        Promotions
    }
}
