// Stand-in for 10Tec iGrid's column collection (see iGrid.cs).
using System.Windows.Forms;

namespace TenTec.Windows.iGridLib
{
    public partial class iGColCollection
    {
        private readonly iGrid m_oOwner;

        internal iGColCollection(iGrid owner)
        {
            m_oOwner = owner;
        }

        /// <summary>A text column under the key, headed by the text, that the user can't sort.</summary>
        private static DataGridViewColumn NewTextColumn(string key, string text)
        {
            return new DataGridViewTextBoxColumn { Name = key, HeaderText = text, SortMode = DataGridViewColumnSortMode.NotSortable, CellTemplate = new iGrid.TextCell() };
        }

        /// <summary>Adds one column a pattern: a check box column for a Check style, else a text
        /// column, read-only when its style says so; the style is the column's and takes part in
        /// editing (see iGrid.Editor.cs).</summary>
        public void AddRange(iGColPattern[] patterns)
        {
            foreach (iGColPattern pattern in patterns)
            {
                iGCellStyle style = pattern.CellStyle ?? m_oOwner.DefaultCol.CellStyle;
                DataGridViewColumn column;
                if (style != null && style.Type == iGCellType.Check)
                {
                    column = new DataGridViewCheckBoxColumn();
                }
                else
                {
                    column = new DataGridViewTextBoxColumn { CellTemplate = new iGrid.TextCell() };
                }

                column.Name = pattern.Key;
                column.HeaderText = pattern.Key;
                column.SortMode = DataGridViewColumnSortMode.NotSortable;
                column.ReadOnly = style != null && style.ReadOnly == iGBool.True;
                m_oOwner.Grid.Columns.Add(column);
                iGCol col = iGCol.Of(m_oOwner, column);
                col.ApplyPattern(pattern);
                col.CellStyle = style;
            }

            m_oOwner.HookColStyles();
            m_oOwner.ApplyAutoWidth();
        }
    }
}
