using Xunit;

namespace WeltaRiaEditor.TemplatesLogicCore.Tests
{
    public class RuleDescriptionTests
    {
        [Fact]
        public void APricingRuleIsDescribedFromItsActionAndCondition()
        {
            RuleDefinition rule = RuleDefinition.ReturnNewBlankRule(SimpleRuleTypes.Pricing);
            rule.ConditionInformation = new SimpleRule { ConditionTarget = ConditionTargetType.Unit };
            var action = (PricingRuleAction)rule.ActionInformation;
            action.ValueStandardPricingVariable = StandardCalculations.FrameWidth;
            action.Adder = 25;

            int splitPoint;
            string description = CoreRoutines.GenerateRuleDescription(rule, new GenerateDescriptionsContextInformation(null), out splitPoint);

            Assert.Equal("The value of the \"FrameWidth\" variable plus 25 for all units.", description);
        }

        [Fact]
        public void ARuleWithoutAConditionIsNotValid()
        {
            string[] errors;
            bool valid = CoreRoutines.IsRuleValid(RuleDefinition.ReturnNewBlankRule(SimpleRuleTypes.Pricing), out errors, new CoreRoutines.RuleValidationDataAccessWrapper(null));

            Assert.False(valid);
            Assert.Equal(new[] { "The rule has a null condition.  A condition should be added" }, errors);
        }
    }
}
