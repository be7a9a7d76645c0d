// Members of the iGrid stand-in (see iGrid.cs) that WeltaRiaEditor.Screens's NFRC ratings screen (frmNFRCRatings)
// calls: filling the grid from a data table, the event raised before its rows are sorted, and
// settings the stand-in keeps but does not act on (search as you type, sorting by levels, the
// vertical scroll bar's visibility).
using System;
using System.Data;
using System.Linq;
using System.Windows.Forms;

namespace TenTec.Windows.iGridLib
{
    public partial class iGrid
    {
        /// <summary>Raised by Sort before it orders the rows.</summary>
        public event EventHandler BeforeContentsSorted;

        public iGSearchAsType SearchAsType { get; } = new iGSearchAsType();

        public bool SortByLevels { get; set; }

        public iGScrollBar VScrollBar { get; } = new iGScrollBar();

        /// <summary>The table's columns (a check box column for a boolean one, else text, keyed and
        /// headed by the column's name) and its rows, each with its iGRow, in place of the grid's own; no AfterCommitEdit
        /// is raised.</summary>
        public void FillWithData(DataTable data)
        {
            m_bSettingValue = true;
            try
            {
                m_oGrid.Rows.Clear();
                m_oGrid.Columns.Clear();
                foreach (DataColumn dataColumn in data.Columns)
                {
                    DataGridViewColumn column = dataColumn.DataType == typeof(bool) ? new DataGridViewCheckBoxColumn() : (DataGridViewColumn)new DataGridViewTextBoxColumn();
                    column.Name = dataColumn.ColumnName;
                    column.HeaderText = dataColumn.ColumnName;
                    column.SortMode = DataGridViewColumnSortMode.NotSortable;
                    m_oGrid.Columns.Add(column);
                }
                foreach (DataRow row in data.Rows)
                {
                    DataGridViewRow gridRow = m_oGrid.Rows[m_oGrid.Rows.Add(row.ItemArray.Select(v => v == DBNull.Value ? null : v).ToArray())];
                    gridRow.Tag = new iGRow(this, gridRow);
                }
            }
            finally
            {
                m_bSettingValue = false;
            }
        }

        private void OnBeforeContentsSorted()
        {
            BeforeContentsSorted?.Invoke(this, EventArgs.Empty);
        }
    }

    public class iGSearchAsType
    {
        public bool DisplayKeyboardHint { get; set; }
        public bool DisplaySearchText { get; set; }
        public iGMatchRule MatchRule { get; set; }
        public bool StartFromCurRow { get; set; }
    }

    public enum iGMatchRule
    {
        Equals
    }

    public class iGScrollBar
    {
        public iGScrollBarVisibility Visibility { get; set; }
    }

    public enum iGScrollBarVisibility
    {
        Always
    }
}
