using System;
using System.Collections.Generic;

namespace ResourceSchedulingClassLibrary
{
    /// <summary>The rules that an appointment's contacts must meet.</summary>
    public static class AppointmentHelper
    {
        /// <summary>
        /// Checks that each contact is available on the appointment's day. A cancelled appointment
        /// passes; an unavailable contact fails a booked appointment and warns on any other. Each
        /// unavailable contact adds a line to message.
        /// </summary>
        public static ConstraintCheck CheckConstraints(List<ContactObject> contacts, DateTime startDate, bool isCancelled, bool isBooked, ref string message)
        {
            ConstraintCheck result = ConstraintCheck.Passed;

            if (isCancelled)
            {
                return result;
            }

            foreach (ContactObject contact in contacts)
            {
                if (contact.UnavailableDates != null && contact.UnavailableDates.Exists(d => d.Date == startDate.Date))
                {
                    message += string.Format("{0} is unavailable on {1}.", contact.Name, startDate.ToShortDateString()) + Environment.NewLine;
                    result = isBooked ? ConstraintCheck.Failed : ConstraintCheck.Warning;
                }
            }

            return result;
        }
    }
}
