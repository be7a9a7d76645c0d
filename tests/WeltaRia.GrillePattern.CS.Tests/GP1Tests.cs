using System;
using System.IO;
using WeltaRia;
using Xunit;

namespace WeltaRia.GrillePattern.CS.Tests
{
    public class GP1Tests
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

        private static Question Answered(string name, string answer, params string[] answers)
        {
            Question question = Asked(name, answers);
            question.CurrentAnswer = question.Answers[answer];
            return question;
        }

        /// <summary>
        /// Pattern 1 as the class factory loads it, on a unit of grille application gai with a
        /// bar of the given thickness and size, internal spacers and second bar size answered, over
        /// two panes side by side answering the division type.
        /// </summary>
        private static dynamic LoadedPattern(int gai, float barThickness, string barSize, string spacers, string secondBar, string division)
        {
            TelvoTia factory = new TelvoTia();
            factory.Initialize(false, null, BuildOutput, "Company", BuildOutput, null, (int)CompiledPKDLLTypes.VBNET, null, null,
                -1, false, false, string.Empty, false, false, PKCacheLogLevels.None, false);
            AGrillePattern pattern = (AGrillePattern)factory.GetObject("grillepattern", "1", "", 0);
            clsGrilleApp app = new clsGrilleApp { GAI = gai, BarThickness = barThickness, MinDistance = 2 };
            app.Questions.Add(Answered("Bar Size", barSize, "5/8\"", "1\" Profile"));
            app.Questions.Add(Answered("Second Bar Size", secondBar, "None", "1\""));
            app.Questions["Second Bar Size"].CurrentFloatValue = 1f;
            app.Questions.Add(Answered("Internal Spacers", spacers, "None", "Spacer"));
            pattern.Grilleapp = app;
            pattern.window = new Unit { Width = 48, Height = 30, Grilleapp = app };
            for (int i = 0; i < 2; i++)
            {
                Glass pane = new Glass { DOStartX = 2 + 22 * i, DOStartY = 2, DOWidth = 20, DOHeight = 26 };
                pane.Questions.Add(Answered("Grille Division Type", division, "Typical", "Typical 1", "Custom", "Custom Specify"));
                pane.Questions.Add(Asked("Bring Horizontal Bars Through", "Yes", "No"));
                pane.Questions.Add(Asked("Bring Vertical Bars Through", "Yes", "No"));
                pane.Questions.Add(Asked("Number of Lites"));
                pane.Questions.Add(Asked("Vertical Applied 1", "No", "Yes"));
                pattern.glass.Add(pane);
                pattern.window.glass.Add(pane);
            }
            return pattern;
        }

        [Fact]
        public void JoineryCapsTheDaylightsByBarAndSpacersAndMakesTheSecondBarACheckrail()
        {
            dynamic pattern = LoadedPattern(7, 0.625f, "5/8\"", "Spacer", "1\"", "Typical");
            dynamic joinery = pattern.GetJoineryTypeForPattern(pattern.glass[0]);

            // Internal spacers with a 5/8" bar cap a divided pane's daylights at 48.
            Assert.Equal(48f, (float)joinery.MaxDLODistance);
            Assert.Equal(2f, (float)joinery.MinDLODistance);
            Assert.True((bool)joinery.CustomSpecifyValid);
            Assert.False((bool)joinery.SurroundSettings.HasSurround);
            // A second bar size makes each bar's "Applied" answer choose the checkrail.
            Assert.True((bool)joinery.HasCheckrail);
            Assert.Equal("SelectperBar", joinery.CheckrailSetup.ToString());
            Assert.Equal(1f, (float)joinery.CheckrailThickness);

            // Every pane's questions are renamed: its place among the panes (RectangleBasePattern's description)
            // and the bar sizes name the applied bar question and its answers.
            pattern.GetJoineryTypeForPattern(pattern.glass[1]);
            Glass right = pattern.glass[1];
            Assert.Equal("Traditional Default Division", right.Questions["Grille Division Type"].Answers["Typical"].DisplayName);
            Assert.Equal("Align Vertical Bars", right.Questions["Bring Vertical Bars Through"].DisplayName);
            Assert.Equal("Debug Only: Number of Lites", right.Questions["Number of Lites"].DisplayName);
            Assert.Equal(CommonLock.NoSelect, right.Questions["Number of Lites"].CommonLocked);
            Question applied = right.Questions["Vertical Applied 1"];
            Assert.Equal("Right Vertical Bar 1", applied.DisplayName);
            Assert.Equal("5/8\"", applied.Answers["No"].DisplayName);
            Assert.Equal(10, applied.Answers["No"].Order);
            Assert.Equal("1\"", applied.Answers["Yes"].DisplayName);
            Assert.Equal(20, applied.Answers["Yes"].Order);
            Assert.StartsWith("Left ", ((Glass)pattern.glass[0]).Questions["Vertical Applied 1"].DisplayName);
        }

        [Fact]
        public void ThePatioDoorOctagonAndLightSpeedApplicationsSetTheirOwnJoinery()
        {
            // A patio door (10) caps a profile bar's daylights at 68, any other bar's at 48; an
            // undivided pane is not capped.
            Assert.Equal(68f, (float)((dynamic)LoadedPattern(10, 1f, "1\" Profile", "None", "None", "Typical")).GetJoineryTypeForPattern(new Glass { Questions = { Answered("Grille Division Type", "Typical", "Typical") } }).MaxDLODistance);
            dynamic pattern = LoadedPattern(10, 0.625f, "5/8\"", "None", "None", "Typical");
            Assert.Equal(48f, (float)pattern.GetJoineryTypeForPattern(pattern.glass[0]).MaxDLODistance);
            Assert.Equal(0f, (float)pattern.GetJoineryTypeForPattern(new Glass()).MaxDLODistance);
            Assert.False((bool)pattern.GetJoineryTypeForPattern(pattern.glass[0]).HasCheckrail);

            // The octagon (20) divides from its corners, set in by the bar less its 7/16 sides
            // (at least 1/4) and the corner's 22.5 degree cut: a 1" bar leaves 1/4, so 3/8 + 3/8 tan 22.5.
            dynamic joinery = ((dynamic)LoadedPattern(20, 1f, "5/8\"", "None", "None", "Typical")).GetJoineryTypeForPattern(new Glass());
            Assert.Equal("DivisionFromCorners", joinery.OctagonDivision.ToString());
            Assert.Equal(-0.375f - 0.375f * (float)Math.Tan(Math.PI / 8), (float)joinery.OctagonOffsetFromCorner, 4);

            // Light speed (5) has an 11/32 surround, which is also its light-speed offsets.
            joinery = ((dynamic)LoadedPattern(5, 0.625f, "5/8\"", "None", "None", "Typical")).GetJoineryTypeForPattern(new Glass());
            Assert.True((bool)joinery.SurroundSettings.HasSurround);
            Assert.Equal(0.34375f, (float)joinery.SurroundSettings.SurroundSillWidth);
            Assert.Equal(0.34375f, (float)joinery.LightSpeedWidthOffset);
            Assert.Equal(0.34375f, (float)joinery.LightSpeedHeightOffset);
        }

        [Fact]
        public void AHiddenBarSizeAnswerIsRefusedForTheFirstVisibleOne()
        {
            dynamic pattern = LoadedPattern(10, 1f, "5/8\"", "None", "None", "Typical");
            Question barSize = ((AGrillePattern)pattern).Grilleapp.Questions["Bar Size"];
            barSize.Answers["5/8\""].Visible = false;
            dynamic joinery = pattern.GetJoineryTypeForPattern(pattern.glass[0]);

            // The patio door's cap and the applied bar's answer follow the profile bar it takes.
            Assert.Equal("1\" Profile", barSize.CurrentAnswer.BackendName);
            Assert.Equal(68f, (float)joinery.MaxDLODistance);
            Assert.Equal("1\" Profile", ((Glass)pattern.glass[0]).Questions["Vertical Applied 1"].Answers["No"].DisplayName);
        }
    }
}
