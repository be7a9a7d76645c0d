/*
 * Holds one cancellation record; AppointmentCancellationForm fills Notes, UserID, UserName and
 * Date, leaving ReasonID and Reason at 0 and null.
 */
using System;

namespace ResourceSchedulingClassLibrary
{
    /// <summary>Who cancelled an appointment, when, and why.</summary>
    public class CancellationInformation
    {
        public int ReasonID { get; set; }

        public string Reason { get; set; }

        public string Notes { get; set; }

        public string UserName { get; set; }

        public Guid UserID { get; set; }

        public DateTime Date { get; set; }
    }
}
