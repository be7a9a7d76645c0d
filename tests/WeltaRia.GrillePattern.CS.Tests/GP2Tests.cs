/*
 * Tests that pattern 2, loaded through the class factory, lays out prairie bars from one pane's
 * answers and relabels and locks that pane's questions. LoadedPattern builds a fresh pattern for
 * each test: a unit on a grille application with a 3/4" bar, and one rectangular pane held in both
 * the unit's and the pattern's glass lists. The pattern and the pane each get their own question
 * list, built from the same answers. Each test calls ApplyLayout and then reads either the bars,
 * through Bars, or the pane's questions.
 */
using System;
using System.IO;
using System.Linq;
using WeltaRia;
using Xunit;

namespace WeltaRia.GrillePattern.CS.Tests
{
    public class GP2Tests
    {
        /// <summary>
        /// Four directories up from the test run directory, then into bin. The factory is given
        /// this path twice in Initialize.
        /// </summary>
        private static readonly string BuildOutput = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "bin"));

        /// <summary>
        /// A window type whose two change hooks have empty bodies, so the tests' window does
        /// nothing when its grille application or pattern changes.
        /// </summary>
        private class Unit : AWindow { public override void GrilleAppChange() { } public override void GrillePatternChange() { } }

        /// <summary>
        /// The current answer is looked up by name among the answers just added, so it must be one
        /// of them. Backend and display names start out equal, which lets the tests spot relabelled
        /// display names.
        /// </summary>
        private static Question Asked(string name, string current, params string[] answers)
        {
            Question question = new Question { BackendName = name, DisplayName = name };
            foreach (string answer in answers)
                question.Answers.Add(new Answer { BackendName = answer, DisplayName = answer });
            question.CurrentAnswer = question.Answers[current];
            return question;
        }

        /// <summary>
        /// A question with no answers that carries only a float, used for the sizes and counts.
        /// </summary>
        private static Question Sized(string name, float value)
        {
            return new Question { BackendName = name, DisplayName = name, CurrentFloatValue = value };
        }

        /// <summary>The prairie questions of one pane (and of the pattern, which the panes' are kept in step with).</summary>
        private static QuestionList PrairieQuestions(string division, string horizontalBars, string verticalBars)
        {
            QuestionList questions = new QuestionList();
            questions.Add(Asked("Grille Division Type", division, "Typical", "Typical Perimeter", "Custom", "None"));
            questions.Add(Asked("Horizontal Bars", horizontalBars, "Top & Bottom", "Top Only", "Bottom Only", "None", "Centered"));
            questions.Add(Asked("Vertical Bars", verticalBars, "Left & Right", "Left Only", "Right Only", "None", "Centered"));
            questions.Add(Asked("Number Wide", "0", "0", "1", "2"));
            questions.Add(Asked("Number High", "0", "0", "1", "2"));
            questions.Add(Asked("Number of Spokes", "1", "0", "1"));
            questions.Add(Asked("Octagon Pattern Type", "Normal", "Normal", "Vertical and Horizontal Bars Only", "Angled Bars Cut Down"));
            questions.Add(Asked("Support Bars", "None", "None", "Stub Supports", "Full Supports"));
            foreach (string through in new[] { "Bring Horizontal Bars Through", "Bring Vertical Bars Through" })
                questions.Add(Asked(through, "No", "Yes", "No", "Custom Aligned"));
            foreach (string yesNo in new[] { "Full Horizontal Bar", "Full Vertical Bar", "Standard" })
                questions.Add(Asked(yesNo, "No", "Yes", "No"));
            questions.Add(Sized("Horizontal Bar Daylight Opening", 4));
            questions.Add(Sized("Vertical Bar Daylight Opening", 4));
            questions.Add(Sized("Grille Bar Spacing", 2));
            foreach (string count in new[] { "Ladder Count", "Ladder Count Head", "Ladder Count Left", "Ladder Count Right", "Ladder Count Sill" })
                questions.Add(Sized(count, 1));
            foreach (string sized in new[] { "Frank Lite Size", "Number of Lites", "Number of Rectangle Lites", "Number of Radius Lites" })
                questions.Add(Sized(sized, 0));
            questions.Add(Asked("Frank Lite Style", "None", "None"));
            // Hidden from the start, and given no answers or value.
            questions.Add(new Question { BackendName = "Custom Specify Type", DisplayName = "Custom Specify Type", Visible = false });
            questions.Add(new Question { BackendName = "Pattern Limitations", DisplayName = "Pattern Limitations" });
            return questions;
        }

        /// <summary>A rectangular pane whose glass is width by height from (0, 0), its daylight opening one in from each side.</summary>
        private static Glass Pane(float width, float height, QuestionList questions)
        {
            // The daylight opening is one in from each edge. For example, a 30 by 40 pane has an
            // opening from (1, 1) to (29, 39), 28 wide and 38 high.
            Glass pane = new Glass { GlassShape = WindowTypes.Rectangle, Width = width, Height = height, DOStartX = 1, DOStartY = 1, DOWidth = width - 2, DOHeight = height - 2 };
            // Left side, head, right side and sill, the order WeltaRia.GrillePattern's members label a rectangle's.
            pane.GlassSegments.AddLineSegment(0, 0, 0, height);
            pane.GlassSegments.AddLineSegment(0, height, width, height);
            pane.GlassSegments.AddLineSegment(width, height, width, 0);
            pane.GlassSegments.AddLineSegment(width, 0, 0, 0);
            // The daylight segments follow the glass segments' order, each one in from its edge.
            pane.DOSegments.AddLineSegment(1, 1, 1, height - 1);
            pane.DOSegments.AddLineSegment(1, height - 1, width - 1, height - 1);
            pane.DOSegments.AddLineSegment(width - 1, height - 1, width - 1, 1);
            pane.DOSegments.AddLineSegment(width - 1, 1, 1, 1);
            // Replaces the pane's list with the one passed in, so the pane reads its own answers
            // rather than the pattern's.
            pane.Questions = questions;
            return pane;
        }

        /// <summary>Pattern 2 as the class factory loads it, over one pane of a unit on grille application gai with 3/4" bars.</summary>
        private static AGrillePattern LoadedPattern(float width, float height, string division, string horizontalBars, string verticalBars, int gai = 1)
        {
            TelvoTia factory = new TelvoTia();
            // The same factory setup as the other pattern tests; only the pattern number passed to
            // GetObject differs.
            factory.Initialize(false, null, BuildOutput, "Company", BuildOutput, null, (int)CompiledPKDLLTypes.VBNET, null, null,
                -1, false, false, string.Empty, false, false, PKCacheLogLevels.None, false);
            AGrillePattern pattern = (AGrillePattern)factory.GetObject("grillepattern", "2", "", 0);
            // A BarThickness of 0.75 matches the only Bar Size answer, 3/4".
            clsGrilleApp app = new clsGrilleApp { GAI = gai, BarThickness = 0.75f, DisplayName = "Applied" };
            app.Questions.Add(Asked("Bar Size", "3/4\"", "3/4\""));
            app.Questions.Add(Asked("Second Bar Size", "None", "None"));
            app.Questions.Add(Asked("Internal Spacers", "None", "None"));
            // The unit is the pane's size and carries a grille engine.
            pattern.window = new Unit { Width = width, Height = height, Grilleapp = app, GrilleEngine = new WeltaRia.Grille.clsGrilleEngine() };
            pattern.Questions = PrairieQuestions(division, horizontalBars, verticalBars);
            // A second list built from the same answers. The typical-division test shows that the
            // pane's copy is the one whose answers are overwritten and locked.
            Glass pane = Pane(width, height, PrairieQuestions(division, horizontalBars, verticalBars));
            // Added to both lists, so the window and the pattern see the same pane object.
            pattern.window.glass.Add(pane);
            pattern.glass.Add(pane);
            return pattern;
        }

        /// <summary>The laid-out bars as "type:startX,startY-endX,endY", to the nearest hundredth.</summary>
        private static string Bars(AGrillePattern pattern)
        {
            // Bars are listed in GrilleBars order. The 0.## format drops trailing zeros, so a bar
            // at 35.0 prints as 35.
            return string.Join(" ", pattern.GrilleBars.Cast<GrilleBar>().Select(bar => string.Format("{0}:{1:0.##},{2:0.##}-{3:0.##},{4:0.##}",
                bar.GrilleBarType, bar.DrawStartX, bar.DrawStartY, bar.DrawEndX, bar.DrawEndY)));
        }

        [Fact]
        public void LayoutPutsThePrairieBarsTheirDaylightOpeningInFromEachSideOfThePane()
        {
            // Bar daylight openings of 4 inside a daylight opening one in from the glass: a head and
            // a sill bar across it, a left and a right bar up it, whatever the pane's size.
            AGrillePattern pattern = LoadedPattern(30, 40, "Custom", "Top & Bottom", "Left & Right");
            pattern.ApplyLayout();
            // A bar sits 4 in from the daylight opening's edge and spans the whole opening. Head:
            // 39 - 4 = 35. Sill: 1 + 4 = 5. Left: 1 + 4 = 5. Right: 29 - 4 = 25. Each horizontal
            // bar runs from x = 1 to x = 29.
            Assert.Equal("Horizontal:1,35-29,35 Horizontal:1,5-29,5 Vertical:5,1-5,39 Vertical:25,1-25,39", Bars(pattern));

            pattern = LoadedPattern(44, 60, "Custom", "Top & Bottom", "Left & Right");
            pattern.ApplyLayout();
            // In the 44 by 60 pane the opening ends at (43, 59), so the head bar is at 59 - 4 = 55
            // and the right bar at 43 - 4 = 39.
            Assert.Equal("Horizontal:1,55-43,55 Horizontal:1,5-43,5 Vertical:5,1-5,59 Vertical:39,1-39,59", Bars(pattern));
        }

        [Fact]
        public void LayoutDrawsOnlyTheSidesThePanesBarAnswersName()
        {
            AGrillePattern pattern = LoadedPattern(30, 40, "Custom", "Top Only", "Left Only");
            pattern.ApplyLayout();
            // Top Only leaves just the head bar at 35, and Left Only just the left bar at 5.
            Assert.Equal("Horizontal:1,35-29,35 Vertical:5,1-5,39", Bars(pattern));
        }

        [Fact]
        public void TypicalDivisionAnswersAndLocksThePanesBarsWithTheStandardOnes()
        {
            // The standard prairie has bars on every side: a typical pane's own answers give way to it.
            AGrillePattern pattern = LoadedPattern(30, 40, "Typical", "Top Only", "None");
            // The pane asks for Top Only and no vertical bars, but its division type is Typical.
            pattern.ApplyLayout();
            Glass pane = pattern.glass[0];
            Assert.Equal("Top & Bottom", pane.Questions["Horizontal Bars"].CurrentStringValue);
            Assert.Equal("Left & Right", pane.Questions["Vertical Bars"].CurrentStringValue);
            // Both bar answers are locked after the standard answers replace the pane's own.
            Assert.True(pane.Questions["Horizontal Bars"].Locked && pane.Questions["Vertical Bars"].Locked);
            // Four bars, one per side, rather than the single head bar the pane's own answers
            // would give.
            Assert.Equal(4, pattern.GrilleBars.Count);
            // The joinery relabels the division answers and locks the debug-only lite counts.
            Assert.Equal("Standard Default Division", pane.Questions["Grille Division Type"].Answers["Typical"].DisplayName);
            Assert.Equal("Specify Division", pane.Questions["Grille Division Type"].Answers["Custom"].DisplayName);
            Assert.Equal("Debug Only: Number of Lites", pane.Questions["Number of Lites"].DisplayName);
            Assert.True(pane.Questions["Number of Lites"].Locked);
        }

        [Fact]
        public void LayoutOfAPaneWithANegativeDaylightOpeningLeavesTheBarsAsTheyWere()
        {
            AGrillePattern pattern = LoadedPattern(30, 40, "Custom", "Top & Bottom", "Left & Right");
            pattern.ApplyLayout();
            // The first layout has already produced four bars. A negative opening width is then
            // set, and the horizontal answer changed to None, before laying out again.
            pattern.glass[0].DOWidth = -1;
            pattern.glass[0].Questions["Horizontal Bars"].CurrentAnswer = pattern.glass[0].Questions["Horizontal Bars"].Answers["None"];
            pattern.ApplyLayout();
            // The count is still four, so the second layout left the bars from the first layout in
            // place.
            Assert.Equal(4, pattern.GrilleBars.Count);
        }
    }
}
