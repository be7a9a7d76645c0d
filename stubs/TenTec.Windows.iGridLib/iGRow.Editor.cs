// Members of the iGrid stand-in's row (see iGrid.cs) that WeltaRiaEditor.Screens's nomenclature mapping report
// reaches: a row's style's back colour colours its cells.
namespace TenTec.Windows.iGridLib
{
    public partial class iGRow
    {
        /// <summary>Called once the row's style is set from a pattern.</summary>
        internal void ApplyBackColor()
        {
            m_oRow.DefaultCellStyle.BackColor = CellStyle.BackColor;
        }
    }
}
