/*
 * Tests how the script generator writes a rule's pattern conditions and condition targets into a
 * window filter. Each test builds a rule from ScriptGeneratorTests' non-public static helpers,
 * reached by reflection, and renders it with WindowFilterScript. It then either checks the script
 * text or compiles it with CompiledFilter and runs it on sample units. The base rule,
 * HideColonialWhereWhite, leaves the Colonial answer of the Options group's Grid question hidden
 * where its condition holds, so the tests read that answer's Visible flag to see whether the
 * condition matched. Hierarchy tests link sub-units, window sets and groups with parent links in
 * both directions before filtering.
 */
using System.Reflection;
using Xunit;

namespace WeltaRiaEditor.PKScriptGenerator.Tests
{
    /// <summary>The rule builder's Like and Not Like relations (a series, product type or shape name matched to a pattern) written into the generated window filter.</summary>
    public class SearchConditionTests
    {
        /// <summary>
        /// Looks up a non-public static method of ScriptGeneratorTests by name, invokes it with the
        /// given arguments and casts the result to T. A misspelt name makes GetMethod return null,
        /// so Invoke fails with NullReferenceException, and a wrong T fails the cast.
        /// </summary>
        private static T Call<T>(string name, params object[] args)
        {
            return (T)typeof(ScriptGeneratorTests).GetMethod(name, BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, args);
        }

        /// <summary>
        /// Keeps the base rule's target and action but moves its condition from the source question
        /// to the unit's series, with the pattern "Alpha*" and the given relation. Tests may
        /// overwrite the pattern afterwards.
        /// </summary>
        private static RuleDefinition HideColonialWhereSeries(ConditionTypes relation)
        {
            var rule = Call<RuleDefinition>("HideColonialWhereWhite");
            rule.ConditionInformation.RuleConditionSearchType = RuleConditionSearchType.Series;
            rule.ConditionInformation.RuleConditionSearchString = "Alpha*";
            rule.ConditionInformation.ConditionTypes.SeriesCondition = relation;
            return rule;
        }

        /// <summary>
        /// Makes a fresh White unit on each call so one series' result can't leak into the next,
        /// then runs the filter on it. True means Colonial stayed visible, i.e. the series
        /// condition did not hold.
        /// </summary>
        private static bool ColonialShown(WeltaRia.PKLibrary.NonCS_WindowQuestionFiltering filter, string series)
        {
            var unit = Call<WeltaRia.AWindow>("Unit", "White");
            unit.SeriesName = series;
            filter.WindowQuestionFiltering(unit);
            return unit.QuestionGroups["Options"].Questions["Grid"].Answers["Colonial"].Visible;
        }

        [Fact]
        public void ASeriesLikeRuleOnTheWindowHoldsWhereTheSeriesMatchesItsPattern()
        {
            var filter = Call<WeltaRia.PKLibrary.NonCS_WindowQuestionFiltering>("CompiledFilter", Call<string>("WindowFilterScript", HideColonialWhereSeries(ConditionTypes.Like)));

            // "Alpha 2" fits "Alpha*", so Colonial is hidden; "Beta" does not, so it stays shown.
            Assert.False(ColonialShown(filter, "Alpha 2"));
            Assert.True(ColonialShown(filter, "Beta"));
        }

        [Fact]
        public void ASeriesLikeRuleWithWildcardsWithinItsPatternMatchesTheWholeSeries()
        {
            var rule = HideColonialWhereSeries(ConditionTypes.Like);
            // The pattern has a '*' inside it and a '?' at the end, so it can't be written as a
            // plain prefix test and must be matched against the whole series.
            rule.ConditionInformation.RuleConditionSearchString = "Al*a ?";
            var filter = Call<WeltaRia.PKLibrary.NonCS_WindowQuestionFiltering>("CompiledFilter", Call<string>("WindowFilterScript", rule));

            // "alpha 2" is hidden even though its first letter is lower case, so the match ignores
            // case. "Alpha 22" stays shown because '?' takes exactly one character after the
            // space, leaving a second '2' unmatched.
            Assert.False(ColonialShown(filter, "alpha 2"));
            Assert.True(ColonialShown(filter, "Alpha 22"));
        }

        [Fact]
        public void ASeriesLikeRuleWhosePatternHoldsBracesIsWrittenWithThePatternAsItStands()
        {
            var rule = HideColonialWhereSeries(ConditionTypes.Like);
            rule.ConditionInformation.RuleConditionSearchString = "{A}*";
            // Only the script text is checked here; the AllUnits target gives the loop form whose
            // variable is oW.
            rule.ConditionInformation.ConditionTarget = ConditionTargetType.AllUnits;

            // A trailing '*' becomes StartsWith of the prefix, with the braces kept unchanged in
            // the literal. The expected text stops at the opening quote's end, so further
            // arguments to StartsWith are not pinned.
            Assert.Contains("oW.SeriesName.StartsWith(\"{A}\"", Call<string>("WindowFilterScript", rule));
        }

        [Fact]
        public void ASeriesNotLikeRuleOverAllUnitsTestsEachUnitsSeriesAgainstItsPattern()
        {
            var rule = HideColonialWhereSeries(ConditionTypes.NotLike);
            rule.ConditionInformation.ConditionTarget = ConditionTargetType.AllUnits;

            string script = Call<string>("WindowFilterScript", rule);

            // AllUnits yields a loop over GetAllUnits() with each unit bound to oW.
            Assert.Contains("For Each oW As AWindow in GetAllUnits()", script);
            // NotLike is the Like test (a null-or-empty guard, then StartsWith of the part before
            // '*') wrapped in Not.
            Assert.Contains("Not (Not String.IsNullOrEmpty(oW.SeriesName) AndAlso oW.SeriesName.StartsWith(\"Alpha\"", script);
        }

        [Fact]
        public void ARuleBuiltToCheckThisUnitOrSubunitIsWrittenForTheWindowItself()
        {
            var rule = Call<RuleDefinition>("HideColonialWhereWhite");
            // With FirstObject the window passed to the filter is the one tested: the White unit
            // is hidden and the Black unit is shown.
            rule.ConditionInformation.ConditionTarget = ConditionTargetType.FirstObject;

            var filter = Call<WeltaRia.PKLibrary.NonCS_WindowQuestionFiltering>("CompiledFilter", Call<string>("WindowFilterScript", rule));

            var white = Call<WeltaRia.AWindow>("Unit", "White");
            var black = Call<WeltaRia.AWindow>("Unit", "Black");
            filter.WindowQuestionFiltering(white);
            filter.WindowQuestionFiltering(black);
            Assert.False(white.QuestionGroups["Options"].Questions["Grid"].Answers["Colonial"].Visible);
            Assert.True(black.QuestionGroups["Options"].Questions["Grid"].Answers["Colonial"].Visible);
        }

        [Fact]
        public void ARuleBuiltToCheckAnySubunitInThisUnitCompilesAndChecksTheUnitItself()
        {
            var rule = Call<RuleDefinition>("HideColonialWhereWhite");
            // Neither unit has sub-units, yet the results match the FirstObject case, so
            // AnySubObject also tests the unit itself.
            rule.ConditionInformation.ConditionTarget = ConditionTargetType.AnySubObject;

            var filter = Call<WeltaRia.PKLibrary.NonCS_WindowQuestionFiltering>("CompiledFilter", Call<string>("WindowFilterScript", rule));

            var white = Call<WeltaRia.AWindow>("Unit", "White");
            var black = Call<WeltaRia.AWindow>("Unit", "Black");
            filter.WindowQuestionFiltering(white);
            filter.WindowQuestionFiltering(black);
            Assert.False(white.QuestionGroups["Options"].Questions["Grid"].Answers["Colonial"].Visible);
            Assert.True(black.QuestionGroups["Options"].Questions["Grid"].Answers["Colonial"].Visible);
        }

        /// <summary>A black unit whose sub-unit (black) holds a white sub-unit of its own.</summary>
        private static WeltaRia.AWindow UnitWithWhiteSubUnitTwoLevelsDown()
        {
            var unit = Call<WeltaRia.AWindow>("Unit", "Black");
            var subUnit = Call<WeltaRia.AWindow>("Unit", "Black");
            var inner = Call<WeltaRia.AWindow>("Unit", "White");
            // Both outer levels are Black, so only the White unit two levels down can satisfy the
            // condition.
            unit.SubUnits.Add(subUnit);
            subUnit.ParentWindow = unit;
            subUnit.SubUnits.Add(inner);
            inner.ParentWindow = subUnit;
            return unit;
        }

        [Fact]
        public void ARuleOnAnySubunitInThisUnitSeesASubunitOfASubunit()
        {
            var rule = Call<RuleDefinition>("HideColonialWhereWhite");
            rule.ConditionInformation.ConditionTarget = ConditionTargetType.AnySubObject;
            var filter = Call<WeltaRia.PKLibrary.NonCS_WindowQuestionFiltering>("CompiledFilter", Call<string>("WindowFilterScript", rule));

            // The outer unit's Colonial ends up hidden only if the search goes below its direct
            // sub-unit.
            var unit = UnitWithWhiteSubUnitTwoLevelsDown();
            filter.WindowQuestionFiltering(unit);

            Assert.False(unit.QuestionGroups["Options"].Questions["Grid"].Answers["Colonial"].Visible);
        }

        [Fact]
        public void ARuleOnAnyUnitSubunitSeesASubunitOfASubunitOfAnotherUnit()
        {
            var rule = Call<RuleDefinition>("HideColonialWhereWhite");
            rule.ConditionInformation.ConditionTarget = ConditionTargetType.AnySubObjectOfAnyObject;
            var filter = Call<WeltaRia.PKLibrary.NonCS_WindowQuestionFiltering>("CompiledFilter", Call<string>("WindowFilterScript", rule));

            // One group holds one window set with a plain Black unit and the nested unit. The
            // filter runs on the plain unit, whose own tree has no White unit, so a hidden result
            // shows that the search reached the other unit's grandchild through the shared window
            // set and group.
            var group = new WeltaRia.WindowGroup();
            var windowset = new WeltaRia.Windowset { ParentWindowGroup = group };
            group.WindowSets.Add(windowset);
            var unit = Call<WeltaRia.AWindow>("Unit", "Black");
            foreach (var member in new[] { unit, UnitWithWhiteSubUnitTwoLevelsDown() })
            {
                member.ParentWindowset = windowset;
                windowset.Windows.Add(member);
            }
            filter.WindowQuestionFiltering(unit);

            Assert.False(unit.QuestionGroups["Options"].Questions["Grid"].Answers["Colonial"].Visible);
        }

        [Fact]
        public void AQuestionLikeRuleHoldsWhereTheAnswerMatchesItsPattern()
        {
            var rule = Call<RuleDefinition>("HideColonialWhereWhite");
            // The Like relation is put on the source question with "Bl*", so the result is the
            // reverse of the base rule: Black matches and is hidden, while White is shown.
            rule.ConditionInformation.ConditionTypes.SourceQuestionCondition = ConditionTypes.Like;
            rule.ConditionInformation.RuleConditionSearchString = "Bl*";

            var filter = Call<WeltaRia.PKLibrary.NonCS_WindowQuestionFiltering>("CompiledFilter", Call<string>("WindowFilterScript", rule));

            var white = Call<WeltaRia.AWindow>("Unit", "White");
            var black = Call<WeltaRia.AWindow>("Unit", "Black");
            filter.WindowQuestionFiltering(white);
            filter.WindowQuestionFiltering(black);
            Assert.True(white.QuestionGroups["Options"].Questions["Grid"].Answers["Colonial"].Visible);
            Assert.False(black.QuestionGroups["Options"].Questions["Grid"].Answers["Colonial"].Visible);
        }
    }
}
