// Stand-in for 10Tec iGrid's group object (see iGrid.cs): the keys of the columns iGrid.Group
// groups the rows by, first one outermost.
using System.Collections.Generic;

namespace TenTec.Windows.iGridLib
{
    public class iGGroupObject
    {
        internal readonly List<string> Keys = new List<string>();

        public void Add(string colKey)
        {
            Keys.Add(colKey);
        }

        public void Clear()
        {
            Keys.Clear();
        }
    }
}
