// Written from its callers (ZALDETIA.SchedulerNET's view grid adapters).
using System.Drawing;
using TenTec.Windows.iGridLib;

namespace ZALDETIA.Controls.GroupGrid
{
    /// <summary>
    /// A cell as a formatter sees it: the row it stands in (the index the row was added with,
    /// -1 for a group row), its value and image (CurrentValue) and its style (CurrentStyle).
    /// </summary>
    public class GroupGridCellFormat
    {
        public GroupGridCellFormat(int rowIndex, GroupGridCellInfo currentValue, GroupGridCellStyle currentStyle)
        {
            RowIndex = rowIndex;
            CurrentValue = currentValue;
            CurrentStyle = currentStyle;
        }

        public int RowIndex { get; private set; }

        public GroupGridCellInfo CurrentValue { get; private set; }

        public GroupGridCellStyle CurrentStyle { get; private set; }
    }

    /// <summary>A cell's value in its column, and the index of its image in the grid's image list (-1 for none).</summary>
    public class GroupGridCellInfo
    {
        public GroupGridCellInfo(object value, GroupGridColumn column)
        {
            Value = value;
            Column = column;
            ImageIndex = -1;
        }

        public object Value { get; set; }

        public int ImageIndex { get; set; }

        internal GroupGridColumn Column { get; private set; }
    }

    /// <summary>The look of a cell; an empty colour leaves the grid's own.</summary>
    public class GroupGridCellStyle
    {
        public GroupGridCellStyle()
        {
            TextAlign = iGContentAlignment.MiddleLeft;
        }

        public iGContentAlignment TextAlign { get; set; }

        public Color ForegroundColor { get; set; }

        public Color BackgroundColor { get; set; }

        internal GroupGridCellStyle Clone()
        {
            return (GroupGridCellStyle)MemberwiseClone();
        }
    }
}
