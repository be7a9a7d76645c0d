/*
 * Builds small question trees in memory and runs three static business-logic members over them,
 * then checks the answers those members leave behind. QuestionOf makes a question with one answer
 * per name, each with a fresh Guid. The two answering tests nest such questions under a question
 * group, window, window set and window group, because AnswerUnansweredQuestions is handed the
 * whole window group. The window set test calls WindowsetPropChanged twice on one dimension, so
 * the second call sees the state the first left. The layout test reuses one window set across
 * three LayoutQuestionsNeedInput calls and answers a question between the last two.
 */
using System;
using TormeVex;
using Xunit;

namespace WeltaRia.BusinessLogic.Tests
{
    /// <summary>The business logic members the configurator (WeltaRia.Client) calls: answering what is unanswered, a window set question changed, the layout questions left.</summary>
    public class ConfiguratorMembersTests
    {
        /// <summary>
        /// Backend and display name are both the given name, and the question is typed
        /// QuestionTypes.Answer; answers keep the order of the arguments, which the tests rely on
        /// when they index Answers.
        /// </summary>
        private static Question QuestionOf(string name, params string[] answers)
        {
            var question = new Question { BackendName = name, DisplayName = name, QuestionType = QuestionTypes.Answer };
            foreach (string answer in answers)
            {
                // A new Guid per answer keeps answers of equal name distinct by ID.
                question.Answers.Add(new Answer { ID = Guid.NewGuid(), BackendName = answer, DisplayName = answer });
            }
            return question;
        }

        [Fact]
        public void AnswerUnansweredQuestions_GivesShownUnansweredQuestionsTheirFirstShownAnswer()
        {
            var color = QuestionOf("Color", "White", "Tan");
            // Hiding White makes Tan the first shown answer of Color, which is the answer the
            // assertion below expects.
            color.Answers[0].Visible = false;
            var hardware = QuestionOf("Hardware", "Brass", "Nickel");
            // Nickel is already chosen, so the call is expected to leave it and not move to Brass,
            // the first answer.
            hardware.CurrentAnswer = hardware.Answers[1];
            var hidden = QuestionOf("Hidden", "A");
            // A hidden question is expected to stay unanswered, so its CurrentAnswer remains null.
            hidden.Visible = false;
            var options = new QuestionGroup { BackendName = "Options" };
            options.Questions.Add(color);
            options.Questions.Add(hardware);
            options.Questions.Add(hidden);
            var window = new Window();
            window.QuestionGroups.Add(options);
            var set = new Windowset();
            set.Windows.Add(window);
            var group = new WindowGroup();
            group.WindowSets.Add(set);

            // Only the window group is given; the other three arguments are null here.
            BusinessLogicQandA.AnswerUnansweredQuestions(group, null, null, null);

            Assert.Equal("Tan", color.CurrentAnswer.BackendName);
            // An answer filled in this way is expected to be marked AnsweredBy.Default and not as
            // the user's.
            Assert.Equal(AnsweredBy.Default, color.AnsweredBy);
            Assert.Equal("Nickel", hardware.CurrentAnswer.BackendName);
            Assert.Null(hidden.CurrentAnswer);
        }

        /// <summary>As the configurator's own answering of what is unanswered: the default answer first, never a blank one (the first shown answer was taken).</summary>
        [Fact]
        public void AnswerUnansweredQuestions_GivesTheDefaultAnswerAndNoBlankOne()
        {
            // The first answer is a single space, so taking the first shown answer would land on
            // the blank one.
            var color = QuestionOf("Color", " ", "White", "Tan");
            // Tan is the third answer, yet as the default it is expected to win over both the
            // blank answer and White.
            color.DefaultAnswer = "Tan";
            // Hardware has no default, so the expected answer is Brass, the first answer that is
            // not blank.
            var hardware = QuestionOf("Hardware", " ", "Brass");
            var options = new QuestionGroup { BackendName = "Options" };
            options.Questions.Add(color);
            options.Questions.Add(hardware);
            var window = new Window();
            window.QuestionGroups.Add(options);
            var set = new Windowset();
            set.Windows.Add(window);
            var group = new WindowGroup();
            group.WindowSets.Add(set);

            BusinessLogicQandA.AnswerUnansweredQuestions(group, null, null, null);

            Assert.Equal("Tan", color.CurrentAnswer.BackendName);
            Assert.Equal("Brass", hardware.CurrentAnswer.BackendName);
        }

        [Fact]
        public void WindowsetPropChanged_AnswersTheDimensionWithTheNumberTyped_UnlessOnlyDisplayed()
        {
            var set = new Windowset();
            var width = new Dimension { BackendName = "Width" };
            // The sixth argument is true here and false in the second call, and it is the only
            // difference between the two, so it alone decides whether the typed text is stored.
            var shown = new WindowsetPropChangedParams(width, new PropChangedAnswer("36.5"), WindowSetQuestionEnum.TipToTipDistanceUpdateTextboxDropdown, set, null, true, null);
            BusinessLogicQandA.WindowsetPropChanged(shown, null, AnsweredBy.User);
            // Only the absence of 36.5 is checked, since the dimension's starting value is not
            // set.
            Assert.NotEqual(36.5f, width.CurrentFloatValue);

            var typed = new WindowsetPropChangedParams(width, new PropChangedAnswer("36.5"), WindowSetQuestionEnum.TipToTipDistanceUpdateTextboxDropdown, set, null, false, null);
            BusinessLogicQandA.WindowsetPropChanged(typed, null, AnsweredBy.User);
            // The text 36.5 is expected to be parsed to the float 36.5, stored on the dimension
            // and marked with the AnsweredBy.User that was passed in.
            Assert.Equal(36.5f, width.CurrentFloatValue);
            Assert.Equal(AnsweredBy.User, width.AnsweredBy);
        }

        [Fact]
        public void LayoutQuestionsNeedInput_FindsTheFirstShownUnansweredLayoutQuestionOfThoseKept()
        {
            var set = new Windowset();
            var wide = QuestionOf("Wide", "1", "2");
            // Wide is answered, so in list order the first unanswered question is High.
            wide.CurrentAnswer = wide.Answers[0];
            var high = QuestionOf("High", "1", "2");
            var deep = QuestionOf("Deep", "1");
            set.LayoutQuestions.Add(wide);
            set.LayoutQuestions.Add(high);
            set.LayoutQuestions.Add(deep);

            Question unanswered;
            // With null as the third argument every layout question is considered, and the out
            // parameter receives the first unanswered one.
            Assert.True(BusinessLogicLayoutQuestions.LayoutQuestionsNeedInput(set, out unanswered, null));
            Assert.Same(high, unanswered);

            // The map is keyed by the window set's ID and holds the question IDs to keep; with it,
            // Deep is expected as the question needing input instead of High.
            var keep = new System.Collections.Generic.Dictionary<Guid, System.Collections.Generic.HashSet<Guid>> { { set.ID, new System.Collections.Generic.HashSet<Guid> { deep.QuestionID } } };
            Assert.True(BusinessLogicLayoutQuestions.LayoutQuestionsNeedInput(set, out unanswered, keep));
            Assert.Same(deep, unanswered);

            // Once Deep is answered, no kept question needs input, so the call returns false.
            deep.CurrentAnswer = deep.Answers[0];
            Assert.False(BusinessLogicLayoutQuestions.LayoutQuestionsNeedInput(set, out unanswered, keep));
        }
    }
}
