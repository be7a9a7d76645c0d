// Members of the iGrid stand-in's column (see iGrid.cs) that WeltaRiaEditor.Screens's entry door question assignment
// and nomenclature mapping report call.
using System.Windows.Forms;

namespace TenTec.Windows.iGridLib
{
    public partial class iGCol
    {
        /// <summary>Makes the column as wide as its widest cell's or header's text.</summary>
        public void AutoWidth()
        {
            m_oColumn.DataGridView.AutoResizeColumn(m_oColumn.Index, DataGridViewAutoSizeColumnMode.AllCells);
        }
    }
}
