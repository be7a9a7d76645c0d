using System.Drawing;
using MindFusion.Scheduling.WinForms;

namespace ResourceSchedulingClassLibrary
{
    /// <summary>The day styles of the availability calendar: green for a lightly booked day, yellow
    /// for a busy one, red for a full one.</summary>
    public static class AppointmentStyle
    {
        public static DateStyle GreenDate()
        {
            return AppointmentStyle.DateOf(Color.LightGreen);
        }

        public static DateStyle YellowDate()
        {
            return AppointmentStyle.DateOf(Color.Yellow);
        }

        public static DateStyle RedDate()
        {
            return AppointmentStyle.DateOf(Color.Red);
        }

        private static DateStyle DateOf(Color color)
        {
            DateStyle oStyle = new DateStyle();
            oStyle.Style.Brush = new MindFusion.Drawing.Brush(color);
            return oStyle;
        }
    }
}
