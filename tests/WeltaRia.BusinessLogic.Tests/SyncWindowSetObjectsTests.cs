/*
 * Checks the window set sync used when one set replaces another: whether sync by call height or
 * call width is allowed, and which answers and dimensions the replacement takes over. A helper
 * builds a set with one window, a Color choice, and Width and Call Height dimensions.
 */
using System;
using Xunit;

namespace WeltaRia.BusinessLogic.Tests
{
    /// <summary>A window set that replaces another takes its answers.</summary>
    public class SyncWindowSetObjectsTests
    {
        private static Windowset SetWithAnswers(string color, float width, float callHeight)
        {
            var colorQuestion = new Question { BackendName = "Color", QuestionType = QuestionTypes.Answer };
            colorQuestion.Answers.Add(new Answer { ID = Guid.NewGuid(), BackendName = "White" });
            colorQuestion.Answers.Add(new Answer { ID = Guid.NewGuid(), BackendName = "Tan" });
            // The answer list is indexed by backend name, so color must be White or Tan.
            colorQuestion.CurrentAnswer = colorQuestion.Answers[color];
            var options = new QuestionGroup { BackendName = "Options" };
            options.Questions.Add(colorQuestion);
            var window = new Window();
            window.QuestionGroups.Add(options);

            var set = new Windowset();
            set.Windows.Add(window);
            set.Dimensions.Add(new Dimension { BackendName = "Width", QuestionType = QuestionTypes.Float, Value = width });
            set.Dimensions.Add(new Dimension { BackendName = "Call Height", QuestionType = QuestionTypes.Float, Value = callHeight });
            return set;
        }

        [Fact]
        public void TheNewWindowSetTakesTheOldOnesAnswersAndItsCallSizeOnlyWhenItMaySync()
        {
            var existing = SetWithAnswers("Tan", 36, 48);
            AWindowset replacement = SetWithAnswers("White", 24, 60);
            var group = new WindowGroup();
            group.WindowSets.Add(existing);

            // Call-height sync is allowed for a dimension the set has and refused for one it
            // lacks. The group-level call-width check is false here.
            Assert.True(SyncWindowSetObjects.CanSyncByCallHeight(existing, "Call Height"));
            Assert.False(SyncWindowSetObjects.CanSyncByCallHeight(existing, "Call Width"));
            Assert.False(SyncWindowSetObjects.CanSyncByCallWidth(group, "Call Width", false));

            // With the flag before the context set to false, the replacement takes the old Color
            // answer and Width but keeps its own Call Height of 60. Repeating the call with the
            // flag true also copies the old 48.
            SyncWindowSetObjects.SyncWindowSetData(group, existing, ref replacement, false, "Call Width", "Call Height", false, false,
                SynchronizationContext.ChangeSelection);
            Assert.Equal("Tan", replacement.Windows[0].QuestionGroups.FindQuestion("Color").CurrentAnswer.BackendName);
            Assert.Equal(36, replacement.Dimensions["Width"].Value);
            Assert.Equal(60, replacement.Dimensions["Call Height"].Value);

            SyncWindowSetObjects.SyncWindowSetData(group, existing, ref replacement, false, "Call Width", "Call Height", false, true,
                SynchronizationContext.ChangeSelection);
            Assert.Equal(48, replacement.Dimensions["Call Height"].Value);
        }
    }
}
