/*
 * Checks the DXF text AlveVioDrawDimensionLine writes for a dimension: entity type, layer, text
 * rounded to sixteenths, angle, points and arrow size, also under a culture with a decimal comma.
 * One helper writes a single dimension and splits it into lines; the other finds a group code's
 * line and returns the next one, since DXF puts each value after its code.
 */
using System.Drawing;
using System.Text;
using Xunit;
using ZALDETIA.Controls.RenderControl.Primes;

namespace TalsaVel.Tests
{
    public class AlveVioDrawDimensionLineTests
    {
        private static string[] Write(DrawDimensionLine source, string layer)
        {
            var sb = new StringBuilder();
            // Size 0.125 is what appears under group code 1040.
            var dimension = new AlveVioDrawDimensionLine(source) { Size = 0.125f };
            dimension.DrawThisPrimeDXF(ref sb, layer);
            return sb.ToString().Split('\n');
        }

        private static string Value(string[] lines, string code)
        {
            int i = System.Array.FindIndex(lines, l => l.Trim() == code);
            // A missing code gives null, so a failed lookup fails the assert rather than throwing.
            return i < 0 ? null : lines[i + 1];
        }

        [Fact]
        public void DrawThisPrimeDXF_WritesAnAlignedDimensionWithItsTextInSixteenths()
        {
            var lines = Write(new DrawDimensionLine(0, 0, 0, 36.5f, 1, "36.5", 1, Color.Black, "Arial", 0, DimensionOrientation.Vertical), "Frame Dims");

            Assert.Equal("DIMENSION", lines[1]);
            Assert.Equal("Frame_Dims", Value(lines, "8"));
            // "36.5" is 36 and 8/16, written reduced as "36 1/2"; the layer's space becomes an
            // underscore, the vertical line gives angle 90, and code 21 carries 18.25, half of
            // 36.5.
            Assert.Equal("36 1/2", Value(lines, "1"));
            Assert.Equal("90", Value(lines, "50"));
            Assert.Equal("18.25", Value(lines, "21"));
            Assert.Equal("0.125", Value(lines, "1040"));

            // A diagonal frame radius is written level with its start; text no rule reads stays as it is.
            var radius = Write(new DrawDimensionLine(2, 3, 10, 9, 1, "Frame Radius = 12.0625", 1, Color.Black, "Arial", 0, DimensionOrientation.Aligned), "0");
            Assert.Equal("3", Value(radius, "24"));
            Assert.Equal("Frame Radius = 12 1/16", Value(radius, "1"));
            Assert.Equal("Width", Value(Write(new DrawDimensionLine(0, 0, 5, 0, 1, "Width", 1, Color.Black, "Arial", 0, DimensionOrientation.Horizontal), "0"), "1"));
        }

        [Fact]
        public void DrawThisPrimeDXF_WritesPointsWithADecimalPointOnAMachineThatUsesACommaForIt()
        {
            var culture = System.Threading.Thread.CurrentThread.CurrentCulture;
            // de-DE writes 0.5 as "0,5", so these values show the writer formats numbers apart
            // from the thread's culture; finally puts the culture back.
            System.Threading.Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo("de-DE");
            try
            {
                var lines = Write(new DrawDimensionLine(0.5f, 0, 0.5f, 36.5f, 1, "36.5", 1, Color.Black, "Arial", 0, DimensionOrientation.Vertical), "0");
                Assert.Equal("0.5", Value(lines, "13"));
                Assert.Equal("18.25", Value(lines, "21"));
                Assert.Equal("0.125", Value(lines, "1040"));
            }
            finally
            {
                System.Threading.Thread.CurrentThread.CurrentCulture = culture;
            }
        }
    }
}
