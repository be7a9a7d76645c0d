/*
 * Plain data for one appointment: its times, text, status and type, the contacts booked, the
 * linked service, and who created, confirmed, completed or cancelled it.
 */
using System;
using System.Collections.Generic;
using MindFusion.Scheduling;

namespace ResourceSchedulingClassLibrary
{
    /// <summary>An appointment of one or more contacts, with the service it is for, if any.</summary>
    public class AppointmentObject
    {
        public AppointmentObject()
        {
            // Contacts has a private setter and is set only here, so it is never null and callers
            // add to or remove from this list instead of replacing it.
            this.Contacts = new List<Contact>();
        }

        public string Id { get; set; }

        public DateTime StartTime { get; set; }

        public DateTime EndTime { get; set; }

        public string Subject { get; set; }

        public string Details { get; set; }

        public AppointmentStatus Status { get; set; }

        public AppointmentType Type { get; set; }

        public List<Contact> Contacts { get; private set; }

        public ServiceInformation Service { get; set; }

        public int QuoteWFTaskID { get; set; }

        public CancellationInformation CancellationInformation { get; set; }

        public Guid ConfirmedByUserID { get; set; }

        public DateTime ConfirmationDate { get; set; }

        public Guid CompletedByUserID { get; set; }

        public DateTime CompletionDate { get; set; }

        public Guid CreatedByUserID { get; set; }

        public DateTime CreationDate { get; set; }
    }
}
