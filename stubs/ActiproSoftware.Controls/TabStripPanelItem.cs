// Stand-in for Actipro's tab of a TabStripPanel (see TabStripPanel.cs): clicking the tab shows its
// content control, brought to the front, and hides the content of the strip's other tabs.
using System;
using System.Drawing;
using System.Windows.Forms;

namespace ActiproSoftware.Controls
{
    public class TabStripPanelItem : ToolStripButton
    {
        public TabStripPanelItem(string text, int imageIndex, Image image, Control content) : base(text, image)
        {
            ImageIndex = imageIndex;
            Content = content;
        }

        private Control Content { get; }

        protected override void OnClick(EventArgs e)
        {
            base.OnClick(e);
            foreach (ToolStripItem item in Owner.Items)
            {
                var tab = item as TabStripPanelItem;
                if (tab == null) continue;
                tab.Checked = tab == this;
                if (tab.Content != null) tab.Content.Visible = tab == this;
            }
            Content?.BringToFront();
        }
    }
}
