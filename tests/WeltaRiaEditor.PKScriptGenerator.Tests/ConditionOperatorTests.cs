/*
 * Checks that the comparisons and condition sources a rule can hold reach the generated window
 * filter correctly. Each rule starts from ScriptGeneratorTests' helper rule, which hides the
 * Colonial grid answer where Color is White, has one part of its condition changed, and is turned
 * into a filter script and compiled through that class's non-public helpers. Each test then runs
 * the compiled filter on units built to fall on either side of the condition and reads whether
 * Colonial is still visible. Tests that only inspect the script's text check how a value is
 * written as a literal.
 */
using System.Reflection;
using Xunit;

namespace WeltaRiaEditor.PKScriptGenerator.Tests
{
    /// <summary>A rule's comparison (its condition type) written into the generated window filter, compiled and run.</summary>
    public class ConditionOperatorTests
    {
        /// <summary>The window filter rule, script, compile and units of <see cref="ScriptGeneratorTests"/>.</summary>
        private static T Call<T>(string name, params object[] args)
        {
            // Invokes the named non-public static method of ScriptGeneratorTests with the given
            // arguments, using a null target because the method is static, and casts its result to
            // T.
            return (T)typeof(ScriptGeneratorTests).GetMethod(name, BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, args);
        }

        private static bool ColonialShown(WeltaRia.PKLibrary.NonCS_WindowQuestionFiltering filter, WeltaRia.AWindow unit)
        {
            // The filter sets visibility on the unit's own answers; the Colonial answer's Visible
            // is read after it has run.
            filter.WindowQuestionFiltering(unit);
            return unit.QuestionGroups["Options"].Questions["Grid"].Answers["Colonial"].Visible;
        }

        private static WeltaRia.AWindow UnitOfWidth(float width)
        {
            var unit = Call<WeltaRia.AWindow>("Unit", "White");
            // Adds a numeric Width question to the Options group, which the width rules below
            // compare against.
            unit.QuestionGroups["Options"].Questions.Add(new WeltaRia.Question { BackendName = "Width", CurrentFloatValue = width });
            return unit;
        }

        [Fact]
        public void ANotEqualRuleHidesItsAnswerWhereTheAnswerDiffers()
        {
            var rule = Call<RuleDefinition>("HideColonialWhereWhite");
            // Turns the White condition around, so Colonial is hidden on Bronze and shown on
            // White.
            rule.ConditionInformation.ConditionTypes.SourceQuestionCondition = ConditionTypes.NotEqual;

            var filter = Call<WeltaRia.PKLibrary.NonCS_WindowQuestionFiltering>("CompiledFilter", Call<string>("WindowFilterScript", rule));

            Assert.True(ColonialShown(filter, Call<WeltaRia.AWindow>("Unit", "White")));
            Assert.False(ColonialShown(filter, Call<WeltaRia.AWindow>("Unit", "Bronze")));
        }

        [Fact]
        public void AGreaterThanRuleHidesItsAnswerWhereANumericAnswerIsGreater()
        {
            var rule = Call<RuleDefinition>("HideColonialWhereWhite");
            rule.ConditionInformation.Source.QuestionName = "Width";
            rule.ConditionInformation.Source.QuestionConditionType = QuestionConditionTypes.FreeNumeric;
            // The answer is compared as a free numeric value against 10.
            rule.ConditionInformation.Source.AnswerValue = "10";
            rule.ConditionInformation.ConditionTypes.SourceQuestionCondition = ConditionTypes.GreaterThan;
            var filter = Call<WeltaRia.PKLibrary.NonCS_WindowQuestionFiltering>("CompiledFilter", Call<string>("WindowFilterScript", rule));

            // 10 is not greater than 10, so Colonial stays; 12 is, so it is hidden.
            Assert.True(ColonialShown(filter, UnitOfWidth(10f)));
            Assert.False(ColonialShown(filter, UnitOfWidth(12f)));
        }

        [Fact]
        public void ANumericAnswerWithADecimalPointKeepsItsValueUnderACommaDecimalCulture()
        {
            var rule = Call<RuleDefinition>("HideColonialWhereWhite");
            rule.ConditionInformation.Source.QuestionName = "Width";
            rule.ConditionInformation.Source.QuestionConditionType = QuestionConditionTypes.FreeNumeric;
            rule.ConditionInformation.Source.AnswerValue = "10.5";
            rule.ConditionInformation.ConditionTypes.SourceQuestionCondition = ConditionTypes.GreaterThan;
            var culture = System.Threading.Thread.CurrentThread.CurrentCulture;
            // German culture formats 10.5 as "10,5", yet the script must still carry "10.5F",
            // since VB reads numeric literals the same under any culture.
            System.Threading.Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo("de-DE");
            try
            {
                Assert.Contains(" > 10.5F", Call<string>("WindowFilterScript", rule));
            }
            finally
            {
                // Restores the thread's culture even when the assertion fails, so later tests on
                // this thread don't run under de-DE.
                System.Threading.Thread.CurrentThread.CurrentCulture = culture;
            }
        }

        /// <summary>
        /// An empty subclass, so the test can construct a wrapping to hang on the unit.
        /// </summary>
        private class Wrapping : WeltaRia.AVSAWrapping { }

        [Fact]
        public void AWrappingWidthRuleComparesWithTheWrappingsOverallFrameWidth()
        {
            var rule = Call<RuleDefinition>("HideColonialWhereWhite");
            rule.ConditionInformation.WrappingWidth = 72f;
            rule.ConditionInformation.ConditionTypes.WrappingWidthCondition = ConditionTypes.GreaterThan;
            var filter = Call<WeltaRia.PKLibrary.NonCS_WindowQuestionFiltering>("CompiledFilter", Call<string>("WindowFilterScript", rule));

            var unit = Call<WeltaRia.AWindow>("Unit", "White");
            unit.ParentWrapping = new Wrapping();
            // The filter reads the Overall Frame Width question of the wrapping's Overall
            // Dimensions group.
            var overall = new WeltaRia.QuestionGroup { BackendName = "Overall Dimensions" };
            overall.Questions.Add(new WeltaRia.Question { BackendName = "Overall Frame Width", CurrentFloatValue = 72f });
            unit.ParentWrapping.QuestionGroups.Add(overall);
            // 72 is not greater than 72, so Colonial stays; raising the width to 96 hides it on
            // the same unit.
            Assert.True(ColonialShown(filter, unit));
            overall.Questions["Overall Frame Width"].CurrentFloatValue = 96f;
            Assert.False(ColonialShown(filter, unit));
        }

        /// <summary>The window filter a template whose sub-unit conditions use their unit's grilles generates for the rule, compiled.</summary>
        private static WeltaRia.PKLibrary.NonCS_WindowQuestionFiltering SubUnitsUseUnitGrilles(RuleDefinition rule)
        {
            var data = new ScriptGeneratorTests.RulesInMemory();
            // The template flag these sub-unit tests rely on: a sub-unit's condition is met
            // through its parent unit's values.
            data.Template.SubUnitConditionUsesUnitGrilles = true;
            data.Rules[SimpleRuleTypes.WindowQAFilter] = new RuleDefinitionList { rule };
            var generator = new SimpleRuleScriptGenerator(new GenerateScriptOptions(), (WeltaRiaEditor.Data.IEditorDataAccess)data.GetTransparentProxy());
            // Generates only the window filter, for version 3.5.1020.0, and passes the result
            // through the Script helper before compiling it.
            return Call<WeltaRia.PKLibrary.NonCS_WindowQuestionFiltering>("CompiledFilter", Call<string>("Script", generator.GenerateWindowFilterScript(new System.Version(3, 5, 1020, 0))));
        }

        private static WeltaRia.AWindow SubUnitOf(WeltaRia.AWindow unit)
        {
            var subUnit = Call<WeltaRia.AWindow>("Unit", "White");
            // Only ParentWindow is set on the sub-unit, so the conditions below can hold only
            // through the parent.
            subUnit.ParentWindow = unit;
            return subUnit;
        }

        [Fact]
        public void AWindowLocationRuleOnASubUnitReadsItsMainUnitsLocation()
        {
            var rule = Call<RuleDefinition>("HideColonialWhereWhite");
            rule.ConditionInformation.WindowLocation = StandardWindowLocations.LeftFlank;
            var filter = SubUnitsUseUnitGrilles(rule);

            var unit = Call<WeltaRia.AWindow>("Unit", "White");
            unit.WindowLocation = WeltaRia.StandardWindowLocations.LeftFlank;
            // Each check builds a fresh sub-unit, so it starts from answers the filter hasn't
            // touched; LeftFlank on the parent hides Colonial, and RightFlank shows it.
            Assert.False(ColonialShown(filter, SubUnitOf(unit)));
            unit.WindowLocation = WeltaRia.StandardWindowLocations.RightFlank;
            Assert.True(ColonialShown(filter, SubUnitOf(unit)));
        }

        [Fact]
        public void AGrilleAppRuleOnASubUnitWithoutOneReadsItsUnitsGrilleApp()
        {
            var rule = Call<RuleDefinition>("HideColonialWhereWhite");
            // Replaces the Color source with a grille app source that expects 3.
            rule.ConditionInformation.Source = new SimpleRuleQuestion { Type = SimpleRuleQuestionTypes.GrilleApp, AnswerValue = "3" };
            var filter = SubUnitsUseUnitGrilles(rule);

            var unit = Call<WeltaRia.AWindow>("Unit", "White");
            unit.Grilleapp = new WeltaRia.clsGrilleApp { GAI = 3 };
            // A parent GAI of 3 meets the condition and hides Colonial; 4 doesn't.
            Assert.False(ColonialShown(filter, SubUnitOf(unit)));
            unit.Grilleapp.GAI = 4;
            Assert.True(ColonialShown(filter, SubUnitOf(unit)));
        }

        [Fact]
        public void ACustomCalculationRuleComparesWithItsWholeValue()
        {
            var rule = Call<RuleDefinition>("HideColonialWhereWhite");
            rule.ConditionInformation.CustomCalculation = new CustomCalculation { ID = 1, Name = "Glass Width" };
            // 100.015625 is 100 + 1/64, exact in a float, so the whole value must appear in the
            // literal rather than a rounded one.
            rule.ConditionInformation.CustomCalculationValue = 100.015625f;
            rule.ConditionInformation.ConditionTypes.CustomCalculationCondition = ConditionTypes.Equal;

            Assert.Contains(" = 100.015625F", Call<string>("WindowFilterScript", rule));
        }

        [Fact]
        public void ANonRectanglePolygonRuleDoesNotHoldOnARectangle()
        {
            var rule = Call<RuleDefinition>("HideColonialWhereWhite");
            rule.ConditionInformation.ShapeGroup = ShapeGroups.PolygonNotRectangle;
            rule.ConditionInformation.ConditionTypes.ShapeGroupCondition = ConditionTypes.Equal;
            var filter = Call<WeltaRia.PKLibrary.NonCS_WindowQuestionFiltering>("CompiledFilter", Call<string>("WindowFilterScript", rule));

            var rectangle = Call<WeltaRia.AWindow>("Unit", "White");
            rectangle.Shape = WeltaRia.WindowTypes.Rectangle;
            // A rectangle isn't a non-rectangle polygon, so the condition fails and Colonial stays
            // visible.
            Assert.True(ColonialShown(filter, rectangle));
        }
    }
}
