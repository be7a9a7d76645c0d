/*
 * Extends the date column to values with a time of day, shown with the "g" pattern and edited in a
 * picker set to the culture's short date and time patterns.
 */
using System.Globalization;
using System.Windows.Forms;

namespace TormeVex
{
    /// <summary>A CalendarColumn of dates with their time: shown and edited as the short date and time.</summary>
    public class CalendarWithTimeColumn : CalendarColumn
    {
        public CalendarWithTimeColumn()
        {
            // Replaces the CalendarCell template the base constructor set, so new cells use the
            // time-aware cell.
            CellTemplate = new CalendarWithTimeCell();
        }
    }

    /// <summary>A cell of a CalendarWithTimeColumn.</summary>
    public class CalendarWithTimeCell : CalendarCell
    {
        public CalendarWithTimeCell()
        {
            Style.Format = "g";
        }

        public override void InitializeEditingControl(int rowIndex, object initialFormattedValue, DataGridViewCellStyle dataGridViewCellStyle)
        {
            // The base call first sets range, checkbox and value; the format is switched
            // afterwards so it is not overwritten.
            base.InitializeEditingControl(rowIndex, initialFormattedValue, dataGridViewCellStyle);
            DateTimePicker picker = (DateTimePicker)DataGridView.EditingControl;
            DateTimeFormatInfo format = CultureInfo.CurrentCulture.DateTimeFormat;
            picker.Format = DateTimePickerFormat.Custom;
            // Built from the current culture, the same patterns "g" combines, so editing shows
            // what the cell displays.
            picker.CustomFormat = format.ShortDatePattern + " " + format.ShortTimePattern;
        }
    }
}
