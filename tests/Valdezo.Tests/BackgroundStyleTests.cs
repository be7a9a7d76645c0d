/*
 * Checks that a border assigned to a BackgroundStyle raises the style's ValueChanged when it
 * changes, and that the replaced border cannot swap itself back in.
 */
using System;
using Valdezo.Elements.Background;
using Xunit;

/// <summary>An element's background style, whose parts pass their changes on to it.</summary>
public class BackgroundStyleTests
{
    [Fact]
    public void AssignedBorder_PassesOnItsChangesAndStaysInPlaceWhenTheOldOneChanges()
    {
        BackgroundStyle style = new BackgroundStyle(false);
        BackgroundBorder old = style.BorderObject;
        BackgroundBorder border = new BackgroundBorder();
        style.BorderObject = border;
        int changes = 0;
        style.ValueChanged += delegate { changes++; };

        border.BorderWidth = border.BorderWidth + 3;
        Assert.Equal(1, changes);
        // Changing the discarded border leaves the assigned border in place.
        old.BorderWidth = old.BorderWidth + 3;
        Assert.Same(border, style.BorderObject);
    }
}
