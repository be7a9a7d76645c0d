using System.Collections.Generic;
using System.Linq;
using Xunit;
using ZALDETIA.Controls.RenderControl.Primes;

namespace WeltaRia.BusinessLogic.Tests
{
    /// <summary>Where a unit is mulled or stacked: the sites beside the group's units and the stacking points of a lower unit.</summary>
    public class BusinessLogicStackingSitesTests
    {
        private static Windowset Unit(float startX, params float[] widths)
        {
            var set = new Windowset { StartX = startX, StartY = 0, Height = 40, Width = widths.Sum() };
            var x = startX;
            foreach (var width in widths)
            {
                set.Windows.Add(new Window { StartX = x, StartY = 0, Width = width, Height = 40 });
                x += width;
            }
            return set;
        }

        /// <summary>Each unit offers a site on either side, the last unit's right current; the pick drawings carry the sites' and units' IDs.</summary>
        [Fact]
        public void SitesStandBesideEachUnit()
        {
            var group = new WindowGroup();
            var left = Unit(0, 30);
            var right = Unit(32, 30);
            group.WindowSets.Add(left);
            group.WindowSets.Add(right);

            BusinessLogicStacking.GenerateSites(group, out var sites, out var current, out var canSplitMull, out var pcs, out var multiSelect);

            Assert.Equal(new[] { "L", "R", "L", "R" }, sites.Select(s => s.OnRight ? "R" : "L"));
            Assert.Equal(new AWindowset[] { left, left, right, right }, sites.Select(s => s.Windowset));
            Assert.Same(sites[3], current);
            // The group's drawing (a container a unit) comes first, then a marker a site.
            Assert.Equal(sites.Select(s => s.ID), pcs.Cast<PrimeContainer>().Skip(pcs.Count - sites.Count).Select(pc => pc.ID));
            Assert.True(multiSelect);
            Assert.False(canSplitMull);

            var picks = BusinessLogicStacking.GenerateDrawingForSelectingWindowsets(new List<AWindowset> { left, right });
            Assert.Equal(new[] { left.ID, right.ID }, picks.Cast<PrimeContainer>().Select(pc => pc.ID));
        }

        /// <summary>A lower unit of two windows offers three stacking points; the ones asked for are selected.</summary>
        [Fact]
        public void StackingPointsAreTheLowerUnitsConnectionPoints()
        {
            BusinessLogicStacking.GetAvailableStackingPointInfo(Unit(0, 30, 30), new List<int> { 0, 2 }, false, out var pcs, out var points);

            Assert.Equal(new List<StackingPointStatus> { StackingPointStatus.Selected, StackingPointStatus.Available, StackingPointStatus.Selected }, points.Select(p => p.Status).ToList());
            Assert.Equal(3, points.Select(p => p.PC.ID).Distinct().Count());
            Assert.Equal(points.Select(p => p.PC), pcs.Cast<PrimeContainer>());
        }

        /// <summary>The new unit's windows fill the gaps between the chosen points, past the mull at the inner point; points out of order are refused.</summary>
        [Fact]
        public void CustomPointsAlignTheNewUnit()
        {
            var newUnit = Unit(0, 10, 10);
            var parameters = new BeforeStackingRulesDisplayedParameters { NewWindowSet = newUnit, LowerWindowset = Unit(0, 30, 30) };
            var mull = new Mull { Value = 2 };
            var makers = new PointMakerList { new PointMaker(new Point(0, 0)), new PointMaker(new Point(29, 0), mull, true), new PointMaker(new Point(60, 0)) };

            Assert.Null(BusinessLogicStacking.TryMullUsingCustomStackingPoints(null, parameters, null, makers, null, true));
            var windows = newUnit.Windows.Cast<AWindow>().ToList();
            Assert.Equal(new[] { 0f, 29f, 31f, 29f }, new[] { windows[0].StartX, windows[0].Width, windows[1].StartX, windows[1].Width });
            Assert.Equal(60f, newUnit.Width);
            Assert.Same(mull, Assert.Single(windows[0].RightMulls));
            Assert.Same(mull, Assert.Single(windows[1].LeftMulls));

            var reversed = new PointMakerList { new PointMaker(new Point(60, 0)), new PointMaker(new Point(29, 0), mull, true), new PointMaker(new Point(0, 0)) };
            Assert.Equal(Resources.Strings.TheSelectedStackingPointsAreNotValidTryAgain,
                BusinessLogicStacking.TryMullUsingCustomStackingPoints(null, parameters, null, reversed, null, true));
        }
    }
}
