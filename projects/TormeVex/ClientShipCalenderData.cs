/*
 * For each weekday, a flag for shipping on that day and an int load day; the class holds the
 * fourteen values without checking them or tying a flag to its load day.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class ClientShipCalenderData
    {
        public bool ShipMonday { get; set; }
        public bool ShipTuesday { get; set; }
        public bool ShipWenesday { get; set; }
        public bool ShipThursday { get; set; }
        public bool ShipFriday { get; set; }
        public bool ShipSaturday { get; set; }
        public bool ShipSunday { get; set; }
        public int ShipMondayLoadDay { get; set; }
        public int ShipTuesdayLoadDay { get; set; }
        public int ShipWenesdayLoadDay { get; set; }
        public int ShipThursdayLoadDay { get; set; }
        public int ShipFridayLoadDay { get; set; }
        public int ShipSaturdayLoadDay { get; set; }
        public int ShipSundayLoadDay { get; set; }

    }
}
