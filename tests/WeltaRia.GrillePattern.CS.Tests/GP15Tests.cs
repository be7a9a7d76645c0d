using System;
using System.IO;
using WeltaRia;
using Xunit;

namespace WeltaRia.GrillePattern.CS.Tests
{
    public class GP15Tests
    {
        private static readonly string BuildOutput = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "bin"));

        private class Unit : AWindow { public override void GrilleAppChange() { } public override void GrillePatternChange() { } }

        private static Question Asked(string name, params string[] answers)
        {
            Question question = new Question { BackendName = name, DisplayName = name };
            foreach (string answer in answers)
                question.Answers.Add(new Answer { BackendName = answer, DisplayName = answer });
            question.CurrentAnswer = question.Answers[answers[0]];
            return question;
        }

        /// <summary>
        /// Pattern 15 as the class factory loads it, for a 48 x 30 unit of the given shape on grille
        /// application gai with 5/8 bars of the given bar size, over two panes of that shape.
        /// </summary>
        private static AGrillePattern LoadedPattern(WindowTypes shape, int gai, string barSize)
        {
            TelvoTia factory = new TelvoTia();
            factory.Initialize(false, null, BuildOutput, "Company", BuildOutput, null, (int)CompiledPKDLLTypes.VBNET, null, null,
                -1, false, false, string.Empty, false, false, PKCacheLogLevels.None, false);
            AGrillePattern pattern = (AGrillePattern)factory.GetObject("grillepattern", "15", "", 0);
            clsGrilleApp application = new clsGrilleApp { GAI = gai, BarThickness = 0.625f, LightSpeedOffsetHead = 0.25f, LightSpeedOffsetSide = 0.125f };
            application.Questions.Add(Asked("Bar Size", barSize, "1/2\" Flat"));
            pattern.window = new Unit { Shape = shape, Width = 48, Height = 30, DataAccess = new LookupDataAccess(), Dimensions = new DimensionList(), Grilleapp = application };
            for (int i = 0; i < 2; i++)
            {
                Glass pane = new Glass { GlassShape = shape, StartX = 2 + 22 * i, Width = 20 };
                pane.DOSegments.AddLineSegment(2, 3, 40, 3);
                pane.DOSegments.AddLineSegment(40, 3, 40, 27);
                pane.DOSegments.AddLineSegment(40, 27, 2, 27);
                pane.DOSegments.AddLineSegment(2, 27, 2, 3);
                pane.Questions.Add(Asked("Grille Division Type", "Typical", "Custom", "Custom Specify"));
                pane.Questions.Add(Asked("Lower Rectangle Pattern", "Yes", "No"));
                pane.Questions.Add(Asked("Number of Spokes", "3"));
                pane.Questions.Add(Asked("Hub Type", "Open Hub"));
                pane.Questions.Add(Asked("Number of Lites", "1"));
                pane.Questions.Add(Asked("Number of Radius Lites", "1"));
                pattern.glass.Add(pane);
            }
            return pattern;
        }

        /// <summary>The pattern's joinery for a pane (GP15's JoineryInfo is its own private struct: read by field name).</summary>
        private static object Joinery(AGrillePattern pattern, int pane)
        {
            return ((dynamic)pattern).GetJoineryTypeForPattern(pattern.glass[pane]);
        }

        private static object Field(object value, string name)
        {
            return value.GetType().GetField(name).GetValue(value);
        }

        [Fact]
        public void JoineryOfAnArchedPaneFollowsItsShapeAndLocksEveryPanesLiteCounts()
        {
            AGrillePattern pattern = LoadedPattern(WindowTypes.HalfEll, 5, "1/2\" Flat");
            object joinery = Joinery(pattern, 0);

            // An arched unit spaces its spokes by equal arch lengths, with eyebrows at least two bars
            // high and, over a lower rectangle pattern, half as high; the bar sits half a bar below
            // the springline.
            Assert.Equal("EqualArchLengths", Field(joinery, "SpokeAngleType").ToString());
            Assert.Equal("StandardSpoke", Field(joinery, "SpokeJoinery").ToString());
            Assert.Equal(1.25f, (float)Field(joinery, "MinEyebrowRadiusRise"));
            Assert.Equal(0.5f, (float)Field(joinery, "EyebrowMultiplier"));
            Assert.True((bool)Field(joinery, "EllipticalBarValid"));
            Assert.Equal(-0.3125f, (float)Field(joinery, "SpringlineBarOffset"));
            Assert.Equal(6f, (float)Field(joinery, "LowerRectangleMinimumDLOLegHeight"));
            Assert.Equal("Scallops", Field(joinery, "PatternTypeInfo").ToString());
            // Application 5 has an 11/32 surround, and the light-speed offsets move over with it.
            Assert.True((bool)Field(Field(joinery, "SurroundSettings"), "HasSurround"));
            Assert.Equal(0.34375f, (float)Field(Field(joinery, "SurroundSettings"), "SurroundSideWidth"));
            Assert.Equal(0.34375f, (float)Field(joinery, "LightSpeedWidthOffset"));

            // Every pane's lite counts are marked and locked, once however often the joinery runs.
            Joinery(pattern, 1);
            foreach (Glass pane in pattern.glass)
            {
                Assert.Equal("Specify Division", pane.Questions["Grille Division Type"].Answers["Custom"].DisplayName);
                Question lites = pane.Questions["Number of Radius Lites"];
                Assert.Equal("Debug Only: Number of Radius Lites", lites.DisplayName);
                Assert.True(lites.Locked);
                Assert.Equal(CommonLock.Locked, lites.CommonLocked);
            }
        }

        [Fact]
        public void ProfileAndFiveEighthsFlatBarsHaveNoEllipticalBarWhereTheBarSizeIsShown()
        {
            Assert.False((bool)Field(Joinery(LoadedPattern(WindowTypes.QtrSun, 5, "1\" Profile"), 0), "EllipticalBarValid"));
            Assert.False((bool)Field(Joinery(LoadedPattern(WindowTypes.FullEll, 5, "5/8\" Flat"), 0), "EllipticalBarValid"));

            // A hidden bar size question is not read, unless its common logic keeps it visible to the system.
            AGrillePattern pattern = LoadedPattern(WindowTypes.HalfEll, 5, "3/4\" Profile");
            Question barSize = pattern.Grilleapp.Questions["Bar Size"];
            barSize.Visible = false;
            Assert.True((bool)Field(Joinery(pattern, 0), "EllipticalBarValid"));
            barSize.CommonLogicValue = CommonLogicValues.SystemVisible;
            Assert.False((bool)Field(Joinery(pattern, 0), "EllipticalBarValid"));

            // A hidden answer gives way to the first visible one before it is read.
            barSize.Answers["3/4\" Profile"].Visible = false;
            Assert.True((bool)Field(Joinery(pattern, 0), "EllipticalBarValid"));
            Assert.Equal("1/2\" Flat", barSize.CurrentAnswerBackendName);
        }

        [Fact]
        public void AFullCircleOnAnotherApplicationHasEqualAnglesNoEyebrowRiseAndNoSurround()
        {
            object joinery = Joinery(LoadedPattern(WindowTypes.FullCircl, 10, "1\" Profile"), 0);

            Assert.Equal("EqualAngle", Field(joinery, "SpokeAngleType").ToString());
            Assert.Equal(0f, (float)Field(joinery, "MinEyebrowRadiusRise"));
            Assert.False((bool)Field(joinery, "EllipticalBarValid"));
            Assert.False((bool)Field(Field(joinery, "SurroundSettings"), "HasSurround"));
            // The light-speed offsets are the grille application's own.
            Assert.Equal(0.25f, (float)Field(joinery, "LightSpeedHeightOffset"));
            Assert.Equal(0.125f, (float)Field(joinery, "LightSpeedWidthOffset"));
        }

        [Fact]
        public void AnArchedPaneWithoutTheLowerRectangleQuestionIsRefused()
        {
            AGrillePattern pattern = LoadedPattern(WindowTypes.RectArch, 5, "1/2\" Flat");
            pattern.glass[0].Questions.Remove(pattern.glass[0].Questions["Lower Rectangle Pattern"]);

            Assert.Throws<NullReferenceException>(() => Joinery(pattern, 0));
        }
    }
}
