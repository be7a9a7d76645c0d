/*
 * Fills a rounded, shadowed rectangle on a white bitmap and checks that the shadow reaches just
 * below the rectangle's bottom edge.
 */
using System.Drawing;
using Valdezo.Glib.Drawing;
using Xunit;

/// <summary>The shared drawing helpers, drawn onto a bitmap.</summary>
public class DrawingUtilsTests
{
    [Fact]
    public void RoundShadowRectangle_AwayFromTheOrigin_CastsItsShadowBelowTheRectangle()
    {
        Rectangle bound = new Rectangle(150, 150, 100, 60);
        using (Bitmap bmp = new Bitmap(300, 300))
        using (Graphics g = Graphics.FromImage(bmp))
        {
            g.Clear(Color.White);
            DrawingUtils.FillRoundShadowRectangle(g, Color.Red, Color.Black, bound, 4);

            // The pixel at mid-width, one below the bottom (200, 211), must have lost some red
            // from the background's 255, so something was drawn there.
            Assert.True(bmp.GetPixel(bound.X + bound.Width / 2, bound.Bottom + 1).R < 255);
        }
    }
}
