// Members of the iGrid stand-in's row collection (see iGrid.cs) that WeltaRiaEditor.RuleBuilder.UI's grid helpers call.
using System.Collections;
using System.Collections.Generic;

namespace TenTec.Windows.iGridLib
{
    public partial class iGRowCollection : IEnumerable<iGRow>
    {
        public int Count
        {
            get { return m_oOwner.Grid.Rows.Count; }
        }

        public IEnumerator<iGRow> GetEnumerator()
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
