/*
 * Checks that BuildQASnapshotList adds one QASnapshot per visible question to a shared list and
 * adds nothing for a hidden question. It also checks that the snapshot carries the window's ID and
 * the backend names of the question and its answer.
 */
using System.Collections.Generic;
using Xunit;

namespace WeltaRia.BusinessLogic.Tests
{
    public class QASnapshotTests
    {
        /// <summary>The question being answered is snapshotted with its answer on its window; a hidden one is left out unless asked for.</summary>
        [Fact]
        public void SnapshotHoldsTheAnswerOfAVisibleQuestion()
        {
            var clear = new Answer { BackendName = "Clear", DisplayName = "Clear glass" };
            var glass = new Question { BackendName = "Glass", CurrentAnswer = clear };
            var hidden = new Question { BackendName = "Spacer", Visible = false };
            var window = new TestWindow();
            var snapshots = new List<QASnapshot>();

            glass.BuildQASnapshotList(null, null, "Unit 1", ref snapshots, false, window, false);
            hidden.BuildQASnapshotList(null, null, "Unit 1", ref snapshots, false, window, false);

            var snapshot = Assert.Single(snapshots);
            // The three fields are compared in one array. AnswerName must be the answer's
            // BackendName "Clear", not its DisplayName "Clear glass", and ObjectID must be the ID
            // of the window passed in.
            Assert.Equal(new object[] { window.ID, "Glass", "Clear" }, new object[] { snapshot.ObjectID, snapshot.QuestionName, snapshot.AnswerName });
        }

        /// <summary>
        /// A concrete window for the snapshot call. Its grille hooks do nothing during the test.
        /// </summary>
        private class TestWindow : AWindow
        {
            public override void GrilleAppChange() { }
            public override void GrillePatternChange() { }
        }
    }
}
