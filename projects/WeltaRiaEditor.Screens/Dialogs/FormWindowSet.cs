using System;
using System.Drawing;
using System.Windows.Forms;

namespace WeltaRiaEditor
{
    /// <summary>
    /// The window set editor that FormMain's window set toolbar opens (Add, and Edit or a double
    /// click for the selected set): a window set as WeltaRiaEditor's FullWindowSet holds it for "the custom
    /// editor", read through the data access's `GetFullWindowSet` (a new one for Add), its fields
    /// edited in a property grid and saved through `SaveFullWindowSet`. Written from
    /// FullWindowSet and those data access members.
    /// </summary>
    public class FormWindowSet : Form
    {
        private readonly EditorAppObject m_AO;
        private readonly FullWindowSet m_oWindowSet;
        private readonly PropertyGrid pgWindowSet = new PropertyGrid { ToolbarVisible = false, HelpVisible = false };

        /// <summary>The window set of that ID, or a new one for an ID below 0.</summary>
        public FormWindowSet(int WindowSetID, EditorAppObject AO)
        {
            m_AO = AO;
            m_oWindowSet = WindowSetID < 0 ? new FullWindowSet() : m_AO.DataAccess.GetFullWindowSet(WindowSetID);
            if (m_AO.AppIcon != null)
                Icon = m_AO.AppIcon;
            Text = "Window Set";
            ClientSize = new Size(400, 460);
            pgWindowSet.SetBounds(10, 10, 380, 405);
            pgWindowSet.SelectedObject = m_oWindowSet;
            Controls.Add(pgWindowSet);
            AcceptButton = AddButton("Save", 230, butSave_Click);
            CancelButton = AddButton("Cancel", 315, (s, e) => DialogResult = DialogResult.Cancel);
        }

        private Button AddButton(string text, int left, EventHandler click)
        {
            var button = new Button { Text = text, Name = "but" + text };
            button.SetBounds(left, 425, 75, 23);
            button.Click += click;
            Controls.Add(button);
            return button;
        }

        private void butSave_Click(object sender, EventArgs e)
        {
            m_AO.DataAccess.SaveFullWindowSet(m_oWindowSet);
            DialogResult = DialogResult.OK;
        }
    }
}
