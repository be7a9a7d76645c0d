/*
 * Checks how rule descriptions, validation messages and change logging phrase a rule. Each test
 * builds a blank rule of one type through RuleDefinition.ReturnNewBlankRule and sets only the
 * condition and action fields it needs. It then compares text from
 * CoreRoutines.GenerateRuleDescription, IsRuleValid, GenerateErrorReport or PKChangeControl with
 * exact or partial sentences. Data access is either null or the recording proxy from the lookup
 * table import tests.
 */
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
            // A blank pricing rule's action is a PricingRuleAction, so the cast lets the test set
            // its variable and adder.
            var action = (PricingRuleAction)rule.ActionInformation;
            action.ValueStandardPricingVariable = StandardCalculations.FrameWidth;
            action.Adder = 25;

            int splitPoint;
            string description = CoreRoutines.GenerateRuleDescription(rule, new GenerateDescriptionsContextInformation(null), out splitPoint);

            // The variable part and the adder join with "plus", and a unit-targeted condition with
            // nothing else in it reads as "for all units".
            Assert.Equal("The value of the \"FrameWidth\" variable plus 25 for all units.", description);
        }

        [Fact]
        public void AQuoteEffectiveDateConditionIsDescribedWithTheRelationTheRuleBuilderGivesIt()
        {
            RuleDefinition rule = RuleDefinition.ReturnNewBlankRule(SimpleRuleTypes.Pricing);
            rule.ConditionInformation = new SimpleRule { ConditionTarget = ConditionTargetType.Unit, QuoteEffectiveDate = new System.DateTime(2024, 3, 1) };
            // The relation is set apart from the date itself; with GreaterThanOrEqual the date
            // reads as "on or after".
            rule.ConditionInformation.ConditionTypes.QuoteEffectiveDateCondition = ConditionTypes.GreaterThanOrEqual;
            int splitPoint;

            Assert.Contains("the quote's effective date is on or after 2024-03-01", CoreRoutines.GenerateRuleDescription(rule, new GenerateDescriptionsContextInformation(null), out splitPoint));
        }

        [Fact]
        public void ABOMRulesQuestionAndDateConditionsAreJoinedWithAnd()
        {
            RuleDefinition rule = RuleDefinition.ReturnNewBlankRule(SimpleRuleTypes.WindowAssemblyExclusion);
            rule.ConditionInformation = new SimpleRule { ConditionTarget = ConditionTargetType.Unit, QuoteEffectiveDate = new System.DateTime(2024, 3, 1), Source = new SimpleRuleQuestion { Type = SimpleRuleQuestionTypes.LayoutQuestion, QuestionName = "Stacking", AnswerValue = "Twin", QuestionConditionType = QuestionConditionTypes.MultiChoiceAnswer } };
            int splitPoint;

            // No relation is set here, so the date reads as "is". The two spaces before "and" are
            // part of the expected text, where the question part meets the date part.
            Assert.Contains("Stacking Layout Question  and the quote's effective date is 2024-03-01", CoreRoutines.GenerateRuleDescription(rule, new GenerateDescriptionsContextInformation(null), out splitPoint));
        }

        [Fact]
        public void APriceBookOrEntryDoorGroupNotFoundIsDescribedByTheTargetsID()
        {
            // No price book or entry door group has the target's ID; the rule's own price book is another.
            var dataAccess = (Data.IEditorDataAccess)new LookupTableImportTests.RecordingDataAccess().GetTransparentProxy();
            // The rule's own price book is 3 and its target is 8; the target is written as its ID
            // because no price book with that ID is found.
            RuleDefinition rule = RuleDefinition.ReturnNewBlankRule(SimpleRuleTypes.DynamicPricingLookupValue);
            rule.PriceBookID = 3;
            rule.ConditionInformation = new SimpleRule { ConditionTarget = ConditionTargetType.Unit };
            rule.ActionInformation = new PricingRuleAction { TargetPriceBookID = 8 };
            int splitPoint;
            Assert.Equal("Switch the price book to price book ID 8 for all units.", CoreRoutines.GenerateRuleDescription(rule, new GenerateDescriptionsContextInformation(dataAccess), out splitPoint));

            // An entry door pricing rule takes the same path: no group 8 is found, so its ID is
            // written.
            rule = RuleDefinition.ReturnNewBlankRule(SimpleRuleTypes.EntryDoorPricing);
            rule.PriceBookID = 3;
            rule.ConditionInformation = new SimpleRule { ConditionTarget = ConditionTargetType.Unit };
            rule.ActionInformation = new EntryDoorRuleAction { TargetEntryDoorGroupID = 8 };
            Assert.Equal("Set the entry door group ID to 8 for all units.", CoreRoutines.GenerateRuleDescription(rule, new GenerateDescriptionsContextInformation(dataAccess), out splitPoint));
        }

        [Fact]
        public void ARuleWithoutAConditionIsNotValid()
        {
            string[] errors;
            // A blank rule has no condition, so validation fails with exactly this one error; the
            // wrapper is given null data access.
            bool valid = CoreRoutines.IsRuleValid(RuleDefinition.ReturnNewBlankRule(SimpleRuleTypes.Pricing), out errors, new CoreRoutines.RuleValidationDataAccessWrapper(null));

            Assert.False(valid);
            Assert.Equal(new[] { "The rule has a null condition.  A condition should be added" }, errors);
        }

        [Fact]
        public void TheErrorReportNamesARuleByItsDescriptionAndALookupTableMissingTheTargetQuestionByItsID()
        {
            RuleDefinition rule = RuleDefinition.ReturnNewBlankRule(SimpleRuleTypes.Pricing);
            rule.RuleID = 7;
            rule.Description = "Frame adder";
            var report = new CoreRoutines.ErrorReport();
            // The report's message opens with the rule's ID and its description, here 7 and "Frame
            // adder".
            CoreRoutines.GenerateErrorReport(new[] { rule }, report, false, new CoreRoutines.RuleValidationDataAccessWrapper(null));
            Assert.StartsWith("Error incountered while trying to make call to 7 for rule with name Frame adder", report.ErrorMessage.ToString());

            RuleDefinition answerRule = RuleDefinition.ReturnNewBlankRule(SimpleRuleTypes.WindowAnswersDisplayPropertyOverride);
            answerRule.ConditionInformation = new SimpleRule { ConditionTarget = ConditionTargetType.Unit, AndedRules = new SimpleRuleList() };
            answerRule.ActionInformation.TargetQuestion = new SimpleRuleQuestion { GroupName = "Main", QuestionName = "Color", QuestionID = System.Guid.NewGuid() };
            answerRule.ActionInformation.RuleLookup = new RuleLookup { ID = 9 };
            string[] errors;
            // The error names the lookup table by its ID 9 and the missing column by the target
            // question's name.
            CoreRoutines.IsRuleValid(answerRule, out errors, new CoreRoutines.RuleValidationDataAccessWrapper(null));
            Assert.Contains("Column with id Color not found in lookup table with id 9", errors);
        }

        [Fact]
        public void ARenamedRuleGroupIsLoggedWithItsOldAndNewNames()
        {
            var dataAccess = new LookupTableImportTests.RecordingDataAccess();
            // The change control gets the recording proxy, so the arguments of the saved change
            // can be read back afterward.
            var changeControl = new PKChangeControl(1, System.Guid.NewGuid(), "ann", (Data.IEditorDataAccess)dataAccess.GetTransparentProxy());
            RuleDefinition group = RuleDefinition.ReturnNewBlankRule(SimpleRuleTypes.Pricing);
            group.IsGroup = true;
            group.GroupName = "Doors";
            // The second argument is the group's old name and GroupName holds the new one;
            // argument 5 of SaveChangeControlChange carries the logged text.
            changeControl.SaveRuleModifiedChange("", "Windows", group, 0, "");
            Assert.Contains("Rule group renamed from Windows to Doors", (string)dataAccess.Arg("SaveChangeControlChange", 5));
        }
    }
}
