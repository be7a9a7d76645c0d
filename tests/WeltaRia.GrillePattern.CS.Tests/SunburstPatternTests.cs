using System;
using System.IO;
using WeltaRia;
using Xunit;

namespace WeltaRia.GrillePattern.CS.Tests
{
    public class SunburstPatternTests
    {
        private static readonly string BuildOutput = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "bin"));

        private class Unit : AWindow { public override void GrilleAppChange() { } public override void GrillePatternChange() { } }

        private static Question Asked(string name, params string[] answers)
        {
            Question question = new Question { BackendName = name, DisplayName = name };
            foreach (string answer in answers)
                question.Answers.Add(new Answer { BackendName = answer, DisplayName = answer });
            return question;
        }

        /// <summary>
        /// A sunburst pattern as the class factory loads it, for a 48 x 30 unit of the given shape on
        /// grille application 5, over one pane whose daylight opening runs from (2, 3) to (40, 27).
        /// </summary>
        private static dynamic LoadedPattern(string number, WindowTypes shape, FacingTypes facing, string hubType, LookupDataAccess data)
        {
            TelvoTia factory = new TelvoTia();
            factory.Initialize(false, null, BuildOutput, "Company", BuildOutput, null, (int)CompiledPKDLLTypes.VBNET, null, null,
                -1, false, false, string.Empty, false, false, PKCacheLogLevels.None, false);
            AGrillePattern pattern = (AGrillePattern)factory.GetObject("grillepattern", number, "", 0);
            pattern.window = new Unit { Shape = shape, Width = 48, Height = 30, SeriesName = "Series", DataAccess = data, Dimensions = new DimensionList(),
                Grilleapp = new clsGrilleApp { GAI = 5, BarThickness = 0.625f } };

            Glass pane = new Glass { GlassShape = shape, GlassFacing = facing, StartX = 2, Width = 38 };
            pane.DOSegments.AddLineSegment(2, 3, 40, 3);
            pane.DOSegments.AddLineSegment(40, 3, 40, 27);
            pane.DOSegments.AddLineSegment(40, 27, 2, 27);
            pane.DOSegments.AddLineSegment(2, 27, 2, 3);
            pane.Questions.Add(Asked("Grille Division Type", "Typical", "Custom", "Custom Specify"));
            pane.Questions.Add(Asked("Hub Type", "Open Hub", "Closed Hub", "Split Hub", "Solid Hub"));
            pane.Questions["Hub Type"].CurrentAnswer = pane.Questions["Hub Type"].Answers[hubType];
            pane.Questions.Add(Asked("Number of Spokes", "3"));
            pane.Questions["Number of Spokes"].CurrentAnswer = new Answer { BackendName = "3", FloatValue = 3 };
            pane.Questions.Add(Asked("Lower Rectangle Pattern", "Yes", "No"));
            pattern.glass.Add(pane);
            return pattern;
        }

        [Fact]
        public void GP10sSpokesAndOriginComeFromItsShapeFacingAndDaylightOpening()
        {
            LookupDataAccess data = new LookupDataAccess();
            data.Attributes["251|StandardSpokeAngles|3 Spokes|StaticDual"] = "40::90::140";
            dynamic pattern = LoadedPattern("10", WindowTypes.StaticDual, FacingTypes.Bottom, "Open Hub", data);
            dynamic joinery = pattern.GetJoineryTypeForPattern(pattern.glass[0]);

            // A dual unit's three standard spokes widen to 45/90/135 on glass 44 5/16 or wider: this
            // pane is 38, so they stay as looked up, mirrored for a bottom-facing pane.
            Assert.Equal(new double[] { 140, 90, 40 }, (double[])joinery.StaticSpokeAngles);
            Assert.Equal("Specified", joinery.SpokeAngleType.ToString());
            Assert.True((bool)joinery.SurroundSettings.HasSurround);
            Assert.Equal(0.34375f, (float)joinery.LightSpeedWidthOffset);
            // The spokes' origin of a bottom-facing pane is the unit's width less the right edge of
            // its division area: the daylight opening widened by the 11/32 surround turn-down.
            Assert.Equal(48f - (40f + 0.34375f), (float)joinery.SPO, 4);
        }

        [Fact]
        public void GP11sSpokesDivideATrapezoidsArchEquallyUnlessItsShapeHasStandardAngles()
        {
            LookupDataAccess data = new LookupDataAccess();
            dynamic pattern = LoadedPattern("11", WindowTypes.SunburstTrapezoidOverlay, FacingTypes.None, "Open Hub", data);
            Glass pane = pattern.glass[0];
            dynamic joinery = pattern.GetJoineryTypeForPattern(pane);

            // A trapezoid's spokes divide its arch in equal lengths; an overlay unit may turn its lower
            // rectangle off, and the pattern offers no open hub.
            Assert.Equal("EqualArchLengths", joinery.SpokeAngleType.ToString());
            Assert.True((bool)joinery.LowerRectangleYes_NoValid);
            Assert.False(pane.Questions["Hub Type"].Answers["Open Hub"].Visible);
            Assert.Equal("No Hub", pane.Questions["Hub Type"].Answers["Closed Hub"].DisplayName);

            // A standard angle set for the pane's shape and spoke count takes their place.
            data.Attributes["251|StandardSpokeAngles|3 Spokes|SunburstTrapezoidOverlay"] = "30::90::150";
            joinery = pattern.GetJoineryTypeForPattern(pane);
            Assert.Equal("Specified", joinery.SpokeAngleType.ToString());
            Assert.Equal(new double[] { 30, 90, 150 }, (double[])joinery.StaticSpokeAngles);
        }
    }
}
