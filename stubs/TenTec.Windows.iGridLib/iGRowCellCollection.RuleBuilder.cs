// Members of the iGrid stand-in's cells of a row (see iGrid.cs) that WeltaRiaEditor.RuleBuilder.UI's grid helpers call.
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;

namespace TenTec.Windows.iGridLib
{
    public partial class iGRowCellCollection : IEnumerable<iGCell>
    {
        public IEnumerator<iGCell> GetEnumerator()
        {
            foreach (DataGridViewCell cell in m_oRow.Cells)
            {
                yield return new iGCell(m_oOwner, cell);
            }
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }
    }
}
