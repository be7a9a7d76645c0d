/*
 * Loads one nomenclature version's mapping rules through the data access, sorts them with
 * NomenclatureRuleCompare and shows them one row per rule, with the list view's row index always
 * matching the rule's index in m_lRules. Up, Down and Delete change only the in-memory list,
 * record deleted IDs and set the dirty flag. Save, reached from the Save button or from the prompt
 * on closing, writes those changes in a fixed order and then reloads. Reloading clears the pending
 * changes.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace WeltaRiaEditor
{
    /// <summary>
    /// The mapping rules dialog that the editor's FormNomenclatureEntryPoint opens for the chosen version (its list entry,
    /// "ID-name"; written from its call and the data access's rule members): the version's rules in
    /// their order, each with its nomenclature question and answer and what it maps to; rules moved up or down or
    /// deleted, saved through the data access and logged through the change control; Exceptions opens the editor's
    /// mapping exception report on the version.
    /// </summary>
    public class FormNomenclatureRules : Form
    {
        private const string CAPTION = "Nomenclature Mapping Rules";
        private readonly EditorAppObject m_oAO;
        private readonly string m_sVersion;
        /// <summary>
        /// The version ID is the text before the first dash, so "42-Spring" gives 42. A text with
        /// no dash makes Substring throw, because IndexOf returns -1.
        /// </summary>
        private readonly int m_nVersionID;
        private readonly ListView lvRules = new ListView { Name = "lvRules", Dock = DockStyle.Fill, View = View.Details, FullRowSelect = true, HideSelection = false, MultiSelect = false };
        /// <summary>
        /// The rules in display order. ShowRules rebuilds every row from this list, so list view
        /// index i is always m_lRules[i].
        /// </summary>
        private NomenclatureRuleList m_lRules;
        /// <summary>
        /// IDs of rules removed since the last load. Save passes them to the data access for
        /// deletion.
        /// </summary>
        private List<int> m_lDeletedIDs = new List<int>();
        /// <summary>
        /// Set by a move or a delete and cleared only by LoadRules. It decides whether Save does
        /// anything and whether closing asks to save.
        /// </summary>
        private bool m_bIsDirty;

        public FormNomenclatureRules(EditorAppObject ao, string version)
        {
            m_oAO = ao;
            m_sVersion = version;
            m_nVersionID = int.Parse(version.Substring(0, version.IndexOf("-")));
            Text = CAPTION + " - " + version;
            if (m_oAO != null && m_oAO.AppIcon != null)
                Icon = m_oAO.AppIcon;
            StartPosition = FormStartPosition.CenterParent;
            ClientSize = new Size(760, 440);
            // The Order column is 50 pixels wide and every other column is 130.
            foreach (string column in new[] { "Order", "Question", "Answer", "Window Sets", "Templates", "Questions" })
                lvRules.Columns.Add(column, column == "Order" ? 50 : 130);
            Panel pnlBottom = new Panel { Dock = DockStyle.Bottom, Height = 36 };
            int x = 12;
            // The buttons are laid left to right, 81 pixels apart, at x = 12, 93, 174, 255 and
            // 336.
            foreach (var button in new KeyValuePair<string, EventHandler>[]
            {
                new KeyValuePair<string, EventHandler>("Up", (s, e) => MoveSelected(-1)),
                new KeyValuePair<string, EventHandler>("Down", (s, e) => MoveSelected(1)),
                new KeyValuePair<string, EventHandler>("Delete", btnDelete_Click),
                new KeyValuePair<string, EventHandler>("Exceptions", btnExceptions_Click),
                new KeyValuePair<string, EventHandler>("Save", btnSave_Click),
            })
            {
                Button btn = new Button { Name = "btn" + button.Key, Text = button.Key, Location = new Point(x, 6), Size = new Size(75, 23) };
                btn.Click += button.Value;
                pnlBottom.Controls.Add(btn);
                x += 81;
            }
            Button btnClose = new Button { Name = "btnClose", Text = "Close", Location = new Point(673, 6), Size = new Size(75, 23), DialogResult = DialogResult.Cancel };
            pnlBottom.Controls.Add(btnClose);
            Controls.Add(lvRules);
            Controls.Add(pnlBottom);
            CancelButton = btnClose;
            FormClosing += FormNomenclatureRules_FormClosing;
            // LoadRules reads m_oAO.DataAccess, so the list is filled before the form is shown,
            // and a null ao throws here.
            LoadRules();
        }

        private void LoadRules()
        {
            m_lRules = m_oAO.DataAccess.LoadNomenclatureRules(m_nVersionID);
            // Sorting puts the rows in the comparer's order. MoveSelected then renumbers from this
            // order.
            m_lRules.Sort(new NomenclatureRuleCompare());
            // Resetting the deleted IDs and the flag here means a reload after Save starts with no
            // pending changes.
            m_lDeletedIDs = new List<int>();
            m_bIsDirty = false;
            ShowRules(-1);
        }

        /// <summary>
        /// -1, or any index outside the rows, leaves nothing selected.
        /// </summary>
        private void ShowRules(int selectedIndex)
        {
            lvRules.Items.Clear();
            foreach (NomenclatureRule rule in m_lRules)
            {
                lvRules.Items.Add(new ListViewItem(new[]
                {
                    rule.RuleOrder.ToString(),
                    rule.NomenclatureQuestionDisplayName,
                    rule.NomenclatureAnswerDisplayName,
                    string.Join(", ", rule.MappedWindowSets.Select(w => w.stext)),
                    string.Join(", ", rule.MappedTemplates.Select(t => t.DisplayName)),
                    string.Join(", ", rule.MappedQuestions.Select(q => q.DisplayName)),
                }) { Tag = rule });
            }
            if (selectedIndex >= 0 && selectedIndex < lvRules.Items.Count)
                lvRules.Items[selectedIndex].Selected = true;
        }

        /// <summary>The selected rule changes place with its neighbour; the orders are numbered again from 1.</summary>
        private void MoveSelected(int step)
        {
            if (lvRules.SelectedIndices.Count == 0)
                return;
            int index = lvRules.SelectedIndices[0];
            // At the first row, Up gives target -1. At the last row, Down gives target Count. Both
            // return with no change.
            int target = index + step;
            if (target < 0 || target >= m_lRules.Count)
                return;
            NomenclatureRule rule = m_lRules[index];
            m_lRules.RemoveAt(index);
            m_lRules.Insert(target, rule);
            // Every order is rewritten, not just the two swapped rows. Moving C up in [A,B,C]
            // gives [A,C,B] with orders 1, 2, 3.
            for (int i = 0; i < m_lRules.Count; i++)
                m_lRules[i].RuleOrder = i + 1;
            m_bIsDirty = true;
            ShowRules(target);
        }

        private void btnDelete_Click(object sender, EventArgs e)
        {
            if (lvRules.SelectedIndices.Count == 0)
                return;
            int index = lvRules.SelectedIndices[0];
            if (MessageBox.Show(this, "Delete the selected rule?", CAPTION, MessageBoxButtons.YesNo) != DialogResult.Yes)
                return;
            // The ID is recorded before RemoveAt takes the rule out of the list.
            m_lDeletedIDs.Add(m_lRules[index].ID);
            m_lRules.RemoveAt(index);
            m_bIsDirty = true;
            // The same position stays selected, or the new last row if the last one was removed.
            // An emptied list gives -1, so nothing is selected.
            ShowRules(Math.Min(index, m_lRules.Count - 1));
        }

        private void btnExceptions_Click(object sender, EventArgs e)
        {
            using (FormNomenclatureMappingExceptionReport report = new FormNomenclatureMappingExceptionReport(m_oAO, m_sVersion))
            {
                report.ShowDialog(this);
            }
        }

        private void btnSave_Click(object sender, EventArgs e)
        {
            if (!m_bIsDirty)
            {
                MessageBox.Show(this, "There are no changes to save.", CAPTION);
                return;
            }
            Save();
            MessageBox.Show(this, "Successfully saved.", CAPTION);
        }

        private void Save()
        {
            // Deletes run first, then the order of the remaining rules is saved, then the change
            // is logged. The reload clears the dirty flag, so closing afterwards does not ask
            // again.
            m_oAO.DataAccess.DeleteNomenclatureRules(m_lDeletedIDs);
            m_oAO.DataAccess.SaveNomenclatureRuleOrder(m_lRules, m_nVersionID);
            m_oAO.ChangeControl.SaveNomenclatureMappingRulesChange(m_nVersionID, m_sVersion);
            LoadRules();
        }

        private void FormNomenclatureRules_FormClosing(object sender, FormClosingEventArgs e)
        {
            if (!m_bIsDirty)
                return;
            DialogResult answer = MessageBox.Show(this, "Do you want to save?", CAPTION, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question);
            // Cancel keeps the form open, Yes saves and then closes, and No closes and drops the
            // changes.
            if (answer == DialogResult.Cancel)
                e.Cancel = true;
            else if (answer == DialogResult.Yes)
                Save();
        }
    }
}
