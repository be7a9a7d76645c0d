// Members of the iGrid stand-in's column collection (see iGrid.cs) that WeltaRiaEditor.RuleBuilder.UI's grid helpers call.
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;

namespace TenTec.Windows.iGridLib
{
    public partial class iGColCollection : IEnumerable<iGCol>
    {
        public int Count
        {
            get { return m_oOwner.Grid.Columns.Count; }
        }

        public iGCol this[int index]
        {
            get { return iGCol.Of(m_oOwner, m_oOwner.Grid.Columns[index]); }
        }

        public iGCol this[string key]
        {
            get { return iGCol.Of(m_oOwner, m_oOwner.Grid.Columns[key]); }
        }

        /// <summary>The column shown at the given place.</summary>
        public iGCol FromOrder(int order)
        {
            foreach (DataGridViewColumn column in m_oOwner.Grid.Columns)
            {
                if (column.DisplayIndex == order)
                {
                    return iGCol.Of(m_oOwner, column);
                }
            }
            return null;
        }

        public IEnumerator<iGCol> GetEnumerator()
        {
            for (int i = 0; i < Count; i++)
            {
                yield return this[i];
            }
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }
    }
}
