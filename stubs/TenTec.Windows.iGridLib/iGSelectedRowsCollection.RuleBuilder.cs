// Members of the iGrid stand-in's selected rows (see iGrid.cs) that WeltaRiaEditor.RuleBuilder.UI's grid helpers call: the
// rows that Count counts, in grid order.
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;

namespace TenTec.Windows.iGridLib
{
    public partial class iGSelectedRowsCollection : IEnumerable<iGRow>
    {
        public iGRow this[int index]
        {
            get { return List()[index]; }
        }

        public IEnumerator<iGRow> GetEnumerator()
        {
            return List().GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }

        private List<iGRow> List()
        {
            List<iGRow> rows = new List<iGRow>();
            foreach (DataGridViewRow row in m_oOwner.Grid.Rows)
            {
                if (row.Selected || (m_oOwner.RowMode && IsAnyCellSelected(row)))
                {
                    rows.Add((iGRow)row.Tag);
                }
            }
            return rows;
        }
    }
}
