/*
 * Builds one window group whose single question group holds two questions, and runs global changes
 * over it through BusinessLogicGlobalChanges. The group-level call runs first, then the
 * window-question call runs twice with group-order ranges on either side of the group's order 5,
 * so each step's effect on the answers can be read off. A second test hands one existing mull to
 * two new mulls, one offering its option and one not.
 */
using System;
using System.Collections.Generic;
using TormeVex;
using Xunit;

namespace WeltaRia.BusinessLogic.Tests
{
    /// <summary>Global changes answer a group's questions, and a series change carries a mull over.</summary>
    public class BusinessLogicGlobalChangesTests
    {
        /// <summary>
        /// Answers are looked up by backend name, so the answer argument must be one of the offered
        /// names; the question is added to the group so the window holding the group holds it too.
        /// </summary>
        private static Question Ask(QuestionGroup group, string name, string answer, bool visible, params string[] answers)
        {
            var question = new Question { BackendName = name, QuestionType = QuestionTypes.Answer, Visible = visible };
            foreach (var offered in answers)
            {
                question.Answers.Add(new Answer { ID = Guid.NewGuid(), BackendName = offered });
            }

            question.CurrentAnswer = question.Answers[answer];
            group.Questions.Add(question);
            return question;
        }

        /// <summary>
        /// Each change matches one value of the named question and names the value to put in its
        /// place.
        /// </summary>
        private static GlobalChange Change(string name, string from, string to)
        {
            return new GlobalChange { Name = name, MatchValues = new List<string> { from }, ReplacementValue = to };
        }

        [Fact]
        public void ChangesAnswerTheVisibleQuestionsTheyMatchInTheirGroupOrderRangeAndOnlyWithSideEffects()
        {
            var options = new QuestionGroup { BackendName = "Options", GroupOrder = 5 };
            var color = Ask(options, "Color", "White", true, "White", "Tan");
            var grid = Ask(options, "Grid", "None", false, "None", "Colonial");
            var window = new Window();
            window.QuestionGroups.Add(options);
            var set = new Windowset();
            set.Windows.Add(window);
            var group = new WindowGroup();
            group.WindowSets.Add(set);
            // The third change asks for Black, which Color never holds here, so only the first two
            // changes can match.
            var changes = new GlobalChangeList { Change("Color", "White", "Tan"), Change("Grid", "None", "Colonial"), Change("Color", "Black", "White") };

            bool success, madeChanges;
            AWindowGroup newGroup;
            // The group-level call reports success and changes made, yet the check below expects
            // Color to be still White afterwards.
            var result = BusinessLogicGlobalChanges.ApplyGlobalChangesToWindowGroup(group, StopTypeEnum.None, changes, false, null, false,
                out success, out madeChanges, null, null, false, false, out newGroup);
            Assert.True(result.Success && success && madeChanges);
            Assert.Equal("White", color.CurrentAnswer.BackendName);

            bool recalculate = false, foundVisible = false;
            AWindowGroup after = null;
            // A range ending at 5 leaves the group of order 5 out, so nothing asks for a
            // recalculation.
            BusinessLogicGlobalChanges.ApplyGlobalChangesToWindowQuestions(group, changes, null, true, true, true, ref recalculate, ref foundVisible,
                null, true, int.MinValue, 5, null, false, ref after);
            Assert.False(recalculate);

            // A range starting at 5 takes the group in: visible Color goes from White to Tan,
            // while Grid, though its change matches, stays None because it is not visible.
            BusinessLogicGlobalChanges.ApplyGlobalChangesToWindowQuestions(group, changes, null, true, true, true, ref recalculate, ref foundVisible,
                null, true, 5, int.MaxValue, null, false, ref after);
            Assert.True(recalculate && foundVisible);
            Assert.Equal("Tan", color.CurrentAnswer.BackendName);
            Assert.Equal("None", grid.CurrentAnswer.BackendName);
        }

        [Fact]
        public void ASeriesChangeCarriesTheMullOptionAndSizeOnlyWhenTheNewMullOffersTheOption()
        {
            var existing = new Mull { SelectedMullOption = new MullOption { BackendName = "Structural" }, Value = 1.5f };
            var offering = new Mull { MullOptions = new List<MullOption> { new MullOption { BackendName = "Standard" }, new MullOption { BackendName = "Structural" } } };
            var lacking = new Mull { MullOptions = new List<MullOption> { new MullOption { BackendName = "Standard" } }, Value = 1 };

            // The existing Structural option is among the offered ones, so the sync reports true
            // and copies both the option and the size 1.5.
            Assert.True(SyncMullObjects.SyncMullData(new WindowGroup(), existing, offering, true));
            Assert.Equal("Structural", offering.SelectedMullOptionBackendName);
            Assert.Equal(1.5f, offering.Value);
            // This mull offers only Standard, so the sync reports false and the mull keeps its own
            // value of 1.
            Assert.False(SyncMullObjects.SyncMullData(new WindowGroup(), existing, lacking, true));
            Assert.Equal(1f, lacking.Value);
        }
    }
}
