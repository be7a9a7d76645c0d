/*
 * Tests the legend control. One test draws seven custom items into a 200 by 90 bitmap, then
 * hit-tests every pixel to find which item indexes own a region. The other test checks that adding
 * one custom item raises StyleChanged exactly once.
 */
using System.Collections.Generic;
using System.Drawing;
using Valdezo.Elements.Legend;
using Valdezo.Glib.Container.Layout;
using Valdezo.Glib.Drawing;
using Xunit;

/// <summary>The legend control as a form holds it, with its items, drawn.</summary>
public class LegendTests
{
    [Fact]
    public void Legend_DockedBelowInThreeRows_DrawsEveryItem()
    {
        ValdezoLegend legend = new ValdezoLegend { Size = new Size(200, 90) };
        legend.LegendStyle.DockPosition = Position.Bottom;
        legend.LegendStyle.CustomLegend = true;
        // Counting up from the existing item count adds only the items still missing below seven,
        // so their labels continue from that count.
        for (int i = legend.LegendStyle.CustomItems.Count; i < 7; i++)
            legend.LegendStyle.CustomItems.Add(new LegendItem(LegendSymbol.Square, Color.Red, "Series " + i));
        // The legend draws through its IDrawable interface onto an off-screen bitmap the size of
        // the control.
        using (Bitmap bmp = new Bitmap(200, 90))
        using (Graphics g = Graphics.FromImage(bmp))
            ((IDrawable)legend).Draw(g);

        // Seven items need three rows here; each has a hit region where it is drawn.
        SortedSet<int> drawn = new SortedSet<int>();
        for (int x = 0; x < 200; x++)
            for (int y = 0; y < 90; y++)
            {
                LegendHitTestInfo hit = legend.ToolTip.HitTest(new Point(x, y));
                // A null hit means the pixel lies on no item, and the sorted set keeps each index
                // only once however many pixels the item covers.
                if (hit != null) drawn.Add(hit.Index);
            }
        Assert.Equal(new[] { 0, 1, 2, 3, 4, 5, 6 }, drawn);
    }

    [Fact]
    public void CustomItems_AnAddedItem_RaisesStyleChangedSoTheLegendRedraws()
    {
        ValdezoLegend legend = new ValdezoLegend();
        int changes = 0;
        // The handler counts every StyleChanged the style raises, so a second event for the same
        // add would fail the assertion.
        legend.LegendStyle.StyleChanged += (s, e) => changes++;

        legend.LegendStyle.CustomItems.Add(new LegendItem(LegendSymbol.Square, Color.Red, "North"));

        Assert.Equal(1, changes);
    }
}
