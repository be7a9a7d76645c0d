// Stand-in for MindFusion Scheduling's calendar control (see Contact.cs): the months from Date on,
// drawn as day grids; a day of DayStyles is filled with its style's brush; clicking a day raises
// DateClick, resting on it asks TooltipDisplaying for its tool tip; paging (the arrow keys) moves Date.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;

namespace MindFusion.Scheduling.WinForms
{
    public enum State
    {
        Disabled,
        Enabled
    }

    public enum ThemeType
    {
        Light,
        Standard
    }

    /// <summary>A look the calendar takes; the project's themes derive from it.</summary>
    public class Theme
    {
    }

    public class Selection
    {
        private readonly List<DateTime> m_oDates = new List<DateTime>();

        public State AllowMultiple { get; set; }

        public IList<DateTime> Dates
        {
            get { return m_oDates; }
        }

        /// <summary>Selects the one date.</summary>
        public void Set(DateTime date)
        {
            m_oDates.Clear();
            m_oDates.Add(date.Date);
        }
    }

    public class MonthRangeSettings
    {
        public int MonthsPerRow { get; set; } = 1;
        public int NumberOfMonths { get; set; } = 1;
        public int ScrollInterval { get; set; } = 1;
        public int VisibleRows { get; set; } = 1;
    }

    public class ItemSettings
    {
        public ItemSettings()
        {
            Style = new Style();
        }

        public Style Style { get; private set; }
    }

    /// <summary>The visible month changed; its handler reads the calendar's Date.</summary>
    public class DateChangedEventArgs : EventArgs
    {
    }

    public class ResourceDateEventArgs : EventArgs
    {
        public ResourceDateEventArgs(DateTime date, MouseButtons button)
        {
            Date = date;
            Button = button;
        }

        public DateTime Date { get; private set; }
        public MouseButtons Button { get; private set; }
    }

    public class TooltipEventArgs : EventArgs
    {
        public TooltipEventArgs(DateTime time)
        {
            Time = time;
        }

        public DateTime Time { get; private set; }
        /// <summary>The tool tip to show; null or empty shows none.</summary>
        public string Tooltip { get; set; }
    }

    public delegate void DateChangedEventHandler(object sender, DateChangedEventArgs e);
    public delegate void ResourceDateEventHandler(object sender, ResourceDateEventArgs e);
    public delegate void TooltipEventHandler(object sender, TooltipEventArgs e);

    public class Calendar : Control, ISupportInitialize
    {
        private const int DayHeight = 18;
        private DateTime m_dtDate = DateTime.Today;
        private readonly ToolTip m_oToolTip = new ToolTip();
        private DateTime m_dtToolTipDay;
        private bool m_bInitializing;

        public Calendar()
        {
            DayStyles = new List<DateStyle>();
            Selection = new Selection();
            MonthRangeSettings = new MonthRangeSettings();
            ItemSettings = new ItemSettings();
            ItemSettings.Style.HeaderFont = Font;
            DateTimeFormat = CultureInfo.CurrentCulture.DateTimeFormat;
            DoubleBuffered = true;
        }

        public event DateChangedEventHandler VisibleDateChanged;
        public event ResourceDateEventHandler DateClick;
        public event TooltipEventHandler TooltipDisplaying;

        public List<DateStyle> DayStyles { get; private set; }
        public Selection Selection { get; private set; }
        public MonthRangeSettings MonthRangeSettings { get; private set; }
        public ItemSettings ItemSettings { get; private set; }
        private DateTimeFormatInfo m_oDateTimeFormat;

        /// <summary>The month and day names drawn; a null (the work calendar's resources hold none) keeps the current culture's.</summary>
        public DateTimeFormatInfo DateTimeFormat
        {
            get { return m_oDateTimeFormat; }
            set { m_oDateTimeFormat = value ?? CultureInfo.CurrentCulture.DateTimeFormat; }
        }
        public DateTime CurrentTime { get; set; }
        public DateTime EndDate { get; set; }
        public bool ShowToolTips { get; set; }
        /// <summary>
        /// The theme type is only stored and no drawing reads it. In MindFusion's Calendar, the
        /// theme type picks the built-in look.
        /// </summary>
        public ThemeType Theme { get; set; }

        /// <summary>The first month shown is the month of this date; moving it to another month raises VisibleDateChanged, except between BeginInit and EndInit.</summary>
        public DateTime Date
        {
            get { return m_dtDate; }
            set
            {
                DateTime old = m_dtDate;
                m_dtDate = value.Date;
                if ((old.Year != m_dtDate.Year || old.Month != m_dtDate.Month) && !m_bInitializing && VisibleDateChanged != null)
                    VisibleDateChanged(this, new DateChangedEventArgs());
                Invalidate();
            }
        }

        /// <summary>
        /// The theme argument is ignored and the calendar only repaints. MindFusion's Calendar
        /// applies the given theme's look.
        /// </summary>
        public void ApplyTheme(Theme theme)
        {
            Invalidate();
        }

        public void BeginInit()
        {
            m_bInitializing = true;
        }

        public void EndInit()
        {
            m_bInitializing = false;
            Invalidate();
        }

        private int Months
        {
            get { return Math.Max(1, MonthRangeSettings.NumberOfMonths); }
        }

        /// <summary>
        /// Months stack in a single column of equal heights, each at least eight day rows tall.
        /// MonthsPerRow and VisibleRows are never read here, whereas MindFusion's month range view
        /// sets MonthsPerRow months side by side.
        /// </summary>
        private Rectangle MonthBounds(int index)
        {
            int height = Math.Max(DayHeight * 8, Height / Months);
            return new Rectangle(0, index * height, Width, height);
        }

        /// <summary>The day at the point, or null outside the days.</summary>
        private DateTime? DayAt(Point point)
        {
            for (int m = 0; m < Months; m++)
            {
                Rectangle bounds = MonthBounds(m);
                if (!bounds.Contains(point))
                    continue;
                DateTime first = new DateTime(m_dtDate.Year, m_dtDate.Month, 1).AddMonths(m);
                int column = Math.Min(6, point.X / Math.Max(1, Width / 7));
                int row = (point.Y - bounds.Y) / DayHeight - 2;
                if (row < 0)
                    return null;
                int day = row * 7 + column - (int)first.DayOfWeek + 1;
                if (day < 1 || day > DateTime.DaysInMonth(first.Year, first.Month))
                    return null;
                return first.AddDays(day - 1);
            }
            return null;
        }

        private Rectangle DayBounds(DateTime first, int monthIndex, int day)
        {
            int cell = (int)first.DayOfWeek + day - 1;
            int width = Math.Max(1, Width / 7);
            return new Rectangle(cell % 7 * width, MonthBounds(monthIndex).Y + (cell / 7 + 2) * DayHeight, width, DayHeight);
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            Graphics g = e.Graphics;
            int width = Math.Max(1, Width / 7);
            for (int m = 0; m < Months; m++)
            {
                DateTime first = new DateTime(m_dtDate.Year, m_dtDate.Month, 1).AddMonths(m);
                Rectangle bounds = MonthBounds(m);
                g.DrawString(first.ToString("MMMM yyyy", DateTimeFormat), ItemSettings.Style.HeaderFont ?? Font, Brushes.Black, bounds.X + 2, bounds.Y + 2);
                for (int d = 0; d < 7; d++)
                    g.DrawString(DateTimeFormat.AbbreviatedDayNames[d], Font, Brushes.DimGray, d * width + 2, bounds.Y + DayHeight + 2);
                for (int day = 1; day <= DateTime.DaysInMonth(first.Year, first.Month); day++)
                {
                    DateTime date = first.AddDays(day - 1);
                    Rectangle cell = DayBounds(first, m, day);
                    foreach (DateStyle style in DayStyles)
                        if (date >= style.From.Date && date <= style.To.Date && style.Style.Brush != null)
                            using (SolidBrush fill = new SolidBrush(style.Style.Brush.Color))
                                g.FillRectangle(fill, cell);
                    if (Selection.Dates.Contains(date))
                        g.DrawRectangle(Pens.Blue, cell.X, cell.Y, cell.Width - 1, cell.Height - 1);
                    g.DrawString(day.ToString(), Font, Brushes.Black, cell.X + 2, cell.Y + 2);
                }
            }
        }

        protected override void OnMouseClick(MouseEventArgs e)
        {
            base.OnMouseClick(e);
            DateTime? day = DayAt(e.Location);
            if (day.HasValue)
            {
                // A click always replaces the selection with the one day, whatever AllowMultiple
                // holds. MindFusion's Calendar can keep several dates selected when multiple
                // selection is allowed.
                Selection.Set(day.Value);
                if (DateClick != null)
                    DateClick(this, new ResourceDateEventArgs(day.Value, e.Button));
                Invalidate();
            }
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            DateTime? day = DayAt(e.Location);
            if (!ShowToolTips || !day.HasValue || day.Value == m_dtToolTipDay)
                return;
            m_dtToolTipDay = day.Value;
            TooltipEventArgs args = new TooltipEventArgs(day.Value);
            if (TooltipDisplaying != null)
                TooltipDisplaying(this, args);
            m_oToolTip.SetToolTip(this, args.Tooltip ?? string.Empty);
        }

        protected override bool IsInputKey(Keys keyData)
        {
            return keyData == Keys.PageUp || keyData == Keys.PageDown || base.IsInputKey(keyData);
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            if (e.KeyCode == Keys.PageDown)
                Date = Date.AddMonths(Math.Max(1, MonthRangeSettings.ScrollInterval));
            else if (e.KeyCode == Keys.PageUp)
                Date = Date.AddMonths(-Math.Max(1, MonthRangeSettings.ScrollInterval));
        }
    }
}
