/*
 * Holds a plain zone ID and name pair, without ClientDeliveryZone's schedule fields.
 */
using System;

namespace PrineDex
{
    public class DeliveryZone
    {
        public Guid ZoneID { get; set; }

        public string Name { get; set; }
    }

}
