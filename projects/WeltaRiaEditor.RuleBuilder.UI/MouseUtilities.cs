using System.Windows;
using System.Windows.Media;

namespace WeltaRiaEditor.RuleBuilder.UI
{
    /// <summary>
    /// Where the mouse is relative to a visual while a drag runs, when WPF's own mouse position
    /// is not updated (the rule view's drag and drop; no project holds it): the screen position of
    /// the cursor, turned into the visual's coordinates.
    /// </summary>
    public static class MouseUtilities
    {
        public static Point GetMousePosition(Visual relativeTo)
        {
            System.Drawing.Point screen = System.Windows.Forms.Control.MousePosition;
            return relativeTo.PointFromScreen(new Point(screen.X, screen.Y));
        }
    }
}
