// Members of the iGrid stand-in (see iGrid.cs) that WeltaRiaEditor.RuleBuilder.UI's condition control calls: the current
// row, the group rows' styles and the click and commit events.
using System.Windows.Forms;

namespace TenTec.Windows.iGridLib
{
    public partial class iGrid
    {
        private iGCellClickEventHandler m_oCellClick;
        private iGRowHdrClickEventHandler m_oRowHdrClick;
        private iGBeforeCommitEditEventHandler m_oBeforeCommitEdit;

        /// <summary>Raised when the user clicks a cell.</summary>
        public event iGCellClickEventHandler CellClick
        {
            add
            {
                if (m_oCellClick == null)
                    m_oGrid.CellClick += OnGridCellClick;
                m_oCellClick += value;
            }
            remove { m_oCellClick -= value; }
        }

        /// <summary>Raised when the user clicks a row's header.</summary>
        public event iGRowHdrClickEventHandler RowHdrClick
        {
            add
            {
                if (m_oRowHdrClick == null)
                    m_oGrid.RowHeaderMouseClick += OnGridRowHeaderMouseClick;
                m_oRowHdrClick += value;
            }
            remove { m_oRowHdrClick -= value; }
        }

        /// <summary>Raised before the text the user typed is written to the cell; a Cancel result keeps the cell as it was.</summary>
        public event iGBeforeCommitEditEventHandler BeforeCommitEdit
        {
            add
            {
                if (m_oBeforeCommitEdit == null)
                    m_oGrid.CellValidating += OnGridCellValidating;
                m_oBeforeCommitEdit += value;
            }
            remove { m_oBeforeCommitEdit -= value; }
        }

        /// <summary>The styles of the group rows of each level.</summary>
        public iGCellStyle[] GroupRowLevelStyles { get; } = { new iGCellStyle(false) };

        /// <summary>The row of the current cell; setting it makes its first shown cell current.</summary>
        public iGRow CurRow
        {
            get { return m_oGrid.CurrentCell == null ? null : Rows[m_oGrid.CurrentCell.RowIndex]; }
            set
            {
                DataGridViewColumn column = m_oGrid.Columns.GetFirstColumn(DataGridViewElementStates.Visible);
                m_oGrid.CurrentCell = value == null || column == null ? null : m_oGrid.Rows[value.Index].Cells[column.Index];
            }
        }

        private void OnGridCellClick(object sender, DataGridViewCellEventArgs e)
        {
            if (e.RowIndex >= 0 && e.ColumnIndex >= 0)
                m_oCellClick?.Invoke(this, new iGCellClickEventArgs(e.RowIndex, e.ColumnIndex));
        }

        private void OnGridRowHeaderMouseClick(object sender, DataGridViewCellMouseEventArgs e)
        {
            m_oRowHdrClick?.Invoke(this, new iGRowHdrClickEventArgs(e.RowIndex, e.ColumnIndex));
        }

        private void OnGridCellValidating(object sender, DataGridViewCellValidatingEventArgs e)
        {
            if (!m_oGrid.IsCurrentCellInEditMode || !m_oGrid.IsCurrentCellDirty)
                return;
            iGBeforeCommitEditEventArgs args = new iGBeforeCommitEditEventArgs(e.RowIndex, e.ColumnIndex, System.Convert.ToString(e.FormattedValue), e.FormattedValue, -1, null, null);
            m_oBeforeCommitEdit?.Invoke(this, args);
            if (args.Result == iGEditResult.Cancel)
            {
                e.Cancel = true;
                m_oGrid.CancelEdit();
            }
            else if (args.Result == iGEditResult.Reject)
                e.Cancel = true;
        }
    }
}
