using System;
using System.Windows.Forms;

namespace TormeVex
{
    /// <summary>A grid column of dates with their time of day, edited as text in the grid's date and time format.</summary>
    public class CalendarWithTimeColumn : DataGridViewTextBoxColumn
    {
        public CalendarWithTimeColumn()
        {
            ValueType = typeof(DateTime);
            DefaultCellStyle.Format = "g";
        }
    }
}
