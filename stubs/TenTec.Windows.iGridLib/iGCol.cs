// Stand-in for 10Tec iGrid's column (see iGrid.cs): a grid column found by key or index, with
// its display order, visibility and the style its cells take where theirs sets nothing.
using System.Windows.Forms;

namespace TenTec.Windows.iGridLib
{
    public partial class iGCol
    {
        private readonly DataGridViewColumn m_oColumn;

        internal iGCol(iGrid owner, DataGridViewColumn column)
        {
            Grid = owner;
            m_oColumn = column;
            CellStyle = new iGCellStyle(false);
            ColHdrStyle = new iGColHdrStyle(false);
            Cells = new iGColCellCollection(owner, column);
        }

        public iGrid Grid { get; private set; }

        public iGCellStyle CellStyle { get; set; }

        public iGColHdrStyle ColHdrStyle { get; set; }

        public iGColCellCollection Cells { get; private set; }

        public int Index
        {
            get { return m_oColumn.Index; }
        }

        public string Key
        {
            get { return m_oColumn.Name; }
            set { m_oColumn.Name = value; }
        }

        /// <summary>The column's place as shown, which the user's reordering changes.</summary>
        public int Order
        {
            get { return m_oColumn.DisplayIndex; }
            set { m_oColumn.DisplayIndex = value; }
        }

        public bool Visible
        {
            get { return m_oColumn.Visible; }
            set { m_oColumn.Visible = value; }
        }

        /// <summary>The column's wrapper, made once and kept in the column's tag.</summary>
        internal static iGCol Of(iGrid owner, DataGridViewColumn column)
        {
            iGCol col = column.Tag as iGCol;
            if (col == null)
            {
                col = new iGCol(owner, column);
                column.Tag = col;
            }
            return col;
        }
    }
}
