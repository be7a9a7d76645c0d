/*
 * Exercises PrimeHelper's geometry on drawing primes. It finds the outer outline of a container,
 * optionally only from layers whose names match patterns, finds the pieces around a point, and
 * measures normal and closest distances. Line builds a plain black DrawLine. Describe turns a line
 * or an arc into a rounded text key, so results can be compared as sorted strings whatever order
 * they come in.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Linq;
using Xunit;
using ZALDETIA.Controls.RenderControl.Primes;

namespace ZALDETIA.Controls.RenderControl.Primes.Tests
{
    public class PrimeHelperTests
    {
        private static DrawLine Line(float x1, float y1, float x2, float y2)
        {
            return new DrawLine(x1, y1, x2, y2, 0, Color.Black, 0);
        }

        private static string Describe(object prime)
        {
            // Anything that is not a DrawLine is cast to DrawArc, so Describe throws
            // InvalidCastException for any other prime type.
            if (prime is DrawLine)
            {
                DrawLine l = (DrawLine)prime;
                // "0.##" keeps at most two decimals and drops trailing zeros, so an edge from
                // (4.0, 0.0) to (4.0, 2.0) prints as "L 4,0 4,2".
                return string.Format("L {0:0.##},{1:0.##} {2:0.##},{3:0.##}", l.X1, l.Y1, l.X2, l.Y2);
            }
            DrawArc a = (DrawArc)prime;
            return string.Format("A {0:0.##},{1:0.##} r{2:0.##} {3:0.##}-{4:0.##}", a.CenterX, a.CenterY, a.Radius, a.StartAngleRaw, a.EndAngleRaw);
        }

        [Fact]
        public void OuterPrimes_KeepTheRectanglesEdgesAndDropWhatIsInside()
        {
            PrimeContainer pc = new PrimeContainer();
            // The rectangle spans 0..4 in x and 0..2 in y; the line from (1,1) to (3,1) lies
            // wholly inside it.
            pc.AddPrime(new DrawRectangle(0, 0, 4, 2, 1, Color.Black, 0));
            pc.AddPrime(Line(1, 1, 3, 1));

            ArrayList outer = PrimeHelper.GetOuterPrimes(pc, false, 0.01f, 0.05f);

            string[] found = outer.Cast<object>().Select(Describe).OrderBy(s => s).ToArray();
            // The rectangle comes back as four separate edge lines and the inner line is gone;
            // sorting makes the check independent of output order.
            Assert.Equal(new[] { "L 0,0 0,2", "L 0,0 4,0", "L 0,2 4,2", "L 4,0 4,2" }, found);
        }

        [Fact]
        public void OuterPrimes_TakeOnlyTheLayersWhoseNamesMatch()
        {
            PrimeContainer pc = new PrimeContainer();
            LayerContainer frame = new LayerContainer();
            frame.sLayerName = "Frame Outline";
            frame.AddPrime(new DrawRectangle(0, 0, 2, 2, 0, Color.Black, 0));
            LayerContainer glass = new LayerContainer();
            glass.sLayerName = "Glass";
            glass.AddPrime(new DrawRectangle(-1, -1, 4, 4, 0, Color.Black, 0));
            pc.AddLayer(frame);
            pc.AddLayer(glass);

            // "^frame" keeps "Frame Outline" despite the different case, and "Glass" does not
            // match it. "mull" matches neither layer, so that result is empty.
            ArrayList outer = PrimeHelper.GetOuterPrimes(pc, new ArrayList { "^frame" }, false, 0.01f, 0.05f);

            Assert.Equal(4, outer.Count);
            // Every edge stays within 0..2 in x, so none comes from the glass rectangle, which
            // spans -1..3.
            Assert.All(outer.Cast<DrawLine>(), l => Assert.True(l.GetThisPrimeBounds().Right <= 2 && l.GetThisPrimeBounds().Left >= 0));
            Assert.Empty(PrimeHelper.GetOuterPrimes(pc, new ArrayList { "mull" }, false, 0.01f, 0.05f));
        }

        [Fact]
        public void OuterPrimes_TurnARegionsArcsIntoMathematicalArcs()
        {
            // A half disc: its diameter on the x axis and a screen arc sweeping 180 degrees
            // clockwise from 180, which is the upper half in y-up terms.
            DrawRegion region = new DrawRegion(PrimeFill.Solid);
            region.AddLine(-2, 0, 2, 0);
            region.AddArc(0, 0, 2, 180, 180);
            LayerContainer lc = new LayerContainer();
            lc.AddPrime(region);

            ArrayList outer = PrimeHelper.GetOuterPrimes(lc, false, 0.01f, 0.05f);

            DrawArc arc = outer.OfType<DrawArc>().Single();
            // In y-up terms the arc runs from 0 to 180 degrees in group 0. Its bounding
            // rectangle's bottom is at 2, the centre's y of 0 plus the radius 2. The diameter
            // survives as the only line.
            Assert.Equal(0, arc.StartAngle, 3);
            Assert.Equal(180, arc.EndAngle, 3);
            Assert.Equal(0, arc.Group);
            Assert.Equal(2, arc.RectF.Bottom, 3);
            Assert.Single(outer.OfType<DrawLine>());
        }

        [Fact]
        public void EnclosingPrimes_AreThePiecesAroundThePoint_AndNoneOutsideTheLimits()
        {
            LayerContainer lc = new LayerContainer();
            lc.AddPrime(Line(0, 0, 4, 0));
            lc.AddPrime(Line(4, 0, 4, 4));
            lc.AddPrime(Line(4, 4, 0, 4));
            lc.AddPrime(Line(0, 4, 0, 0));
            lc.AddPrime(Line(2, 0, 2, 4));

            // Point (1,1) lies in the left half of the 4 by 4 square split at x = 2. The pieces
            // around it include the split line and the left side, but not the right side.
            ArrayList around = PrimeHelper.GetEnclosingPrimes(1, 1, lc, true);

            Assert.Contains("L 2,0 2,4", around.Cast<object>().Select(Describe));
            Assert.Contains("L 0,4 0,0", around.Cast<object>().Select(Describe));
            Assert.DoesNotContain("L 4,0 4,4", around.Cast<object>().Select(Describe));
            // (9,1) lies outside the square, and a NaN coordinate finds nothing either; both give
            // an empty list.
            Assert.Empty(PrimeHelper.GetEnclosingPrimes(9, 1, lc, false));
            Assert.Empty(PrimeHelper.GetEnclosingPrimes(float.NaN, 1, lc, false));
        }

        [Fact]
        public void EnclosingPrimes_EndWhenARayHitsNothing()
        {
            // Only a left and a top side: the first ray, to the right, meets no piece.
            LayerContainer lc = new LayerContainer();
            lc.AddPrime(Line(0, 0, 0, 4));
            lc.AddPrime(Line(0, 4, 4, 4));

            // The search runs on a worker task with a ten-second wait, so a search that never ends
            // fails the test instead of hanging it.
            System.Threading.Tasks.Task<ArrayList> search = System.Threading.Tasks.Task.Run(() => PrimeHelper.GetEnclosingPrimes(2, 2, lc, false));

            Assert.True(search.Wait(10000));
            Assert.Empty(search.Result);
        }

        [Fact]
        public void NormalDistance_IsPerpendicularToALineAndRadialToAnArc()
        {
            // Worked: the distance from (0,2) to the line y = x is |0 − 2| / √2 = √2. From (4,0)
            // to x = 1 it is 3, and from (3, 3.5) to y = 1 it is 2.5.
            Assert.Equal(Math.Sqrt(2), PrimeHelper.GetNormalDistance(Line(0, 0, 4, 4), new PointF(0, 2)), 3);
            Assert.Equal(3, PrimeHelper.GetNormalDistance(Line(1, -5, 1, 5), new PointF(4, 0)), 3);
            Assert.Equal(2.5, PrimeHelper.GetNormalDistance(Line(-5, 1, 5, 1), new PointF(3, 3.5f)), 3);

            // The arc is centred on the origin with radius 3 and spans 0 to 90 degrees. (5,0) is 5
            // from the centre, so it is 2 from the arc. (-5,0) lies outside the sweep and gets -1,
            // as does an object that is not a prime.
            DrawArc arc = new DrawArc(0, 0, 3, 0, 90, 0, Color.Black, 0);
            Assert.Equal(2, PrimeHelper.GetNormalDistance(arc, new PointF(5, 0)), 3);
            Assert.Equal(-1, PrimeHelper.GetNormalDistance(arc, new PointF(-5, 0)));
            Assert.Equal(-1, PrimeHelper.GetNormalDistance("text", new PointF(0, 0)));
        }

        [Fact]
        public void ClosestDistance_TellsWhichEndOfTheFirstPieceIsNearest()
        {
            int end;
            // end names the nearest end of the first piece. For (0,0)-(1,0) against (3,0)-(5,0),
            // the gap from 1 to 3 is 2, at end 2. Against the unit arc round the origin, end 1 at
            // (0,0) is exactly 1 away.
            Assert.Equal(2, PrimeHelper.GetClosestDistance(Line(0, 0, 1, 0), Line(3, 0, 5, 0), out end));
            Assert.Equal(2, end);
            Assert.Equal(1, PrimeHelper.GetClosestDistance(Line(0, 0, 1, 0), new DrawArc(0, 0, 1, 90, 180, 0, Color.Black, 0), out end), 3);
            Assert.Equal(1, end);
        }
    }
}
