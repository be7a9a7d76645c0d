// Stand-in for MindFusion Scheduling's day style (see Contact.cs): the look of the calendar days
// from From to To.
using System;

namespace MindFusion.Scheduling.WinForms
{
    public class DateStyle
    {
        public DateStyle()
        {
            this.Style = new Style();
        }

        public DateTime From { get; set; }

        public DateTime To { get; set; }

        public Style Style { get; private set; }
    }
}
