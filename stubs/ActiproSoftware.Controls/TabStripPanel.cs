// Stand-in for Actipro's tab strip (third-party WinForms control, not served by any registry): a
// strip of tabs over WinForms' ToolStrip, one TabStripPanelItem a tab. Only the members that the
// tree's callers use.
using System.Windows.Forms;

namespace ActiproSoftware.Controls
{
    public class TabStripPanel : ToolStrip
    {
        public TabStripPanel()
        {
            GripStyle = ToolStripGripStyle.Hidden;
        }
    }
}
