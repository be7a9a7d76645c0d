/*
 * Loads pattern 12 through the class factory for a chosen grille application and checks the
 * joinery type it returns, along with what that call does to the panes' lite-count questions.
 * LoadedPattern gives the pattern two bare panes that carry only the Number of Lites and Number of
 * Radius Lites questions. The test calls GetJoineryTypeForPattern through dynamic for applications
 * 5, 20 and 7.
 */
using System;
using System.IO;
using WeltaRia;
using Xunit;

namespace WeltaRia.GrillePattern.CS.Tests
{
    public class GP12Tests
    {
        private static readonly string BuildOutput = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "bin"));

        /// <summary>Pattern 12 as the class factory loads it, for grille application gai over two panes that carry the lite-count questions.</summary>
        private static AGrillePattern LoadedPattern(int gai)
        {
            TelvoTia factory = new TelvoTia();
            factory.Initialize(false, null, BuildOutput, "Company", BuildOutput, null, (int)CompiledPKDLLTypes.VBNET, null, null,
                -1, false, false, string.Empty, false, false, PKCacheLogLevels.None, false);
            AGrillePattern pattern = (AGrillePattern)factory.GetObject("grillepattern", "12", "", 0);
            // Only GAI is set on the grille application, and it is the value the joinery results
            // are checked against.
            pattern.Grilleapp = new clsGrilleApp { GAI = gai };
            for (int i = 0; i < 2; i++)
            {
                Glass pane = new Glass();
                pane.Questions.Add(new Question { BackendName = "Number of Lites", DisplayName = "Number of Lites" });
                pane.Questions.Add(new Question { BackendName = "Number of Radius Lites", DisplayName = "Number of Radius Lites" });
                pattern.glass.Add(pane);
            }
            return pattern;
        }

        [Fact]
        public void JoineryFollowsTheGrilleApplicationAndLocksEveryPanesLiteCounts()
        {
            // dynamic lets the test call GetJoineryTypeForPattern and read the returned joinery's
            // members without naming their types.
            dynamic pattern = LoadedPattern(5);
            dynamic joinery = pattern.GetJoineryTypeForPattern(pattern.glass[0]);

            Assert.Equal("Tri_Corner", joinery.TriCornerType.ToString());
            Assert.True((bool)joinery.SurroundSettings.HasSurround);
            Assert.Equal(0.34375f, (float)joinery.SurroundSettings.SurroundSideWidth);
            Assert.True((bool)joinery.CustomSpecifyValid);
            // Both panes' lite counts are marked and locked, and a second call adds no second prefix.
            pattern.GetJoineryTypeForPattern(pattern.glass[1]);
            // After the second call, both panes must carry exactly one "Debug Only: " prefix,
            // which shows the marking is not repeated when the call runs again.
            foreach (Glass pane in (System.Collections.Generic.List<Glass>)pattern.glass)
            {
                Question lites = pane.Questions["Number of Radius Lites"];
                Assert.Equal("Debug Only: Number of Radius Lites", lites.DisplayName);
                Assert.True(lites.Locked);
                Assert.Equal(CommonLock.Locked, lites.CommonLocked);
            }

            // Application 20 miters the spoke to the center below the corner, with no surround.
            joinery = ((dynamic)LoadedPattern(20)).GetJoineryTypeForPattern(new Glass());
            // A bare Glass is passed for applications 20 and 7 because only the returned joinery
            // is checked for them.
            Assert.Equal("HeadSideMitered_SpokeMiteredToCenter", joinery.TriCornerType.ToString());
            Assert.Equal("BelowCorner", joinery.CornerSpokeIntersection.ToString());
            Assert.False((bool)joinery.SurroundSettings.HasSurround);
            // Any other application keeps the lapped-to-head default.
            Assert.Equal("HeadSideMitered_SpokeLappedToHead", ((dynamic)LoadedPattern(7)).GetJoineryTypeForPattern(new Glass()).TriCornerType.ToString());
        }
    }
}
