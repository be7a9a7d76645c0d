// Members of the iGrid stand-in's rows (see iGrid.cs) that WeltaRiaEditor.Screens's stacking breakout calls.
using System.Windows.Forms;

namespace TenTec.Windows.iGridLib
{
    public partial class iGRowCollection
    {
        /// <summary>Each row as high as its tallest cell's text.</summary>
        public void AutoHeight()
        {
            m_oOwner.Grid.AutoResizeRows(DataGridViewAutoSizeRowsMode.AllCells);
        }
    }
}
