/*
 * Pairs one ship date with a list of delivery dates; the list starts null.
 */
using System;
using System.Collections.Generic;

namespace PrineDex
{
    public class ValidShipDateInfo
    {
        public DateTime ShipDate { get; set; }

        public List<DateTime> DeliveryDateRange { get; set; }
    }
}
