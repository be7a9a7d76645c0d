using System;
using System.IO;
using WeltaRia;
using Xunit;

namespace WeltaRia.GrillePattern.CS.Tests
{
    public class GP3Tests
    {
        private static readonly string BuildOutput = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "bin"));

        private class Unit : AWindow { public override void GrilleAppChange() { } public override void GrillePatternChange() { } }

        private static Question Asked(string name, string current, params string[] answers)
        {
            Question question = new Question { BackendName = name, DisplayName = name };
            foreach (string answer in answers)
                question.Answers.Add(new Answer { BackendName = answer, DisplayName = answer });
            question.CurrentAnswer = question.Answers[current];
            return question;
        }

        private static Question Sized(string name, float value)
        {
            return new Question { BackendName = name, DisplayName = name, CurrentFloatValue = value };
        }

        /// <summary>
        /// A pane of the given shape whose daylight opening is doWidth by 30 from (1, 1), with its
        /// bar answers, bar daylight openings of 3, a bar spacing of 2 and a ladder count of 2.
        /// </summary>
        private static Glass Pane(WindowTypes shape, FacingTypes facing, float width, float doWidth, string horizontalBars, string verticalBars)
        {
            Glass pane = new Glass { GlassShape = shape, GlassFacing = facing, Width = width, Height = 32, DOWidth = doWidth, DOHeight = 30 };
            pane.DOSegments.AddLineSegment(1, 1, 1 + doWidth, 1);
            pane.DOSegments.AddLineSegment(1 + doWidth, 1, 1 + doWidth, 31);
            pane.DOSegments.AddLineSegment(1 + doWidth, 31, 1, 31);
            pane.DOSegments.AddLineSegment(1, 31, 1, 1);
            pane.Questions.Add(Asked("Grille Division Type", "Typical", "Typical", "Custom"));
            pane.Questions.Add(Asked("Horizontal Bars", horizontalBars, horizontalBars));
            pane.Questions.Add(Asked("Vertical Bars", verticalBars, verticalBars));
            pane.Questions.Add(Asked("Number Wide", "0", "0", "1"));
            pane.Questions.Add(Sized("Horizontal Bar Daylight Opening", 3));
            pane.Questions.Add(Sized("Vertical Bar Daylight Opening", 3));
            pane.Questions.Add(Sized("Grille Bar Spacing", 2));
            pane.Questions.Add(Sized("Ladder Count", 2));
            pane.Questions.Add(Sized("Number of Lites", 9));
            return pane;
        }

        /// <summary>Pattern 3 as the class factory loads it, over a unit on grille application gai with its bar size and internal spacers answers and a 5/8 bar.</summary>
        private static dynamic LoadedPattern(int gai, string barSize, string internalSpacers, params Glass[] panes)
        {
            TelvoTia factory = new TelvoTia();
            factory.Initialize(false, null, BuildOutput, "Company", BuildOutput, null, (int)CompiledPKDLLTypes.VBNET, null, null,
                -1, false, false, string.Empty, false, false, PKCacheLogLevels.None, false);
            AGrillePattern pattern = (AGrillePattern)factory.GetObject("grillepattern", "3", "", 0);
            clsGrilleApp app = new clsGrilleApp { GAI = gai, BarThickness = 0.625f };
            app.Questions.Add(Asked("Bar Size", barSize, barSize));
            app.Questions.Add(Asked("Internal Spacers", internalSpacers, internalSpacers));
            pattern.window = new Unit { Width = 70, Height = 34, Grilleapp = app };
            pattern.glass.AddRange(panes);
            return pattern;
        }

        /// <summary>Whether pattern 3 over one pane on application gai puts stub support bars on it.</summary>
        private static bool Supported(int gai, string barSize, string internalSpacers, Glass pane)
        {
            dynamic joinery = LoadedPattern(gai, barSize, internalSpacers, pane).GetJoineryTypeForPattern(pane);
            return joinery.SupportBarsValid.ToString() == "StubSupports";
        }

        [Fact]
        public void JoineryRelabelsAndLocksEveryPaneAndShowsTheBarDaylightOpeningsOnlyForOffCenterBars()
        {
            Glass first = Pane(WindowTypes.Rectangle, FacingTypes.None, 40, 38, "Top and Bottom", "None");
            Glass last = Pane(WindowTypes.Rectangle, FacingTypes.None, 40, 38, "Centered", "Centered");
            last.Questions.Add(Sized("Number of Radius Lites", 0));
            dynamic pattern = LoadedPattern(5, "7/8", "Yes", first, last);
            dynamic joinery = pattern.GetJoineryTypeForPattern(first);

            Assert.Equal("DblPrairie", joinery.PatternType.ToString());
            Assert.Equal("MustMatchAnyGDT", joinery.BringThroughOption.ToString());
            Assert.True((bool)joinery.SurroundSettings.HasSurround);
            Assert.Equal(0.34375f, (float)joinery.SurroundSettings.SurroundSillWidth);
            pattern.GetJoineryTypeForPattern(last);
            foreach (Glass pane in new[] { first, last })
            {
                Assert.Equal("Standard Default Division", pane.Questions["Grille Division Type"].Answers["Typical"].DisplayName);
                Assert.Equal("Specify Division", pane.Questions["Grille Division Type"].Answers["Custom"].DisplayName);
                Assert.Equal("Debug Only: Number of Lites", pane.Questions["Number of Lites"].DisplayName);
                Assert.Equal(CommonLock.OnEdit, pane.Questions["Number of Lites"].CommonLocked);
            }
            Assert.True(last.Questions["Number of Radius Lites"].Locked);
            // The last pane's bar daylight openings show while any pane has bars off center.
            Assert.True(last.Questions["Horizontal Bar Daylight Opening"].Visible);
            Assert.False(last.Questions["Vertical Bar Daylight Opening"].Visible);
            // Application 5 takes no support bars.
            Assert.Equal("0", first.Questions["Number Wide"].CurrentAnswer.BackendName);
        }

        [Fact]
        public void StubSupportsGoOnlyWhereTheClearWidthBetweenTheSideLaddersPassesTheLimit()
        {
            // Two side ladders each end 3 + 2 + 0.625 in; with the 0.625 bar, a 60 wide opening
            // leaves 48.125 clear, over the 48 limit of a 5/8 bar.
            Glass wide = Pane(WindowTypes.Rectangle, FacingTypes.None, 62, 60, "None", "Left and Right");
            dynamic joinery = LoadedPattern(10, "5/8", "Yes", wide).GetJoineryTypeForPattern(wide);
            Assert.Equal("StubSupports", joinery.SupportBarsValid.ToString());
            Assert.Equal("HorizontalComponentsOnly", joinery.SupportBarPurpose.ToString());
            Assert.Equal("BetweenPrairieBars", joinery.VerticalSupportBarDivision.ToString());
            Assert.Equal("1", wide.Questions["Number Wide"].CurrentAnswer.BackendName);
            Assert.False(wide.Questions["Number Wide"].Visible);

            // 59.875 leaves exactly 48: no supports.
            Glass narrower = Pane(WindowTypes.Rectangle, FacingTypes.None, 62, 59.875f, "None", "Left and Right");
            joinery = LoadedPattern(10, "5/8", "Yes", narrower).GetJoineryTypeForPattern(narrower);
            Assert.Equal("None", joinery.SupportBarsValid.ToString());
            Assert.Equal("0", narrower.Questions["Number Wide"].CurrentAnswer.BackendName);
        }

        [Fact]
        public void TheClearLengthLimitFollowsTheGrilleApplicationBarSizeAndSpacers()
        {
            // The 60 wide opening leaves 48.125 clear: over 48, not over 68.
            Func<Glass> pane = () => Pane(WindowTypes.Rectangle, FacingTypes.None, 62, 60, "None", "Left and Right");
            Assert.False(Supported(10, "Profile 7/8", "Yes", pane()));
            Assert.False(Supported(15, "7/8", "Yes", pane()));
            Assert.True(Supported(15, "5/8", "Yes", pane()));
            Assert.False(Supported(15, "5/8", "None", pane()));
            Assert.False(Supported(7, "5/8", "Yes", pane()));
            // A centered side ladder is measured from the left across the middle of the opening
            // (its far bar 31.3125 in), so less than 48 is left.
            Assert.False(Supported(10, "5/8", "Yes", Pane(WindowTypes.Rectangle, FacingTypes.None, 62, 60, "None", "Centered")));
        }

        [Fact]
        public void AnArchedPaneTakesItsHeadLadderForItsSidesAndOneSpokeWhenItHasNoSupports()
        {
            // The head ladder's third bar is 3 + 2 * (2 + 0.625) = 8.25 in; an arched pane takes it
            // for both sides, leaving 60 - 2 * 8.25 - 0.625 = 42.875 clear, and a pane over 30 wide
            // without supports gets one spoke.
            Glass arched = Pane(WindowTypes.Follow_Points_with_Arch, FacingTypes.None, 62, 60, "Top Only", "None");
            arched.Questions["Ladder Count"].CurrentFloatValue = 3;
            dynamic joinery = LoadedPattern(10, "5/8", "Yes", arched).GetJoineryTypeForPattern(arched);
            Assert.Equal("Draw1Spoke", joinery.SpokeOptions.ToString());
            Assert.Equal("None", joinery.SupportBarsValid.ToString());

            // A clipped pane takes its head ladder (six bars: 16.125 in) for one side only, by its
            // facing: facing inside, 60 - 16.125 - 0.625 = 43.25 is left; facing neither way, 59.375.
            Glass inside = Pane(WindowTypes.Clipped_Corners, FacingTypes.Inside, 62, 60, "Top Only", "None");
            inside.Questions["Ladder Count"].CurrentFloatValue = 6;
            Glass plain = Pane(WindowTypes.Clipped_Corners, FacingTypes.Undefined, 62, 60, "Top Only", "None");
            plain.Questions["Ladder Count"].CurrentFloatValue = 6;
            Assert.True(Supported(10, "5/8", "Yes", plain));
            Assert.False(Supported(10, "5/8", "Yes", inside));
        }
    }
}
