using System;
using System.Collections.Generic;

namespace ResourceSchedulingClassLibrary
{
    /// <summary>A group of contacts scheduled together, with its hours of operation and appointment
    /// limits, and the users who may see its schedule.</summary>
    public class ResourceGroup
    {
        public ResourceGroup()
        {
            this.Contacts = new List<ContactObject>();
            this.SecurityUsers = new List<Guid>();
        }

        public int ResourceGroupID { get; set; }

        public string GroupName { get; set; }

        public DateTime OperationHoursStart { get; set; }

        public DateTime OperationHoursEnd { get; set; }

        public int MinApptDuration { get; set; }

        public int MaxApptDuration { get; set; }

        public int TimeSlotSize { get; set; }

        public int SkillLevel { get; set; }

        public List<DateTime> UnavailableDates { get; set; }

        public List<ContactObject> Contacts { get; set; }

        public List<Guid> SecurityUsers { get; set; }
    }
}
