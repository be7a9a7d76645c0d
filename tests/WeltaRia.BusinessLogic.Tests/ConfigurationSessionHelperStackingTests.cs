/*
 * Tests side-by-side stacking. A one-window set is placed to the right or left of a set already in
 * a group, through a mulling site. The test then checks the group's order, each set's start
 * position and the vertical mulls that link neighbouring sets. One helper builds single-window
 * sets, and another wraps the long stacking call so that each case passes only the group, the
 * added set and the sites.
 */
using Xunit;

namespace WeltaRia.BusinessLogic.Tests
{
    /// <summary>The side-by-side stacking the configuration session (WeltaRia.BusinessLogic) runs when a unit is mulled beside another.</summary>
    public class ConfigurationSessionHelperStackingTests
    {
        /// <summary>
        /// Builds a set of the given width and a fixed height of 48, holding one window whose
        /// parent is that set.
        /// </summary>
        private static Windowset OneWide(float width)
        {
            var set = new Windowset { Width = width, Height = 48 };
            set.Windows.Add(new Window { ParentWindowset = set });
            return set;
        }

        private static bool Stack(AWindowGroup group, AWindowset added, MullingSiteList sites)
        {
            // Every argument other than the added set, the sites and the group is fixed: false
            // flags, -1, the standard rules mode, and a business logic object built with null
            // arguments.
            return ConfigurationSessionHelper.PerformSideBySideStackingLogic(added, false, -1, sites, false, null,
                BeforeStackingRulesDisplayedParameters.StackingRulesMode.Standard, new AddFormBusinessLogic(null, null, true), group, null, null);
        }

        [Fact]
        public void AUnitStackedAtASiteJoinsTheGroupOnThatSideWithAMullBetween()
        {
            AWindowGroup group = new WindowGroup();
            var existing = OneWide(36);
            existing.ParentWindowGroup = group;
            group.WindowSets.Add(existing);
            var right = OneWide(24);
            var left = OneWide(30);

            // With an empty site list, the call is expected to return false and leave the existing
            // set alone in the group.
            Assert.False(Stack(group, right, new MullingSiteList()));
            Assert.Single(group.WindowSets);

            Assert.True(Stack(group, right, new MullingSiteList { new MullingSite { Windowset = existing, OnRight = true } }));
            Assert.True(Stack(group, left, new MullingSiteList { new MullingSite { Windowset = existing, OnRight = false } }));

            Assert.Equal(new AWindowset[] { left, existing, right }, group.WindowSets);
            // Worked numbers: the right set starts at the existing set's width (36), and the left
            // set starts at minus its own width (-30).
            Assert.Equal(36, right.StartX);
            Assert.Equal(-30, left.StartX);
            Assert.Equal(StackingTypes.OneWide, right.StackingType);
            Assert.Equal(2, group.mulls.Count);
            // The right-hand stack ran first, so its mull is first in the list. It has the
            // existing set on its left side and the new set on its right side, and each of those
            // sets records the mull in its matching mull list.
            var rightMull = group.mulls[0];
            Assert.Equal(MullOrientations.Vertical, rightMull.Orientation);
            Assert.Same(existing, rightMull.LeftWindowSets[0]);
            Assert.Same(right, rightMull.RightWindowSets[0]);
            Assert.Same(rightMull, existing.RightMulls[0]);
            Assert.Same(rightMull, right.LeftMulls[0]);
            Assert.Same(group.mulls[1], left.RightMulls[0]);
        }
    }
}
