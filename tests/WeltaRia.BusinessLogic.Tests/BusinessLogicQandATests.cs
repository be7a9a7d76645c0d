/*
 * Builds windows that hold a Color question, groups them into one window set, and asks
 * BusinessLogicQandA for the DEC-mode questions of a chosen selection. It then applies answers to
 * those questions and reads the results back from the windows. Generate and Choose wrap the long
 * parameter lists, so each test varies only the selection, the forced breakouts and the unit mode.
 * Later tests cover typed numbers, visual indicators, and sub units added under a selected window.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using TormeVex;
using TormeVex.PerformanceData;
using Xunit;

namespace WeltaRia.BusinessLogic.Tests
{
    /// <summary>The DEC-mode questions the session shows and the answers it applies through BusinessLogicQandA.</summary>
    public class BusinessLogicQandATests
    {
        /// <summary>
        /// The same two answer objects are added to every Color and Style question built here, so
        /// different windows offer identical instances and Assert.Same can check identity.
        /// </summary>
        private static readonly Answer White = new Answer { ID = Guid.NewGuid(), BackendName = "White", DisplayName = "White" };
        private static readonly Answer Tan = new Answer { ID = Guid.NewGuid(), BackendName = "Tan", DisplayName = "Tan" };

        private static Window WindowWithColor(Answer current)
        {
            var color = new Question { BackendName = "Color", DisplayName = "Color", QuestionType = QuestionTypes.Answer };
            color.Answers.Add(White);
            color.Answers.Add(Tan);
            color.CurrentAnswer = current;
            var group = new QuestionGroup { BackendName = "Options" };
            group.Questions.Add(color);
            var window = new Window();
            window.QuestionGroups.Add(group);
            return window;
        }

        private static WindowGroup GroupOf(params Window[] windows)
        {
            var set = new Windowset();
            foreach (var window in windows)
            {
                set.Windows.Add(window);
                // Each window is pointed back at its set as well as added to it.
                window.ParentWindowset = set;
            }

            var group = new WindowGroup();
            group.WindowSets.Add(set);
            return group;
        }

        /// <summary>
        /// Returns the DEC-mode question sections for the given selection; forceDiffers lists
        /// question identifiers to break out one window at a time, and an empty list is passed when
        /// none is given.
        /// </summary>
        private static List<QuestionSectionInformation> Generate(WindowGroup group, IEnumerable<Window> selected, List<Guid> forceDiffers = null,
            bool inSelectedUnitMode = true)
        {
            var windows = new WindowList();
            foreach (var window in selected)
            {
                windows.Add(window);
            }

            // The selected window IDs and every set ID of the group go in; the two empty mull
            // lists and the remaining nulls, -1 and false flags leave the other inputs unset.
            var parameters = new GenerateDecModeQandAParams(windows.Select(w => w.ID).ToList(), windows, group, null, null, null, inSelectedUnitMode,
                group.WindowSets.Cast<AWindowset>().Select(s => s.ID).ToList(), null, null, null, forceDiffers ?? new List<Guid>(), null, null,
                new MullList(), new MullList(), null, null, -1, null, null, null, false, false, false, false, false, false);
            return BusinessLogicQandA.GenerateDECModeQandA(parameters);
        }

        private static string ColorOf(Window window)
        {
            return window.QuestionGroups.FindQuestion("Color").CurrentAnswer.BackendName;
        }

        /// <summary>
        /// Applies the answer as code would and returns only the doOutput flag, which the tests
        /// read as whether anything changed; the other ref outputs are discarded.
        /// </summary>
        private static bool Choose(QuestionInformation question, Answer answer, WindowGroup group)
        {
            var doOutput = false;
            var resetGrilles = false;
            var refreshSets = false;
            var operation = TimedInfoOperation.Invalid;
            string target = null;
            // Numbers are shown in English units at a precision of 0.125.
            BusinessLogicQandA.ApplyMultiChoiceNonProductSelectionAnswer(question, new AnswerTag(answer), ref doOutput, ref resetGrilles, ref refreshSets,
                ref operation, ref target, new DimensionList(), group, new NumericDisplayParameters(ManufacturerMeasurementTypes.English,
                ManufacturerMeasurementTypes.English, 0.125f), new List<Guid>(), null, -1, AnsweredBy.Code, new List<Guid>());
            return doOutput;
        }

        [Fact]
        public void AChosenAnswerGoesToTheSelectedWindowsThatHoldTheQuestion()
        {
            var first = WindowWithColor(White);
            var second = WindowWithColor(White);
            var group = GroupOf(first, second);

            // With both windows selected, the one Color question they share comes back as a single
            // common question in a single section.
            var common = Generate(group, new[] { first, second }).Single().SubQuestions.Single();
            Assert.Equal(QuestionClass.WindowCommonQuestion, common.QuestionClass);
            Assert.True(Choose(common, Tan, group));
            Assert.Equal("Tan", ColorOf(first));
            Assert.Equal("Tan", ColorOf(second));
            // Choosing Tan again, now that both windows already hold it, is expected to report no
            // output.
            Assert.False(Choose(common, Tan, group));

            var height = new Dimension { BackendName = "Height", DisplayName = "Height", QuestionType = QuestionTypes.Answer };
            height.Answers.Add(White);
            group.Dimensions.Add(height);
            // With unit mode off and a group dimension added, the first section's single question
            // is that dimension, classed as a common dimension.
            var lineDimension = Generate(group, new[] { first, second }, null, false).First().SubQuestions.Single();
            Assert.Equal(QuestionClass.CommonDimension, lineDimension.QuestionClass);
            Assert.True(Choose(lineDimension, White, group));
            Assert.Same(White, height.CurrentAnswer);
            // Dropping the dimension keeps it out of the sections generated next.
            group.Dimensions.Clear();

            // Selecting only the first window turns Color into a plain window question, so White
            // reaches the first window while the second keeps Tan.
            var onlyFirst = Generate(group, new[] { first }).Single().SubQuestions.Single();
            Assert.Equal(QuestionClass.WindowQuestion, onlyFirst.QuestionClass);
            Assert.True(Choose(onlyFirst, White, group));
            Assert.Equal("White", ColorOf(first));
            Assert.Equal("Tan", ColorOf(second));
        }

        /// <summary>A grille app answer that only the earlier of the selected windows take is a change, though the last window already has it.</summary>
        [Fact]
        public void AGrilleAppAnswerIsAChangeWhenTheLastWindowAlreadyHasIt()
        {
            // Builds a window whose Style question sits in its grille app rather than in a
            // question group.
            Func<Answer, Window> windowWithStyle = current =>
            {
                var style = new Question { BackendName = "Style", DisplayName = "Style", QuestionType = QuestionTypes.Answer };
                style.Answers.Add(White);
                style.Answers.Add(Tan);
                style.CurrentAnswer = current;
                var window = new Window { Grilleapp = new clsGrilleApp() };
                window.Grilleapp.Questions.Add(style);
                return window;
            };
            var first = windowWithStyle(White);
            var last = windowWithStyle(Tan);
            var group = GroupOf(first, last);

            // The first window's Style question is passed straight in as a common question,
            // without generating any sections.
            Assert.True(Choose(new QuestionInformation { Question = (Question)first.Grilleapp.Questions[0], QuestionClass = QuestionClass.WindowCommonQuestion }, Tan, group));
            Assert.Same(Tan, ((Question)first.Grilleapp.Questions[0]).CurrentAnswer);
        }

        [Fact]
        public void DifferingAnswersBreakOutOneQuestionAWindowOnlyWhenAskedFor()
        {
            var first = WindowWithColor(White);
            var second = WindowWithColor(Tan);
            var group = GroupOf(first, second);

            // The two windows hold White and Tan, so the common question has no sub questions
            // until a breakout is asked for.
            var common = Generate(group, new[] { first, second }).Single().SubQuestions.Single();
            Assert.Null(common.SubQuestions);

            // Passing the common question's identifier as a forced differ breaks it out into one
            // question per window, in window order.
            var broken = Generate(group, new[] { first, second }, new List<Guid> { common.UniqueIdentifier }).Single().SubQuestions.Single();
            Assert.Equal(2, broken.SubQuestions.Count);
            Assert.True(broken.SubQuestions.All(q => q.IsDiffersBreakoutQuestion));
            Assert.Equal(1, broken.SubQuestions[1].DiffersBreakoutIndex);

            // Answering the breakout at index 1 reaches only the second window, and only that
            // window's ID is returned for the question.
            Assert.True(Choose(broken.SubQuestions[1], White, group));
            Assert.Equal("White", ColorOf(second));
            Assert.Equal(new[] { second.ID }, BusinessLogicQandA.GetUnitIDsForQuestionInformation(broken.SubQuestions[1], group, null, null, 1));
        }

        [Fact]
        public void ATypedNumberIsReadInTheUsersUnitsAndTextThatIsNoNumberChangesNothing()
        {
            var window = new Window();
            var options = new QuestionGroup { BackendName = "Options" };
            // A float question with no answer set; the one window is both the whole group and the
            // selection.
            options.Questions.Add(new Question { BackendName = "Depth", DisplayName = "Depth", QuestionType = QuestionTypes.Float });
            window.QuestionGroups.Add(options);
            var group = GroupOf(window);
            var depth = Generate(group, new[] { window }).Single().SubQuestions.Single();

            var doOutput = false;
            var resetGrilles = false;
            var clearCache = false;
            var operation = TimedInfoOperation.Invalid;
            string target = null;
            var display = new NumericDisplayParameters(ManufacturerMeasurementTypes.English, ManufacturerMeasurementTypes.English, 0.125f);
            // In English units "4 1/2" is read as the mixed number 4.5; the answer raises doOutput
            // and reports the question-answered operation.
            BusinessLogicQandA.ApplyTextNonProductSelectionAnswer(depth, "4 1/2", ref doOutput, ref resetGrilles, ref operation, ref target,
                new DimensionList(), group, display, new List<Guid>(), null, -1, ref clearCache, AnsweredBy.Code, new List<Guid>());
            Assert.True(doOutput);
            Assert.Equal(TimedInfoOperation.OnQuestionAnswered, operation);
            Assert.Equal(4.5f, window.QuestionGroups.FindQuestion("Depth").CurrentFloatValue);

            // doOutput and operation still hold the first call's values, so only the stored float
            // is checked: text that is not a number leaves it at 4.5.
            BusinessLogicQandA.ApplyTextNonProductSelectionAnswer(depth, "deep", ref doOutput, ref resetGrilles, ref operation, ref target,
                new DimensionList(), group, display, new List<Guid>(), null, -1, ref clearCache, AnsweredBy.Code, new List<Guid>());
            Assert.Equal(4.5f, window.QuestionGroups.FindQuestion("Depth").CurrentFloatValue);
        }

        [Fact]
        public void UnitsWithoutMarkersAreLetteredAndMullsNumberedAndANewSubUnitOfASelectedWindowIsSelected()
        {
            var first = new Window();
            var second = new Window { VisualIndicator = "X" };
            var group = GroupOf(first, second);
            var mull = new Mull(MullOrientations.Vertical) { MullID = Guid.NewGuid() };
            group.mulls.Add(mull);

            // The selectable units are captured before the sub unit exists, so they can be
            // compared with the list taken after it is added.
            var before = BusinessLogicQandA.GetSelectableUnits(group, null, false);
            BusinessLogicQandA.DetermineVisualIndicators(out var mulls, out var windows, out var windowsets, BusinessLogicQandA.GetSelectableUnits(group, null, true));
            // The first window has no indicator of its own, so it is given A and marked as
            // default; the second keeps its X.
            Assert.Equal("A", windows[first].Indicator);
            Assert.True(windows[first].IsDefault);
            Assert.Equal("X", windows[second].Indicator);
            Assert.Equal("1", mulls[mull.MullID].Indicator);
            // The set's indicator joins its windows' indicators in order, A then X.
            Assert.Equal("AX", windowsets[group.WindowSets[0]].Indicator);

            // The sash is a sub unit of the first window, whose ID is the only one selected.
            var sash = new Window { IsSubUnit = true, ParentWindow = first };
            first.SubUnits.Add(sash);
            var selected = new List<Guid> { first.ID };
            // Comparing the units before and after, the new sash under the selected first window
            // is appended to the selected list after the first window's ID.
            BusinessLogicQandA.AddNewSubUnitsAsSelectedIfChildrenOfPreviouslyFullySelectedUnits(before, BusinessLogicQandA.GetSelectableUnits(group, null, false), selected);
            Assert.Equal(new[] { first.ID, sash.ID }, selected);
        }
    }
}
