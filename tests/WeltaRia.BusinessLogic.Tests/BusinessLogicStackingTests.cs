/*
 * Checks two BusinessLogicStacking rules. A stack needs one mulling site selected by ID, and the
 * side-by-side stacking type follows the new set's window count against the lower set's.
 */
using System;
using System.Collections.Generic;
using Xunit;

namespace WeltaRia.BusinessLogic.Tests
{
    /// <summary>The stacking rules the session checks before it stacks a window set.</summary>
    public class BusinessLogicStackingTests
    {
        /// <summary>
        /// The width here is only the count of default windows; no sizes are set.
        /// </summary>
        private static Windowset SetOfWidth(int windows)
        {
            var set = new Windowset();
            for (var i = 0; i < windows; i++)
            {
                set.Windows.Add(new Window());
            }

            return set;
        }

        [Fact]
        public void AStackNeedsASelectedSiteAndItsTypeFollowsTheUnitsWidths()
        {
            var first = new MullingSite();
            var second = new MullingSite();
            var sites = new MullingSiteList { first, second };

            // With no ID selected, validation gives a hard error, an empty selection and a
            // message.
            Assert.Equal(StackingValidation.HardError, BusinessLogicStacking.ValidateStacking(null, sites, new List<Guid>(), out var selected, out var message));
            Assert.Empty(selected);
            Assert.False(string.IsNullOrEmpty(message));
            // Selecting the second site's ID gives OK, that site alone and no message.
            Assert.Equal(StackingValidation.OK, BusinessLogicStacking.ValidateStacking(null, sites, new List<Guid> { second.ID }, out selected, out message));
            Assert.Same(second, Assert.Single(selected));
            Assert.Null(message);

            var parameters = new BeforeStackingRulesDisplayedParameters { NewWindowSet = SetOfWidth(1), LowerWindowset = SetOfWidth(2) };
            // A new set one window wide on a lower set of two stacks one wide; equal counts of two
            // match the lower unit, and three on two is custom.
            Assert.Equal(StackingTypes.OneWide, BusinessLogicStacking.DetermineSideBySideStackingType(parameters, false));
            parameters.NewWindowSet = SetOfWidth(2);
            Assert.Equal(2, BusinessLogicStacking.GetNewWindowsetNumberWide(parameters));
            Assert.Equal(StackingTypes.MatchLowerUnit, BusinessLogicStacking.DetermineSideBySideStackingType(parameters, false));
            parameters.NewWindowSet = SetOfWidth(3);
            Assert.Equal(StackingTypes.Custom, BusinessLogicStacking.DetermineSideBySideStackingType(parameters, false));
        }
    }
}
