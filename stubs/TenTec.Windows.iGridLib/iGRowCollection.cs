// Stand-in for 10Tec iGrid's row collection (see iGrid.cs).
using System.Windows.Forms;

namespace TenTec.Windows.iGridLib
{
    public partial class iGRowCollection
    {
        private readonly iGrid m_oOwner;

        internal iGRowCollection(iGrid owner)
        {
            m_oOwner = owner;
        }

        public iGRow this[int index]
        {
            get { return (iGRow)m_oOwner.Grid.Rows[index].Tag; }
        }

        /// <summary>Adds an empty row at the end and returns it.</summary>
        public iGRow Add()
        {
            DataGridViewRow row = m_oOwner.Grid.Rows[m_oOwner.Grid.Rows.Add()];
            iGRow igRow = new iGRow(m_oOwner, row);
            row.Tag = igRow;
            return igRow;
        }

        public void Clear()
        {
            m_oOwner.Grid.Rows.Clear();
        }
    }
}
