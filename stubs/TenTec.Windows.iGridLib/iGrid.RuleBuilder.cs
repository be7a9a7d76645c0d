// Members of the iGrid stand-in (see iGrid.cs) that WeltaRiaEditor.RuleBuilder.UI's grid helpers call: the current and
// selected cells, the selection actions and the commit of a pending edit.
using System;
using System.Drawing;
using System.Windows.Forms;

namespace TenTec.Windows.iGridLib
{
    public partial class iGrid
    {
        private iGSelectionMode m_eSelectionMode;
        private EventHandler m_oSelectionChanged;
        private iGColHdrClickEventHandler m_oColHdrClick;

        /// <summary>Raised when the selected cells or rows change.</summary>
        public event EventHandler SelectionChanged
        {
            add
            {
                if (m_oSelectionChanged == null)
                {
                    m_oGrid.SelectionChanged += OnGridSelectionChanged;
                }
                m_oSelectionChanged += value;
            }
            remove { m_oSelectionChanged -= value; }
        }

        /// <summary>Raised when the user clicks a column's header.</summary>
        public event iGColHdrClickEventHandler ColHdrClick
        {
            add
            {
                if (m_oColHdrClick == null)
                {
                    m_oGrid.ColumnHeaderMouseClick += OnGridColumnHeaderMouseClick;
                }
                m_oColHdrClick += value;
            }
            remove { m_oColHdrClick -= value; }
        }

        // The look of the grid as the designer sets it; the stand-in keeps the grid's own look.
        public iGControlPaintAppearance Appearance { get; set; }

        public bool AutoResizeCols { get; set; }

        /// <summary>
        /// Only kept: no border is drawn in this colour, unlike iGrid, which draws its border in
        /// it.
        /// </summary>
        public Color BorderColor { get; set; }

        public iGBorderStyle BorderStyle { get; set; }

        public iGRowPattern DefaultAutoGroupRow { get; } = new iGRowPattern();

        public iGRowPattern DefaultRow { get; } = new iGRowPattern();

        public iGGridLines GridLines { get; } = new iGGridLines();

        public iGHeader Header { get; } = new iGHeader();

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

        /// <summary>
        /// SuspendLayout only defers layout, so the DataGridView still repaints while rows change,
        /// unlike iGrid, whose BeginUpdate stops redrawing until EndUpdate.
        /// </summary>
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

        private void OnGridSelectionChanged(object sender, EventArgs e)
        {
            m_oSelectionChanged?.Invoke(this, e);
        }

        private void OnGridColumnHeaderMouseClick(object sender, DataGridViewCellMouseEventArgs e)
        {
            m_oColHdrClick?.Invoke(this, new iGColHdrClickEventArgs(e.ColumnIndex));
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
