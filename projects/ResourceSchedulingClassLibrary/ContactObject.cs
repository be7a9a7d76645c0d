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

        /// <summary>One user: the appointment form finds a group's contacts among the schedulable users (each list read on its own) by ID.</summary>
        public override bool Equals(object obj)
        {
            return obj is ContactObject && ((ContactObject)obj).Id == Id;
        }

        public override int GetHashCode()
        {
            return Id == null ? 0 : Id.GetHashCode();
        }
    }
}
