/*
 * Checks that a rule's description names a question condition by the question's name and kind. A
 * layout question condition reads as the named Layout Question; after the same rule's source type
 * is switched to grille app, it reads as the named grille question.
 */
using Xunit;

namespace WeltaRiaEditor.TemplatesLogicCore.Tests
{
    public class QuestionConditionDescriptionTests
    {
        [Fact]
        public void ALayoutOrGrilleAppQuestionConditionIsDescribedByItsQuestion()
        {
            // A layout question condition as the condition control saves it (its rows' LayoutQuestion).
            RuleDefinition rule = RuleDefinition.ReturnNewBlankRule(SimpleRuleTypes.Pricing);
            rule.ConditionInformation = new SimpleRule { ConditionTarget = ConditionTargetType.Unit, Source = new SimpleRuleQuestion { Type = SimpleRuleQuestionTypes.LayoutQuestion, QuestionName = "Stacking", AnswerValue = "Twin", QuestionConditionType = QuestionConditionTypes.MultiChoiceAnswer } };
            ((PricingRuleAction)rule.ActionInformation).Adder = 25;

            // The split point comes back through an out parameter; this test reads only the
            // description text.
            int splitPoint;
            string description = CoreRoutines.GenerateRuleDescription(rule, new GenerateDescriptionsContextInformation(null), out splitPoint);

            Assert.Contains("where the Stacking Layout Question", description);

            // The condition control's grille app question rows (GrilleAppQA).
            rule.ConditionInformation.Source.Type = SimpleRuleQuestionTypes.GrilleAppQA;
            // Reusing the same rule keeps its answer, condition type and adder, so the second
            // assertion checks just the question wording.
            rule.ConditionInformation.Source.QuestionName = "Bar Width";
            description = CoreRoutines.GenerateRuleDescription(rule, new GenerateDescriptionsContextInformation(null), out splitPoint);
            Assert.Contains("where the Bar Width grille question", description);
        }
    }
}
