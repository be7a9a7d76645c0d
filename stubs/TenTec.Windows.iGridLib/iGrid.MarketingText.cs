// Members of the iGrid stand-in (see iGrid.cs) that WeltaRiaEditor.Screens's marketing text screen calls: a cell's double click and
// the event before a tree row is expanded or collapsed, which a click on a tree row's cell in the tree column raises.
using System;
using System.Windows.Forms;

namespace TenTec.Windows.iGridLib
{
    public class iGCellDoubleClickEventArgs : iGCellClickEventArgs
    {
        public iGCellDoubleClickEventArgs(int rowIndex, int colIndex) : base(rowIndex, colIndex) { }
    }

    public delegate void iGCellDoubleClickEventHandler(object sender, iGCellDoubleClickEventArgs e);

    /// <summary>The row about to be expanded or collapsed; DoDefault false keeps it as it is.</summary>
    public class iGBeforeRowStateChangedEventArgs : EventArgs
    {
        public iGBeforeRowStateChangedEventArgs(int rowIndex)
        {
            RowIndex = rowIndex;
            DoDefault = true;
        }

        public int RowIndex { get; private set; }

        public bool DoDefault { get; set; }
    }

    public delegate void iGBeforeRowStateChangedEventHandler(object sender, iGBeforeRowStateChangedEventArgs e);

    public partial class iGrid
    {
        private iGCellDoubleClickEventHandler m_oCellDoubleClick;
        private iGBeforeRowStateChangedEventHandler m_oBeforeRowStateChanged;

        public event iGCellDoubleClickEventHandler CellDoubleClick
        {
            add
            {
                if (m_oCellDoubleClick == null)
                    m_oGrid.CellDoubleClick += OnGridCellDoubleClick;
                m_oCellDoubleClick += value;
            }
            remove { m_oCellDoubleClick -= value; }
        }

        public event iGBeforeRowStateChangedEventHandler BeforeRowStateChanged
        {
            add
            {
                if (m_oBeforeRowStateChanged == null)
                    m_oGrid.CellClick += OnGridTreeCellClick;
                m_oBeforeRowStateChanged += value;
            }
            remove { m_oBeforeRowStateChanged -= value; }
        }

        private void OnGridCellDoubleClick(object sender, DataGridViewCellEventArgs e)
        {
            if (e.RowIndex >= 0 && e.ColumnIndex >= 0)
                m_oCellDoubleClick?.Invoke(this, new iGCellDoubleClickEventArgs(e.RowIndex, e.ColumnIndex));
        }

        /// <summary>A click on the tree column's cell of a row with a tree button expands or collapses it.</summary>
        private void OnGridTreeCellClick(object sender, DataGridViewCellEventArgs e)
        {
            if (e.RowIndex < 0 || TreeCol == null || e.ColumnIndex != TreeCol.Index)
                return;
            iGRow row = Rows[e.RowIndex];
            if (row.TreeButton == iGTreeButtonState.Hidden)
                return;
            iGBeforeRowStateChangedEventArgs args = new iGBeforeRowStateChangedEventArgs(e.RowIndex);
            m_oBeforeRowStateChanged?.Invoke(this, args);
            if (args.DoDefault)
                row.Expanded = !row.Expanded;
        }
    }
}

namespace TenTec.Windows.iGridLib
{
    public partial class iGRowCollection
    {
        /// <summary>Inserts a row at the index, at the pattern's level, its cells' back colour the pattern style's.</summary>
        public iGRow Insert(int index, iGRowPattern pattern)
        {
            m_oOwner.Grid.Rows.Insert(index, 1);
            DataGridViewRow gridRow = m_oOwner.Grid.Rows[index];
            iGRow row = new iGRow(m_oOwner, gridRow);
            gridRow.Tag = row;
            return ApplyPattern(row, pattern);
        }
    }

    public partial class iGCell
    {
        public System.Drawing.Font Font
        {
            get { return m_oCell.Style.Font; }
            set { m_oCell.Style.Font = value; }
        }
    }

    public partial class iGCol
    {
        /// <summary>Whether the user may drag the column elsewhere; the stand-in's columns never move.</summary>
        public bool AllowMoving { get; set; }
    }
}
