/*
 * A named shipping calendar and its rows. The constructor stores the list it is given, not a copy,
 * so later changes to that list show here.
 */
using System.Collections.Generic;
using System;
namespace TormeVex
{
    public class ShippingCalendar
    {
        public Guid CalendarID { get; set; }
        public string Name { get; set; }
        public List<ShippingCalendarRow> Rows { get; set; }

        public ShippingCalendar(Guid calendarID, string name, List<ShippingCalendarRow> rows)
        {
            CalendarID = calendarID;
            Name = name;
            Rows = rows;
        }

    }
}
