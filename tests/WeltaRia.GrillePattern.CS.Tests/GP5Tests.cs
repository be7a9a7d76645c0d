/*
 * Loads grille pattern 5 through the TelvoTia class factory and checks what its
 * GetJoineryTypeForPattern returns and what that call writes back into the pane questions.
 * LoadedPattern builds a fresh factory and pattern for each case. It answers the grille
 * application's bar-size, second-bar-size, custom-size and spacer questions, then adds two panes
 * to both the window's and the pattern's glass lists. The tests reach the pattern's members
 * through dynamic and share no state.
 */
using System;
using System.IO;
using WeltaRia;
using Xunit;

namespace WeltaRia.GrillePattern.CS.Tests
{
    public class GP5Tests
    {
        /// <summary>
        /// Absolute path of the bin folder four levels above the test run's base directory. It is
        /// passed to Initialize as two of its path arguments.
        /// </summary>
        private static readonly string BuildOutput = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "bin"));

        /// <summary>
        /// Both hook overrides are empty, so setting the window's grille application or glass here
        /// does no extra work through them.
        /// </summary>
        private class Unit : AWindow { public override void GrilleAppChange() { } public override void GrillePatternChange() { } }

        /// <summary>
        /// Every answer gets the same backend and display name. The current answer is looked up
        /// among the answers just added, so current should be one of them.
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
        /// Pattern 5 as the class factory loads it, for a 36 x 48 unit on grille application gai
        /// whose bar sizes and spacers are answered, over a lower and an upper pane that each carry a
        /// lite count and an applied-bar question.
        /// </summary>
        private static dynamic LoadedPattern(int gai, string barSize, string secondBarSize, string spacers)
        {
            TelvoTia factory = new TelvoTia();
            factory.Initialize(false, null, BuildOutput, "Company", BuildOutput, null, (int)CompiledPKDLLTypes.VBNET, null, null,
                -1, false, false, string.Empty, false, false, PKCacheLogLevels.None, false);
            AGrillePattern pattern = (AGrillePattern)factory.GetObject("grillepattern", "5", "", 0);
            // The application number gai picks the case: 5 is a transom with a surround, and 7 and
            // 10 differ in daylight limits.
            clsGrilleApp app = new clsGrilleApp { GAI = gai, BarThickness = 0.75f };
            // Each bar-size question has the passed size as its only answer and also as its
            // current answer.
            app.Questions.Add(Asked("Bar Size", barSize, barSize));
            app.Questions.Add(Asked("Second Bar Size", secondBarSize, secondBarSize));
            // The check rail thickness comes from this float rather than from the answer text:
            // with second size 1 1/4" the first test expects 1.25.
            app.Questions["Second Bar Size"].CurrentFloatValue = 1.25f;
            // The custom sizes are fixed. A second bar size of "Custom" makes the joinery use
            // 1.125 and label the Yes answer "1 1/8\"".
            app.Questions.Add(Asked("Custom Bar Size", "7/8\"", "7/8\""));
            app.Questions.Add(Asked("Custom Second Bar Size", "1 1/8\"", "1 1/8\""));
            app.Questions["Custom Second Bar Size"].CurrentFloatValue = 1.125f;
            app.Questions.Add(Asked("Internal Spacers", spacers, spacers));
            pattern.window = new Unit { Width = 36, Height = 48, Grilleapp = app };
            for (int i = 0; i < 2; i++)
            {
                // Both panes span x from 2 to 34. When i is 0 the pane spans y from 2 to 22, and
                // when i is 1 it spans y from 26 to 46; the first pane is expected to be named
                // Lower.
                Glass pane = new Glass { DOStartX = 2, DOWidth = 32, DOStartY = 2 + 24 * i, DOHeight = 20 };
                pane.Questions.Add(Asked("Grille Division Type", "Typical", "Typical", "Custom", "Custom Specify"));
                pane.Questions.Add(Asked("Number of Lites", "4", "4"));
                // Yes is added before No and No is current, so the order check in the first test
                // shows the joinery reordering these answers.
                pane.Questions.Add(Asked("Horizontal Applied 1", "No", "Yes", "No"));
                pattern.window.glass.Add(pane);
                // The same pane object goes into both lists, so changes the joinery makes are
                // visible through either one.
                pattern.glass.Add(pane);
            }
            return pattern;
        }

        [Fact]
        public void JoineryLocksTheLiteCountsAndNamesEachPanesBarsByItsPlaceAndSize()
        {
            dynamic pattern = LoadedPattern(5, "3/4\"", "1 1/4\"", "None");
            dynamic joinery = pattern.GetJoineryTypeForPattern(pattern.glass[0]);
            // This call is made only for what it writes into the second pane's questions; its
            // result is not kept.
            pattern.GetJoineryTypeForPattern(pattern.glass[1]);

            // A transom (application 5) has a surround, its widths and light-speed offsets one size.
            Assert.True((bool)joinery.SurroundSettings.HasSurround);
            Assert.Equal(0.34375f, (float)joinery.SurroundSettings.SurroundSillWidth);
            Assert.Equal(0.34375f, (float)joinery.LightSpeedWidthOffset);
            Assert.True((bool)joinery.CustomSpecifyValid);
            Assert.Equal(0f, (float)joinery.MaxDLODistance);
            // A second bar size makes each bar choose its check rail, of that size.
            Assert.True((bool)joinery.CraftsmanCheckRail);
            Assert.Equal("SelectperBar", joinery.CheckRailSetup.ToString());
            Assert.Equal(1.25f, (float)joinery.CraftsmanCheckRailThickness);

            // Each pane's applied-bar question is named by the ladder engine's place of the pane in
            // the unit, once however often the joinery is asked, and offers the two bar sizes.
            string[] places = { "Lower", "Upper" };
            for (int i = 0; i < 2; i++)
            {
                Glass pane = pattern.glass[i];
                Assert.Equal("Specify Division", pane.Questions["Grille Division Type"].Answers["Custom"].DisplayName);
                Assert.Equal("Debug Only: Number of Lites", pane.Questions["Number of Lites"].DisplayName);
                Assert.True(pane.Questions["Number of Lites"].Locked);
                Question bar = pane.Questions["Horizontal Applied 1"];
                Assert.Equal(places[i] + " Horizontal Bar 1", bar.DisplayName);
                Assert.False(bar.Locked);
                Assert.Equal("1 1/4\"", bar.Answers["Yes"].DisplayName);
                Assert.Equal("3/4\"", bar.Answers["No"].DisplayName);
                Assert.True(bar.Answers["No"].Order < bar.Answers["Yes"].Order);
            }
        }

        [Fact]
        public void MaximumDaylightFollowsTheSpacersElseTheCheckRailApplication()
        {
            // Builds a new pattern on each call, with no second bar, and returns the first pane's
            // daylight maximum.
            Func<int, string, string, float> maximum = (gai, barSize, spacers) =>
            {
                dynamic pattern = LoadedPattern(gai, barSize, "None", spacers);
                return (float)pattern.GetJoineryTypeForPattern(pattern.glass[0]).MaxDLODistance;
            };
            // With Foam spacers on application 7, a 5/8" bar gives 48 and a 3/4" bar gives 68.
            // With no spacers, application 7 gives 0, which means no limit is applied.
            Assert.Equal(48f, maximum(7, "5/8\"", "Foam"));
            Assert.Equal(68f, maximum(7, "3/4\"", "Foam"));
            // Without spacers only the check rail application (10) limits: profiled bars to 68.
            Assert.Equal(68f, maximum(10, "3/4\" Profile", "None"));
            Assert.Equal(48f, maximum(10, "3/4\"", "None"));
            Assert.Equal(0f, maximum(7, "3/4\"", "None"));
        }

        [Fact]
        public void ACustomSecondBarTakesTheCustomSizeAndNoSecondBarNoCheckRail()
        {
            dynamic pattern = LoadedPattern(7, "3/4\"", "Custom", "None");
            dynamic joinery = pattern.GetJoineryTypeForPattern(pattern.glass[0]);
            Assert.Equal(1.125f, (float)joinery.CraftsmanCheckRailThickness);
            Assert.Equal("1 1/8\"", ((Glass)pattern.glass[0]).Questions["Horizontal Applied 1"].Answers["Yes"].DisplayName);
            Assert.False((bool)joinery.SurroundSettings.HasSurround);

            // A second bar size of None turns the check rail off, and the setup goes back to
            // Horizontal.
            joinery = ((dynamic)LoadedPattern(7, "3/4\"", "None", "None")).GetJoineryTypeForPattern(pattern.glass[0]);
            Assert.False((bool)joinery.CraftsmanCheckRail);
            Assert.Equal("Horizontal", joinery.CheckRailSetup.ToString());
        }

        [Fact]
        public void AHiddenSpacerAnswerIsNotReadAndAHiddenCurrentAnswerGivesWayToTheFirstShown()
        {
            dynamic pattern = LoadedPattern(7, "5/8\"", "None", "Foam");
            Question spacers = ((AGrillePattern)pattern).Grilleapp.Questions["Internal Spacers"];
            // Hiding the spacer question is enough to drop the limit: the same inputs with the
            // question visible give 48 in the daylight test.
            spacers.Visible = false;
            Assert.Equal(0f, (float)pattern.GetJoineryTypeForPattern(pattern.glass[0]).MaxDLODistance);
            string value = "";
            // With true, a hidden question gives an empty result. The stored backend name, Foam,
            // still comes back through value.
            Assert.Equal("", (string)pattern.GetQuestionCurrentBackEndValue(spacers, true, ref value));
            Assert.Equal("Foam", value);

            Question bar = ((Glass)pattern.glass[0]).Questions["Horizontal Applied 1"];
            // The current answer No is hidden, so the call falls back to the first visible answer,
            // Yes, and stores it as the question's current answer.
            bar.Answers["No"].Visible = false;
            Assert.Equal("Yes", (string)pattern.GetQuestionCurrentBackEndValue(bar, false, ref value));
            Assert.Equal("Yes", bar.CurrentAnswer.BackendName);
        }
    }
}
