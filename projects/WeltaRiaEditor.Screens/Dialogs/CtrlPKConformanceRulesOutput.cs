/*
 * Shows one grid row per conformance rule. Initialize stores the rule list and adds one empty row
 * per rule, then RefreshResults fills row i from rule i. RefreshResults may run again as the rules
 * run, and moves itself onto the control's thread when called from elsewhere. The sort methods set
 * every column to either not sortable or automatic.
 */
using System.Windows.Forms;
using TormeVex.PKConformanceRules;

namespace WeltaRiaEditor
{
    /// <summary>The rules of a conformance run, one row each with its run status, failed record count and output.</summary>
    public class CtrlPKConformanceRulesOutput : UserControl
    {
        private readonly DataGridView dgvRules;
        /// <summary>
        /// Starts as an empty list, so RefreshResults before Initialize loops zero times instead of
        /// failing.
        /// </summary>
        private PKConformanceRuleList m_lRules = new PKConformanceRuleList();

        public CtrlPKConformanceRulesOutput()
        {
            dgvRules = new DataGridView { Name = "dgvRules", Dock = DockStyle.Fill, ReadOnly = true, AllowUserToAddRows = false, AllowUserToDeleteRows = false, RowHeadersVisible = false, SelectionMode = DataGridViewSelectionMode.FullRowSelect };
            dgvRules.Columns.Add("clmnRule", "Rule");
            dgvRules.Columns.Add("clmnStatus", "Status");
            dgvRules.Columns.Add("clmnFailedRecords", "Failed Records");
            dgvRules.Columns.Add("clmnOutput", "Output");
            dgvRules.Columns["clmnOutput"].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            Controls.Add(dgvRules);
        }

        public void Initialize(PKConformanceRuleList rules)
        {
            m_lRules = rules;
            dgvRules.Rows.Clear();
            foreach (PKConformanceRule rule in rules)
                dgvRules.Rows.Add();
            RefreshResults();
        }

        /// <summary>Shows each rule's status and output as they stand (called from the run's worker too).</summary>
        public void RefreshResults()
        {
            if (InvokeRequired)
            {
                // BeginInvoke queues the call on the UI thread and returns at once, so a calling
                // worker does not wait for the grid to repaint.
                BeginInvoke((MethodInvoker)RefreshResults);
                return;
            }
            // Bounding by both counts keeps a rule list whose size changed after Initialize from
            // indexing past the rows or the rules.
            for (int i = 0; i < m_lRules.Count && i < dgvRules.Rows.Count; i++)
            {
                PKConformanceRule rule = m_lRules[i];
                DataGridViewRow row = dgvRules.Rows[i];
                row.Cells[0].Value = rule.Class;
                row.Cells[1].Value = rule.RunStatus;
                row.Cells[2].Value = rule.FailedRecordCount;
                row.Cells[3].Value = rule.RunOutputMessage;
            }
        }

        public void ClearRuleSelection()
        {
            dgvRules.ClearSelection();
        }

        public void DisableColumnSorting()
        {
            SetSortMode(DataGridViewColumnSortMode.NotSortable);
        }

        public void EnableAutomaticColumnSorting()
        {
            SetSortMode(DataGridViewColumnSortMode.Automatic);
        }

        private void SetSortMode(DataGridViewColumnSortMode mode)
        {
            foreach (DataGridViewColumn column in dgvRules.Columns)
                column.SortMode = mode;
        }
    }
}
