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
        private DateTime m_dtValue;

        public DateTime Value
        {
            get { return m_dtValue; }
            set
            {
                if (m_dtValue != value)
                {
                    m_dtValue = value;
                    DateChanged?.Invoke(this, EventArgs.Empty);
                }
            }
        }

        /// <summary>Raised when Value changes.</summary>
        public event EventHandler DateChanged;

        /// <summary>The excluded days are not offered for choosing (ZALDETIA.BaseQuoteHeaderCustomControl's ship date sets it).</summary>
        public bool LockExcludedDays { get; set; }

        public ExcludedDays ExcludedDays { get; } = new ExcludedDays();

        /// <summary>
        /// The first day from MinDate (today when there is none) to MaxDate that is not excluded;
        /// DateTime.MinValue when every day is.
        /// </summary>
        public DateTime FirstAvailDate()
        {
            DateTime day = ExcludedDays.MinDate == DateTime.MinValue ? DateTime.Today : ExcludedDays.MinDate.Date;
            for (; day <= ExcludedDays.MaxDate; day = day.AddDays(1))
            {
                if (!ExcludedDays.Contains(day) && !ExcludedDays.ExcludedDayList.Contains(day) && !ExcludedDays.ExcludedDaysoftheWeek.Contains(day.DayOfWeek))
                    return day;
                if (day.Date == DateTime.MaxValue.Date)
                    break;
            }
            return DateTime.MinValue;
        }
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
