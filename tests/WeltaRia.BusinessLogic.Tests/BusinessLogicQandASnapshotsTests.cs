/*
 * Snapshots one window's two questions before and after both answers change, with Grid registered
 * as the question being answered. It then reads the difference messages between the two snapshots.
 */
using System;
using System.Collections.Generic;
using Xunit;

namespace WeltaRia.BusinessLogic.Tests
{
    public class BusinessLogicQandASnapshotsTests
    {
        /// <summary>A rule changing another question's answer is noted; the question being answered is not.</summary>
        [Fact]
        public void AnAnswerChangedByARuleIsNotedButNotTheOneBeingAnswered()
        {
            var glass = Question("Glass", "Clear", "Tinted");
            var grid = Question("Grid", "None", "Colonial");
            var window = new Window { VisualIndicator = "A" };
            var questions = new QuestionGroup { BackendName = "Unit" };
            questions.Questions.AddRange(new[] { glass, grid });
            window.QuestionGroups.Add(questions);
            var set = new Windowset();
            set.Windows.Add(window);
            AWindowGroup group = new WindowGroup();
            group.WindowSets.Add(set);

            var answering = new List<QASnapshot>();
            // Registers Grid as the question being answered; the message check below expects
            // Grid's own change to be left out because of this.
            grid.BuildQASnapshotList(group, null, string.Empty, ref answering, false, null, false);
            var before = BusinessLogicQandA.BuildSnapshots(group, answering, null, null, null, null, null, null, null, null, null);
            // Both answers move to their second entry, but only the change to Glass is expected to
            // produce a message.
            glass.CurrentAnswer = glass.Answers[1];
            grid.CurrentAnswer = grid.Answers[1];
            var after = BusinessLogicQandA.BuildSnapshots(group, answering, null, null, null, null, null, null, null, null, null);

            var message = Assert.Single(BusinessLogicQandA.GetQADifferenceMessages(group, before, after, false));
            // The message names the question, the window's visual indicator A, and the display
            // names of the old and new answers.
            Assert.Equal("Glass of A was changed from Clear to Tinted.", message.Message);
        }

        private static Question Question(string name, params string[] answers)
        {
            var question = new Question { BackendName = name, DisplayName = name, QuestionID = Guid.NewGuid() };
            foreach (var answer in answers)
            {
                question.Answers.Add(new Answer { BackendName = answer, DisplayName = answer });
            }

            // The first answer listed starts out as the current one, so each question begins at
            // its first value.
            question.CurrentAnswer = question.Answers[0];
            return question;
        }
    }
}
