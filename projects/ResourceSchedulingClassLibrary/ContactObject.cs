using System;
using System.Collections.Generic;
using MindFusion.Scheduling;

namespace ResourceSchedulingClassLibrary
{
    /// <summary>A schedulable user, as a calendar contact with the scheduling data of its user.</summary>
    public class ContactObject : Contact
    {
        public string Email { get; set; }

        public ContactType ContactType { get; set; }

        public List<DateTime> UnavailableDates { get; set; }
    }
}
