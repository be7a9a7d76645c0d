/*
 * Links a service back to its quote through Quote and carries the touch, scheduled and completed
 * times plus the crew and skill limits used when booking.
 */
using System;

namespace ResourceSchedulingClassLibrary
{
    /// <summary>The service a quote needs: its kind, client, times in minutes and crew limits.</summary>
    public class ServiceInformation
    {
        public QuoteInformation Quote { get; set; }

        public int QuoteWFTaskID { get; set; }

        public AppointmentType ServiceType { get; set; }

        public string ClientName { get; set; }

        public string ClientID { get; set; }

        public int TouchTime { get; set; }

        public int CompletedTouchTime { get; set; }

        public int ScheduledTime { get; set; }

        public int CompletedTime { get; set; }

        /// <summary>
        /// ResourceGroup.CheckConstraints skips its crew and skill checks when it is given 0 for
        /// these limits.
        /// </summary>
        public int MaxCrew { get; set; }

        public int MaxSkill { get; set; }

        public DateTime ShipDate { get; set; }
    }
}
