using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace ZALDETIA.Controls.ZALDETIACalendarControl
{
    /// <summary>
    /// The ship date picker: a date value and the days that may not be chosen. DateTime.MinValue
    /// stands for "no date chosen", which a DateTimePicker can't hold.
    /// </summary>
    public class DatePicker : Control
    {
        public DateTime Value { get; set; }

        public ExcludedDays ExcludedDays { get; } = new ExcludedDays();
    }

    /// <summary>The days a DatePicker refuses, and the range it allows.</summary>
    public class ExcludedDays : List<DateTime>
    {
        public DateTime MinDate { get; set; } = DateTime.MinValue;
        public DateTime MaxDate { get; set; } = DateTime.MaxValue;
        public List<DayOfWeek> ExcludedDaysoftheWeek { get; } = new List<DayOfWeek>();
        public List<DateTime> ExcludedDayList { get; } = new List<DateTime>();
    }
}
