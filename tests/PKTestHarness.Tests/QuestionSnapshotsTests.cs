/*
 * Checks the question-snapshot menu commands on a line driven through a LineActionsTests instance,
 * which this class owns and disposes after each test. Each test clicks menu items by name and
 * checks the text the click shows. That text is either the generated snapshot XML or the result of
 * comparing clipboard snapshots against the line.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using Xunit;

namespace PKTestHarness.Tests
{
    /// <summary>The question snapshots of the line of LineActionsTests, generated and compared through the configurator.</summary>
    public class QuestionSnapshotsTests : IDisposable
    {
        /// <summary>
        /// xUnit builds a new instance for each test, so every test starts on its own line.
        /// </summary>
        private readonly LineActionsTests m_oLine = new LineActionsTests();

        public void Dispose()
        {
            m_oLine.Dispose();
        }

        [Fact]
        public void GenerateQuestionSnapshotsShowsEachQuestionsAnswer()
        {
            string shown = m_oLine.Click("mnuQuestionSnapshotsGenerate").Single();
            Assert.Contains("<QuestionName>COLOR</QuestionName>", shown);
            Assert.Contains("<AnswerName>WHITE</AnswerName>", shown);
        }

        [Fact]
        public void ALineUpdatedToTheLatestPKStillGivesItsQuestionSnapshots()
        {
            // The configurator hands the updated line back serialized; it stays a window and door line.
            m_oLine.Click("menuItemUpdatePK");
            Assert.Contains("<AnswerName>WHITE</AnswerName>", m_oLine.Click("mnuQuestionSnapshotsGenerate").Single());
        }

        [Fact]
        public void CompareQuestionSnapshotsReportsTheAnswersThatDiffer()
        {
            string snapshots = m_oLine.Click("mnuQuestionSnapshotsGenerate").Single();
            // Comparing an unchanged copy first sets the baseline: no differences at all.
            Clipboard.SetText(snapshots);
            Assert.Equal(new[] { "No differences were reported." }, m_oLine.Click("mnuQuestionSnapshotsCompareClipboard"));
            // Turning the WHITE answer into BLACK makes the pasted snapshot disagree with the
            // line, so a Changed entry carrying both answer IDs and the window set is expected.
            Clipboard.SetText(snapshots.Replace(">WHITE<", ">BLACK<"));
            string changes = m_oLine.Click("mnuQuestionSnapshotsCompareClipboard").Single();
            Assert.Contains("<ChangeType>Changed</ChangeType>", changes);
            Assert.Contains("<PreviousAnswerID>", changes);
            Assert.Contains("<AnswerID>", changes);
            Assert.Contains("<WindowSetID>", changes);
        }
    }
}
