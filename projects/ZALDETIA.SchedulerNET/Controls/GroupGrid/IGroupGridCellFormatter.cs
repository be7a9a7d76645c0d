// Written from its callers (ZALDETIA.SchedulerNET's view grid adapters).
namespace ZALDETIA.Controls.GroupGrid
{
    /// <summary>
    /// Formats the cells of a group grid: FormatAppearance sets the style (colours, alignment),
    /// FormatValue the value shown and its image. A row formatter (GroupGridControl.RowFormatter)
    /// is asked once for each row; a column's formatter (GroupGridColumn.CellFormatProvider) for
    /// each of the column's cells, group rows' totals included (their RowIndex is -1).
    /// </summary>
    public interface IGroupGridCellFormatter
    {
        /// <summary>How the images that FormatValue sets show in the column's cells.</summary>
        CellImageDisplayStyle DisplayStyle { get; }

        GroupGridCellFormat FormatAppearance(GroupGridCellFormat CurrentFormat);

        GroupGridCellFormat FormatValue(GroupGridCellFormat CurrentFormat);
    }

    /// <summary>How a cell shows the image its formatter sets.</summary>
    public enum CellImageDisplayStyle
    {
        /// <summary>No image: the cell shows its text only.</summary>
        None,
        /// <summary>The image at 16 by 16 pixels before the text.</summary>
        SmallImage,
        /// <summary>The image at the image list's size before the text.</summary>
        FullSize,
        /// <summary>The image alone, in place of the text.</summary>
        IMAGE,
        /// <summary>The name ZALDETIA.SchedulerNET's capacity and schedule formatters use for None.</summary>
        NONE = None
    }

    /// <summary>A group grid shows a check box before each row; with checkGroupRows, each group row
    /// has one too, which checks or unchecks the rows of its group.</summary>
    public class CheckBoxBehavior
    {
        public CheckBoxBehavior(bool checkGroupRows)
        {
            CheckGroupRows = checkGroupRows;
        }

        internal bool CheckGroupRows { get; private set; }
    }
}
