using System;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;
using ZALDETIA.ApplicationObject;

namespace ZALDETIA.SchedulerNET.BarCoding
{
    public delegate void AssemblySequenceClickedEventHandler(object sender, EventArgs e);

    /// <summary>
    /// The assembly sequences of one assembly of a work order (written from its callers): a grid of the
    /// sequences the data access lists, the selected one (its ID, number and whether it is a
    /// reject), and the part sequences and assembly instances a rework is not to reuse.
    /// A click on a sequence raises AssemblySequenceClicked; any click in the grid, the control's Click.
    /// </summary>
    public class WorkOrderAssemblySeqControl : UserControl
    {
        private readonly GroupBox grpSequences = new GroupBox { Dock = DockStyle.Fill, Text = "Assembly sequences" };
        private readonly DataGridView dgvSequences = new DataGridView
        {
            Dock = DockStyle.Fill, ReadOnly = true, AllowUserToAddRows = false, AllowUserToDeleteRows = false, MultiSelect = false,
            SelectionMode = DataGridViewSelectionMode.FullRowSelect, RowHeadersVisible = false, AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        };
        private BaseDataAccess m_oDataAccess;
        private int m_iWorkOrderID;

        public event AssemblySequenceClickedEventHandler AssemblySequenceClicked;

        /// <summary>Part sequences (IDs) the rework is not to reuse.</summary>
        public HashSet<int> PartSequencesNoReuse { get; } = new HashSet<int>();
        /// <summary>Assembly instances (assembly sequence IDs) none of whose parts the rework is to reuse.</summary>
        public HashSet<int> AssemblyInstancesNoReuse { get; } = new HashSet<int>();

        public WorkOrderAssemblySeqControl()
        {
            grpSequences.Controls.Add(dgvSequences);
            Controls.Add(grpSequences);
            dgvSequences.CellClick += (sender, e) => { if (e.RowIndex >= 0 && AssemblySequenceClicked != null) AssemblySequenceClicked(this, EventArgs.Empty); };
            // A click in the grid is the control's click, which the scan form answers by giving the scanner its input back.
            dgvSequences.Click += (sender, e) => OnClick(e);
        }

        /// <summary>Sets the data access and the work order whose sequences are listed; what was chosen not to reuse is forgotten.</summary>
        public void Initialize(clsApplicationObject AppObject, Guid LineItemID, BaseDataAccess DataAccess, SchedulerConfiguration Config, int WorkOrderID)
        {
            m_oDataAccess = DataAccess;
            m_iWorkOrderID = WorkOrderID;
            PartSequencesNoReuse.Clear();
            AssemblyInstancesNoReuse.Clear();
        }

        /// <summary>Lists the sequences of the assembly in the work order; 0 clears the list.</summary>
        public void LoadAssemblySeq(int AssemblyID)
        {
            dgvSequences.DataSource = AssemblyID <= 0 || m_oDataAccess == null ? null : m_oDataAccess.GetAssemblySequencesForWorkOrderAndAssembly(m_iWorkOrderID, AssemblyID);
        }

        public void UpdateGroupBoxText(string Text)
        {
            grpSequences.Text = Text;
        }

        /// <summary>Selects the row of the assembly sequence.</summary>
        public void SetSelectedRow(int AssemblySequenceID)
        {
            foreach (DataGridViewRow row in dgvSequences.Rows)
                if (Convert.ToInt32(((DataRowView)row.DataBoundItem)["AssemblySequenceID"]) == AssemblySequenceID)
                {
                    dgvSequences.CurrentCell = row.Cells[0];
                    row.Selected = true;
                }
        }

        private DataRowView Selected(int Row = -1)
        {
            if (Row < 0)
                Row = dgvSequences.CurrentRow != null ? dgvSequences.CurrentRow.Index : (dgvSequences.Rows.Count > 0 ? 0 : -1);
            return Row >= 0 && Row < dgvSequences.Rows.Count ? (DataRowView)dgvSequences.Rows[Row].DataBoundItem : null;
        }

        /// <summary>The selected (else the first) sequence's ID; 0 when none is listed.</summary>
        public int GetSelectedAssemblyInstanceID()
        {
            DataRowView row = Selected();
            return row == null ? 0 : Convert.ToInt32(row["AssemblySequenceID"]);
        }

        public int GetSelectedAssemblyInstanceNumber()
        {
            DataRowView row = Selected();
            return row == null ? 0 : Convert.ToInt32(row["SequenceNumber"]);
        }

        public bool IsSelectedAssemblyAReject()
        {
            DataRowView row = Selected();
            return row != null && row.Row.Table.Columns.Contains("IsReject") && !row.Row.IsNull("IsReject") && Convert.ToBoolean(row["IsReject"]);
        }

        /// <summary>Marks the assembly instance of the row as one whose parts are not reused (or takes the mark back).</summary>
        public void SetReusePartsInformation(int Row, bool NoReuse)
        {
            DataRowView row = Selected(Row);
            if (row == null)
                return;
            int id = Convert.ToInt32(row["AssemblySequenceID"]);
            if (NoReuse)
                AssemblyInstancesNoReuse.Add(id);
            else
                AssemblyInstancesNoReuse.Remove(id);
        }
    }
}
