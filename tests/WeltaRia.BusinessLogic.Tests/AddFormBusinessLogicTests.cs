/*
 * Tests AddFormBusinessLogic's add and change sequence for units with no data access at all. Units
 * enter the group through RunLogicForWindowSetAdd. A unit change is four calls in this order:
 * PerformChangeUnitStart picks out the old unit by index, PerformChangeUnitNotStacking,
 * PerformChangeUnitFinish puts the replacement at that index, and PerformMullValidation drops
 * mulls that no longer fit. The second test covers the side-by-side stacking check and cancelling
 * it.
 */
using System;
using Xunit;

namespace WeltaRia.BusinessLogic.Tests
{
    /// <summary>The adding and changing of units the configuration session (WeltaRia.BusinessLogic) drives.</summary>
    public class AddFormBusinessLogicTests
    {
        [Fact]
        public void AChangedUnitTakesTheOldUnitsPlaceAndStandsAloneWithoutItsMulls()
        {
            // A null data access is enough, since nothing in these calls needs a lookup.
            var logic = new AddFormBusinessLogic(null, null, true);
            AWindowGroup group = new WindowGroup();
            var left = new Windowset();
            var leftWindow = new Window { ParentWindowset = left };
            left.Windows.Add(leftWindow);
            // A newGroup of false means the unit joined the existing group passed by ref.
            logic.RunLogicForWindowSetAdd(out var newGroup, ref group, left, EUnitType.Custom, null, Guid.Empty, null);
            // StartX 36 lets the test check that the replacement takes over the old unit's
            // position.
            var right = new Windowset { StartX = 36 };
            var rightWindow = new Window { ParentWindowset = right };
            right.Windows.Add(rightWindow);
            logic.RunLogicForWindowSetAdd(out newGroup, ref group, right, EUnitType.Custom, null, Guid.Empty, null);
            var mull = new Mull(MullOrientations.Vertical);
            mull.LeftWindows.Add(leftWindow);
            mull.RightWindows.Add(rightWindow);
            // The mull joins a window of each unit and is added straight to group.mulls, so
            // validation has a mull that refers to the window of the unit being replaced.
            group.mulls.Add(mull);
            Assert.False(newGroup);
            Assert.Same(group, right.ParentWindowGroup);

            var replacement = new Windowset();
            replacement.Windows.Add(new Window { ParentWindowset = replacement });
            // The replacement arrives with a left mull of its own, which the change must strip.
            replacement.LeftMulls.Add(new Mull(MullOrientations.Vertical));
            // Index 1 is the right unit, which comes back as oldUnit. The replacement comes back
            // as newUnit.
            logic.PerformChangeUnitStart(group, 1, replacement, out var oldUnit, out var newUnit);
            logic.PerformChangeUnitNotStacking(replacement);
            logic.PerformChangeUnitFinish(group, replacement, 1);
            logic.PerformMullValidation(group, replacement);

            Assert.Same(right, oldUnit);
            Assert.Same(replacement, newUnit);
            Assert.True(group.ChangingUnit);
            // The replacement holds index 1 after left, and the old unit's StartX of 36 has been
            // copied onto it.
            Assert.Equal(new AWindowset[] { left, replacement }, group.WindowSets);
            Assert.Equal(36, replacement.StartX);
            Assert.Empty(replacement.LeftMulls);
            // The mull that referred to rightWindow is gone, because that window's unit has left
            // the group.
            Assert.Empty(group.mulls);
        }

        [Fact]
        public void ACanceledStackingTakesTheNewUnitBackOutAndOnlyCustomAlignmentTakesStackingPoints()
        {
            var logic = new AddFormBusinessLogic(null, null, true);
            AWindowGroup group = new WindowGroup();
            var lower = new Windowset();
            // MatchLowerUnit is the stacking type the custom check refuses.
            var added = new Windowset { StackingType = StackingTypes.MatchLowerUnit };
            logic.RunLogicForWindowSetAdd(out _, ref group, lower, EUnitType.Custom, null, Guid.Empty, null);
            logic.RunLogicForWindowSetAdd(out _, ref group, added, EUnitType.Custom, null, Guid.Empty, null);
            // The same parameters object is reused after StackingType changes, so the check reads
            // the type from the window set at call time.
            var parameters = new SideBySideStackingParams(group, added, new MullingSiteList(), false);

            Assert.False(logic.PerformSideBySideStackCheckCustom(parameters));
            added.StackingType = StackingTypes.CustomAlignment;
            Assert.True(logic.PerformSideBySideStackCheckCustom(parameters));

            // Cancelling removes the added unit, leaving only the lower one.
            logic.PerformUserCanceledSideBySideStack(parameters);
            Assert.Equal(new AWindowset[] { lower }, group.WindowSets);
        }
    }
}
