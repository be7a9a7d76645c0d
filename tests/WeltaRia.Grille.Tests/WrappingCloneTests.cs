/*
 * Checks that cloning a wrapping gives a copy whose question answers, windows and window sets can
 * change without touching the original. The test builds a wrapping with one group and one
 * question, clones it, and changes the copy in three ways. It then asserts that the original's
 * question still reads -1 and that its lists stay empty.
 */
using WeltaRia;
using Xunit;

namespace WeltaRia.Grille.Tests
{
    /// <summary>The wrapping the data access hands out for a unit: a copy of the PK cache's (WeltaRia.Data's GetMullWindowGroup).</summary>
    public class WrappingCloneTests
    {
        private class Wrapping : AVSAWrapping { }
        private class Unit : AWindow { public override void GrilleAppChange() { } public override void GrillePatternChange() { } }

        [Fact]
        public void AnsweringACachedWrappingsCopyAndGivingItWindowsLeavesTheCachedWrappingAsItWas()
        {
            AVSAWrapping cached = new Wrapping();
            cached.QuestionGroups.Add(new QuestionGroup { BackendName = "Casing-Jambs-Trim" });
            cached.QuestionGroups["Casing-Jambs-Trim"].Questions.Add(new Question { BackendName = "Jamb Depth" });

            AVSAWrapping copy = cached.Clone(null);
            copy.TrackQuestionChange(copy.QuestionGroups["Casing-Jambs-Trim"].Questions["Jamb Depth"], 4.5625f);
            copy.Windows.Add(new Unit());
            copy.WindowSets.Add(new AWindowset());

            // -1 is the value this question reads when it has never been answered, as on the
            // original here.
            Assert.Equal(-1f, cached.QuestionGroups["Casing-Jambs-Trim"].Questions["Jamb Depth"].CurrentFloatValue);
            Assert.Empty(cached.Windows);
            Assert.Empty(cached.WindowSets);
        }
    }
}
