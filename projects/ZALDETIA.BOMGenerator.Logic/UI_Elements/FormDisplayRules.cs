using System.Collections.Generic;
using System.Windows.Forms;
using WeltaRiaEditor;

namespace ZALDETIA.BOMGenerator.Logic.UI_Elements
{
    /// <summary>
    /// Shows the rules that still use an item the user asked to remove (AdvancedHelperClass's
    /// in-use check): one row a rule, its ID, type, action and primary target.
    /// </summary>
    public class FormDisplayRules : Form
    {
        public FormDisplayRules(List<SimpleRuleLimitedInfo> rules)
        {
            Text = "Rules";
            Width = 640;
            Height = 320;
            ListView list = new ListView { Dock = DockStyle.Fill, View = View.Details, FullRowSelect = true };
            list.Columns.Add("ID", 60);
            list.Columns.Add("Type", 120);
            list.Columns.Add("Action", 280);
            list.Columns.Add("Primary Target", 160);
            foreach (SimpleRuleLimitedInfo rule in rules)
            {
                list.Items.Add(new ListViewItem(new[] { rule.ID.ToString(), rule.Type.ToString(), rule.Action, rule.PrimaryTarget }));
            }
            Controls.Add(list);
            // Its own way out (Close, Escape): without a window manager, as under Xvfb, a form has no close box.
            CancelButton = new Button { Text = "Close", Dock = DockStyle.Bottom, DialogResult = DialogResult.Cancel };
            Controls.Add((Button)CancelButton);
        }
    }
}
