// Members of the iGrid stand-in (see iGrid.cs) that 278's grid helpers call: the current and
// selected cells, the selection actions and the commit of a pending edit.
using System.Windows.Forms;

namespace TenTec.Windows.iGridLib
{
    public partial class iGrid
    {
        private iGSelectionMode m_eSelectionMode;

        public iGCellCollection Cells
        {
            get { return new iGCellCollection(this); }
        }

        public iGSelectedCellsCollection SelectedCells
        {
            get { return new iGSelectedCellsCollection(this); }
        }

        /// <summary>The cell that has the focus; setting null leaves no cell current.</summary>
        public iGCell CurCell
        {
            get { return m_oGrid.CurrentCell == null ? null : new iGCell(this, m_oGrid.CurrentCell); }
            set { m_oGrid.CurrentCell = value == null ? null : m_oGrid.Rows[value.RowIndex].Cells[value.ColIndex]; }
        }

        public bool ReadOnly
        {
            get { return m_oGrid.ReadOnly; }
            set { m_oGrid.ReadOnly = value; }
        }

        public iGSelectionMode SelectionMode
        {
            get { return m_eSelectionMode; }
            set
            {
                m_eSelectionMode = value;
                m_oGrid.MultiSelect = value != iGSelectionMode.One;
            }
        }

        public iGRowSelectionInCellModeTypes RowSelectionInCellMode { get; set; }

        public void BeginUpdate()
        {
            m_oGrid.SuspendLayout();
        }

        public void EndUpdate()
        {
            m_oGrid.ResumeLayout();
        }

        /// <summary>Writes the text being typed in the current cell to it.</summary>
        public void CommitEditCurCell()
        {
            if (m_oGrid.IsCurrentCellInEditMode)
            {
                m_oGrid.EndEdit();
            }
        }

        public void PerformAction(iGActions action)
        {
            switch (action)
            {
                case iGActions.SelectRowsSelectAll:
                    foreach (DataGridViewRow row in m_oGrid.Rows)
                    {
                        row.Selected = row.Visible;
                    }
                    break;
                case iGActions.SelectRowsUnselectAll:
                    foreach (DataGridViewRow row in m_oGrid.Rows)
                    {
                        row.Selected = false;
                    }
                    break;
                case iGActions.SelectCellsSelectAll:
                    m_oGrid.SelectAll();
                    break;
                case iGActions.SelectCellsUnselectAll:
                    m_oGrid.ClearSelection();
                    break;
            }
        }
    }
}
