/*
 * Builds windows with questions, dimensions, wrapping questions, a sub-unit, a grille pattern and
 * glass. It lists some of their IDs in a StandardGroupQuestions and runs
 * clsWindowStandardSerializeFilter over them in place. The first test expects only the listed
 * questions and dimensions to remain, each switched to answered by standard, and the kept
 * dimension's answers cleared. The second test passes true to the constructor and lists nothing
 * for dimensions, yet the height is kept unchanged. There, only the grille entry whose ID equals
 * the pattern's GPI decides which pattern and glass questions survive.
 */
using System;
using System.Collections;
using TormeVex;
using Xunit;

namespace WeltaRia.Client.Tests
{
    public class StandardSerializeFilterTests
    {
        /// <summary>
        /// Every question starts answered by default, so an AnsweredBy.Standard after filtering
        /// shows the filter changed it.
        /// </summary>
        private static Question Q(string name, QuestionList list)
        {
            var q = new Question { BackendName = name, AnsweredBy = AnsweredBy.Default };
            list.Add(q);
            return q;
        }

        private static QuestionGroup Group(QuestionGroupList groups)
        {
            var g = new QuestionGroup();
            groups.Add(g);
            return g;
        }

        /// <summary>
        /// A grille pattern whose Initialize and ApplyLayout do nothing, so it can hold questions
        /// without any layout work.
        /// </summary>
        private class Pattern : AGrillePattern
        {
            public override void Initialize() { }
            public override void ApplyLayout() { }
        }

        [Fact]
        public void StandardSerializationKeepsOnlyTheStandardGroupsSelections()
        {
            // ParentWrapping is set because the wrapping's question groups are filtered along with
            // the window's.
            var window = new Window { Dimensions = new DimensionList(), ParentWrapping = new VSAWrapping() };
            var windowGroup = Group(window.QuestionGroups);
            Question color = Q("Color", windowGroup.Questions), hardware = Q("Hardware", windowGroup.Questions);
            var width = new Dimension { DimensionID = Guid.NewGuid(), AnsweredBy = AnsweredBy.Default };
            // The kept width starts with an answer of 36, which the filter must clear.
            width.Answers.Add(new Answer { BackendName = "36" });
            var height = new Dimension { DimensionID = Guid.NewGuid() };
            window.Dimensions.AddRange(new[] { width, height });
            var wrapGroup = Group(window.ParentWrapping.QuestionGroups);
            Question jamb = Q("Jamb", wrapGroup.Questions), trim = Q("Trim", wrapGroup.Questions);
            var sub = new Window { Dimensions = new DimensionList() };
            // The sub-unit's Color shares its name with the window's, so only its ID in the
            // standard list keeps it; Screen is listed nowhere and is removed.
            Question subColor = Q("Color", Group(sub.QuestionGroups).Questions), subScreen = Q("Screen", sub.QuestionGroups[0].Questions);
            window.SubUnits.Add(sub);

            var standard = new StandardGroupQuestions();
            standard.Questions.AddRange(new[] { color.QuestionID, subColor.QuestionID });
            standard.Dimensions.Add(width.DimensionID);
            standard.WrapQuestions.Add(jamb.QuestionID);

            // Filter changes the objects it is given, so the assertions read the very instances
            // built above.
            new clsWindowStandardSerializeFilter(window, new ArrayList(), standard).Filter();

            Assert.Same(color, Assert.Single(windowGroup.Questions));
            Assert.Equal(AnsweredBy.Standard, color.AnsweredBy);
            Assert.Same(width, Assert.Single(window.Dimensions));
            Assert.Equal(AnsweredBy.Standard, width.AnsweredBy);
            Assert.Empty(width.Answers);
            Assert.Same(jamb, Assert.Single(wrapGroup.Questions));
            Assert.Equal(AnsweredBy.Standard, jamb.AnsweredBy);
            Assert.Same(subColor, Assert.Single(sub.QuestionGroups[0].Questions));
            Assert.Equal(AnsweredBy.Standard, subColor.AnsweredBy);
        }

        [Fact]
        public void GlassKeepsTheQuestionsOfTheTrimmedStandardPatternAndDimensionsCanBeKept()
        {
            var window = new Window { Dimensions = new DimensionList(), ParentWrapping = new VSAWrapping() };
            // No dimension is listed in the standard, so with the true argument the height
            // survives still answered by default.
            var height = new Dimension { DimensionID = Guid.NewGuid(), AnsweredBy = AnsweredBy.Default };
            window.Dimensions.Add(height);
            var pattern = new Pattern { GPI = 7 };
            Question bars = Q("Bars", pattern.Questions), profile = Q("Profile", pattern.Questions);
            window.Grillepattern = pattern;
            var glass = new Glass();
            Question glassBars = Q("Bars", glass.Questions), glassProfile = Q("Profile", glass.Questions);
            window.glass.Add(glass);
            // Entries are matched by ID: the pattern's GPI is 7, so entry 8, listing Profile, is
            // ignored and entry 7, listing Bars, decides.
            var other = new StandardGrilleQuestion { ID = 8 };
            other.Questions.Add(profile.QuestionID);
            var match = new StandardGrilleQuestion { ID = 7 };
            match.Questions.Add(bars.QuestionID);
            var standard = new StandardGroupQuestions();
            standard.GrillePatternQuestions.AddRange(new[] { other, match });

            new clsWindowStandardSerializeFilter(window, new ArrayList(), true, standard).Filter();

            Assert.Same(height, Assert.Single(window.Dimensions));
            Assert.Equal(AnsweredBy.Default, height.AnsweredBy);
            Assert.Same(bars, Assert.Single(pattern.Questions));
            // The glass keeps only its own Bars question, now answered by standard, and drops its
            // Profile in the same way as the pattern.
            Assert.Same(glassBars, Assert.Single(glass.Questions));
            Assert.Equal(AnsweredBy.Standard, glassBars.AnsweredBy);
        }
    }
}
