/*
 * Shows the entries handed to LoadData as rows of a three-column list, with the shared Close
 * button; the window holds no cache of its own and shows only what it is given.
 */
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace WeltaRia.PKTestHarness
{
    /// <summary>The FENMERO object cache's entries (key, type and value of each), read-only; the harness's "View cache" button opens it.</summary>
    public class ViewFENMEROObjectCache : Form
    {
        private readonly ListView listView = new ListView { View = View.Details, FullRowSelect = true, Dock = DockStyle.Fill };

        public ViewFENMEROObjectCache()
        {
            Text = "FENMERO Object Cache";
            ClientSize = new Size(720, 420);
            StartPosition = FormStartPosition.CenterParent;
            listView.Columns.Add("Key", 320);
            listView.Columns.Add("Type", 180);
            listView.Columns.Add("Value", 200);
            Controls.Add(listView);
            HarnessWindows.AddClose(this);
        }

        /// <summary>
        /// Clears first, so each call replaces the rows; rows keep the enumeration order, a null
        /// value gives empty Type and Value cells, and Type shows the short type name without its
        /// namespace.
        /// </summary>
        public void LoadData(IEnumerable<KeyValuePair<string, object>> entries)
        {
            listView.Items.Clear();
            foreach (KeyValuePair<string, object> entry in entries)
                listView.Items.Add(new ListViewItem(new[] { entry.Key, entry.Value == null ? string.Empty : entry.Value.GetType().Name, entry.Value == null ? string.Empty : entry.Value.ToString() }));
        }
    }
}
