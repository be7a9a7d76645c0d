using System;
using System.IO;
using WeltaRia;
using WeltaRia.Grille;
using TormeVex;
using Xunit;

namespace WeltaRia.GrillePattern.CS.Tests
{
    /// <summary>GP12's own jobs (Initialize, QuestionChangeLogic, ApplyLayout) on pattern 12 as the class factory loads it.</summary>
    public class GP12LayoutTests
    {
        private static readonly string BuildOutput = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "bin"));

        private class Unit : AWindow { public override void GrilleAppChange() { } public override void GrillePatternChange() { } }

        /// <summary>The pattern's questions, as each pane carries its own copy of them.</summary>
        private static QuestionList PatternQuestions()
        {
            QuestionList questions = new QuestionList();
            void Add(string name, params string[] answers)
            {
                Question question = new Question { BackendName = name, DisplayName = name };
                foreach (string answer in answers)
                    question.Answers.Add(new Answer { BackendName = answer, DisplayName = answer, FloatValue = float.TryParse(answer, out float value) ? value : 0 });
                questions.Add(question);
            }
            Add("Number of Radius Bars", "1", "2");
            Add("Number of Spokes", "1", "2", "3", "4", "5");
            Add("Number Wide", "2", "3", "4", "5", "6");
            Add("Number High", "1", "2", "3", "4", "5");
            Add("Horizontal Bars", "N/A", "Run Through");
            Add("Vertical Bars", "N/A", "Run Through");
            Add("Pattern Configuration", "Standard", "Ladder", "Solid Hub");
            Add("Grille Division Type", "Typical", "Custom", "Custom Specify", "None");
            Add("Grille Bar Spacing");
            Add("Bring Horizontal Bars Through", "Yes", "No");
            Add("Bring Vertical Bars Through", "Yes", "No", "Custom Aligned");
            Add("Custom Specify Type", "Daylight Opening", "CL Coordinates from OS Glass (Baseline)");
            Add("Custom Specify Direction", "Left to Right, Bottom to Top", "Left to Right, Top to Bottom");
            Add("Flanker Spoke Angle");
            for (int i = 1; i <= 6; i++)
            {
                Add("Vertical Specify " + i);
                Add("Vertical Changed " + i, "TRUE", "FALSE");
                Add("Horizontal Specify " + i);
                Add("Horizontal Changed " + i, "TRUE", "FALSE");
            }
            Add("Number of Lites");
            Add("Number of Rectangle Lites");
            Add("Number of Radius Lites");
            return questions;
        }

        /// <summary>
        /// Pattern 12 as the class factory loads it, put on a 48 x 60 unit (radial unless given) by the grille engine
        /// (as the configurator does), over a lower pane and an upper one beside it, in the GlassList the
        /// unit's drawing makes.
        /// </summary>
        private static dynamic LoadedPattern(string grilleApp = "Colonial", WindowTypes shape = WindowTypes.wtRadial)
        {
            TelvoTia factory = new TelvoTia();
            factory.Initialize(false, null, BuildOutput, "Company", BuildOutput, null, (int)CompiledPKDLLTypes.VBNET, null, null,
                -1, false, false, string.Empty, false, false, PKCacheLogLevels.None, false);
            AGrillePattern pattern = (AGrillePattern)factory.GetObject("grillepattern", "12", "", 0);
            pattern.DisplayName = "Renaissance";
            pattern.Questions = PatternQuestions();
            pattern.LibraryObject = new VSALibrary { DataAccess = new LookupDataAccess() };
            Unit unit = new Unit { Shape = shape, Width = 48, Height = 60, Dimensions = new DimensionList(), GrilleEngine = new clsGrilleEngine(),
                Grilleapp = new clsGrilleApp { GAI = 7, DisplayName = grilleApp, BarThickness = 0.625f }, glass = new GlassList() };
            unit.glass.Add(new Glass { GlassShape = WindowTypes.WTNone, StartX = 0, StartY = 40, Width = 48, Height = 20, Questions = PatternQuestions() });
            unit.glass.Add(new Glass { GlassShape = WindowTypes.WTNone, StartX = 50, StartY = 0, Width = 48, Height = 40, Questions = PatternQuestions() });
            unit.GrilleEngine.ApplyGrillePatternToWindow(unit, pattern);
            return pattern;
        }

        private static Glass Pane(dynamic pattern, int index)
        {
            return ((System.Collections.Generic.List<Glass>)pattern.glass)[index];
        }

        private static void Answer(Glass pane, string question, string answer)
        {
            pane.Questions[question].SetCurrentAnswerAndAnsweredBy(pane.Questions[question].Answers[answer], AnsweredBy.User);
        }

        [Fact]
        public void InitializeShapesThePanesAndAnswersTheirDefaults()
        {
            dynamic pattern = LoadedPattern();
            Glass lower = Pane(pattern, 0), upper = Pane(pattern, 1);
            lower.StartY = 45;
            Question option = lower.Questions["Custom Specify Direction"];
            option.QuestionType = QuestionTypes.Option;
            option.Answers["Left to Right, Bottom to Top"].Visible = false;

            pattern.Initialize();

            // A pane without a shape takes the unit's; the pane the other starts beyond (in Y) is the
            // arch, and along X the pane the other starts beyond faces left, the other right.
            Assert.Equal(WindowTypes.wtRadial, lower.GlassShape);
            Assert.Equal(WindowTypes.wtArch, upper.GlassShape);
            Assert.Equal(FacingTypes.Left, lower.GlassFacing);
            Assert.Equal(FacingTypes.Right, upper.GlassFacing);
            // The fixed defaults; an option question is put on its first visible answer.
            foreach (Glass pane in new[] { lower, upper })
            {
                // The engine's radius bar filter leaves no count on a pane without a daylight opening.
                Assert.Null(pane.Questions["Number of Radius Bars"].CurrentAnswerBackendName);
                Assert.Equal("5", pane.Questions["Number of Spokes"].CurrentAnswerBackendName);
                Assert.Equal("6", pane.Questions["Number Wide"].CurrentAnswerBackendName);
                Assert.Equal("3", pane.Questions["Number High"].CurrentAnswerBackendName);
                Assert.Equal("N/A", pane.Questions["Vertical Bars"].CurrentAnswerBackendName);
                Assert.Equal("Standard", pane.Questions["Pattern Configuration"].CurrentAnswerBackendName);
            }
            Assert.Equal("Left to Right, Top to Bottom", option.CurrentAnswerBackendName);
        }

        [Fact]
        public void ANumberWideChangeOnTheFirstPaneDefaultsItsSpokesAndReachesUnlockedPanesOnly()
        {
            dynamic pattern = LoadedPattern();
            pattern.Initialize();
            Glass first = Pane(pattern, 0), second = Pane(pattern, 1);
            Answer(first, "Number of Radius Bars", "2");
            Question wide = first.Questions["Number Wide"];
            Question before = wide.Clone();
            Answer(first, "Number Wide", "4");

            pattern.QuestionChangeLogic(wide, before);

            // Spokes: the number wide less one, less two a radius bar past the first.
            Assert.Equal("1", first.Questions["Number of Spokes"].CurrentAnswerBackendName);
            Assert.Equal("4", second.Questions["Number Wide"].CurrentAnswerBackendName);
            Assert.Equal("3", second.Questions["Number of Spokes"].CurrentAnswerBackendName);

            // A locked pane keeps its own number wide; a change on a later pane is not passed on.
            second.Questions["Number Wide"].Locked = true;
            before = wide.Clone();
            Answer(first, "Number Wide", "5");
            pattern.QuestionChangeLogic(wide, before);
            Assert.Equal("4", second.Questions["Number Wide"].CurrentAnswerBackendName);
            second.Questions["Number Wide"].Locked = false;
            Question secondWide = second.Questions["Number Wide"];
            before = secondWide.Clone();
            Answer(second, "Number Wide", "3");
            pattern.QuestionChangeLogic(secondWide, before);
            Assert.Equal("5", wide.CurrentAnswerBackendName);
        }

        /// <summary>
        /// On a circle unit (RenaissanceBasePattern's renaissance filtering keeps a division on circle, diamond and
        /// segment panes alone), each pane answered as the user would: a custom division, 4 wide,
        /// 3 high, one radius bar, three spokes.
        /// </summary>
        private static dynamic AnsweredPattern(string grilleApp)
        {
            dynamic pattern = LoadedPattern(grilleApp, WindowTypes.Circle);
            pattern.Initialize();
            foreach (Glass pane in (System.Collections.Generic.List<Glass>)pattern.glass)
            {
                Answer(pane, "Grille Division Type", "Custom");
                Answer(pane, "Number Wide", "4");
                Answer(pane, "Number High", "3");
                Answer(pane, "Number of Radius Bars", "1");
                Answer(pane, "Number of Spokes", "3");
                Answer(pane, "Horizontal Bars", "N/A");
                Answer(pane, "Pattern Configuration", "Standard");
            }
            return pattern;
        }

        [Fact]
        public void ApplyLayoutCountsTheLitesOfEachPaneTheRenaissanceEngineKeepsDivided()
        {
            dynamic pattern = AnsweredPattern("Colonial");
            Glass circle = Pane(pattern, 0), radial = Pane(pattern, 1);
            radial.GlassShape = WindowTypes.wtRadial;

            pattern.ApplyLayout();

            // The circle pane keeps its division and is counted: GP12's counts name the radial,
            // radial prairie and rectangle shapes only, so a circle's come to none.
            Assert.Equal("Custom", circle.Questions["Grille Division Type"].CurrentAnswerBackendName);
            Assert.Equal(0f, circle.Questions["Number of Lites"].CurrentFloatValue);
            Assert.Equal(0f, circle.Questions["Number of Rectangle Lites"].CurrentFloatValue);
            // A radial pane's division is put to None and locked, and it is not counted.
            Assert.Equal("None", radial.Questions["Grille Division Type"].CurrentAnswerBackendName);
            Assert.True(radial.Questions["Grille Division Type"].Locked);
            Assert.Equal(-1f, radial.Questions["Number of Lites"].CurrentFloatValue);
            // RenaissanceBasePattern's renaissance bar builders are empty: no bars are laid out.
            Assert.Empty((GrilleBarList)pattern.GrilleBars);
        }

        [Fact]
        public void ApplyLayoutLeavesAUnitWithoutGrillesUncounted()
        {
            dynamic pattern = AnsweredPattern("None");
            pattern.ApplyLayout();
            Assert.Equal(-1f, Pane(pattern, 0).Questions["Number of Lites"].CurrentFloatValue);
            Assert.Equal("Custom", Pane(pattern, 0).Questions["Grille Division Type"].CurrentAnswerBackendName);
        }
    }
}
