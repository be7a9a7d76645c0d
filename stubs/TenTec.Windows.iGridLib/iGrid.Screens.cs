// Members of the iGrid stand-in's grid (see iGrid.cs) that WeltaRiaEditor.Screens's stacking breakout calls.
using System.Windows.Forms;

namespace TenTec.Windows.iGridLib
{
    public partial class iGrid
    {
        private iGFrozenArea m_oFrozenArea;
        private iGRequestCellToolTipTextEventHandler m_oRequestCellToolTipText;
        private iGRequestColHdrToolTipTextEventHandler m_oRequestColHdrToolTipText;

        public iGFrozenArea FrozenArea
        {
            get { return m_oFrozenArea ?? (m_oFrozenArea = new iGFrozenArea(this)); }
        }

        /// <summary>The first column of the row text (a look setting of the designer's, kept).</summary>
        public int RowTextStartColNear { get; set; }

        /// <summary>Raised when a cell's tool tip is about to show; the handler's text is shown.</summary>
        public event iGRequestCellToolTipTextEventHandler RequestCellToolTipText
        {
            add
            {
                HookToolTips();
                m_oRequestCellToolTipText += value;
            }
            remove { m_oRequestCellToolTipText -= value; }
        }

        /// <summary>Raised when a column header's tool tip is about to show; the handler's text is shown.</summary>
        public event iGRequestColHdrToolTipTextEventHandler RequestColHdrToolTipText
        {
            add
            {
                HookToolTips();
                m_oRequestColHdrToolTipText += value;
            }
            remove { m_oRequestColHdrToolTipText -= value; }
        }

        private void HookToolTips()
        {
            if (m_oRequestCellToolTipText == null && m_oRequestColHdrToolTipText == null)
                m_oGrid.CellToolTipTextNeeded += OnGridCellToolTipTextNeeded;
        }

        private void OnGridCellToolTipTextNeeded(object sender, DataGridViewCellToolTipTextNeededEventArgs e)
        {
            if (e.ColumnIndex < 0)
                return;
            if (e.RowIndex < 0 && m_oRequestColHdrToolTipText != null)
            {
                iGRequestColHdrToolTipTextEventArgs args = new iGRequestColHdrToolTipTextEventArgs(e.ColumnIndex);
                m_oRequestColHdrToolTipText(this, args);
                e.ToolTipText = args.Text;
            }
            else if (e.RowIndex >= 0 && m_oRequestCellToolTipText != null)
            {
                iGRequestCellToolTipTextEventArgs args = new iGRequestCellToolTipTextEventArgs(e.RowIndex, e.ColumnIndex);
                m_oRequestCellToolTipText(this, args);
                e.ToolTipText = args.Text;
            }
        }
    }
}
