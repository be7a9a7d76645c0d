// Stand-in for 10Tec iGrid's sort object (see iGrid.cs): the columns iGrid.Sort sorts by, first
// one first.
using System.Collections.Generic;

namespace TenTec.Windows.iGridLib
{
    public class iGSortObject
    {
        private readonly List<iGSortItem> m_alItems = new List<iGSortItem>();

        public int Count
        {
            get { return m_alItems.Count; }
        }

        public iGSortItem this[int index]
        {
            get { return m_alItems[index]; }
        }

        public void Add(int colIndex, iGSortOrder sortOrder)
        {
            m_alItems.Add(new iGSortItem { ColIndex = colIndex, SortOrder = sortOrder });
        }

        /// <summary>A column named by its key; the stand-in sorts it by the column's sort type.</summary>
        public void Add(string colKey, iGSortOrder sortOrder, iGSortType sortType)
        {
            m_alItems.Add(new iGSortItem { ColKey = colKey, SortOrder = sortOrder });
        }

        public void Clear()
        {
            m_alItems.Clear();
        }
    }
}
