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

        /// <summary>
        /// Checks an appointment from start to end against the group's rules; durations are in
        /// minutes, and a limit of 0 is no limit. A start in the past fails unless back-dating is
        /// allowed; a length under the minimum fails, and one over the maximum fails unless it may
        /// exceed it, when it warns. A day the group is unavailable, times outside its hours, a skill
        /// level under the service's (maxSkill) or fewer contacts than its crew (maxCrew) warn.
        /// Each broken rule adds a line to message; the worst outcome is returned.
        /// </summary>
        public ConstraintCheck CheckConstraints(DateTime start, DateTime end, int maxSkill, int maxCrew, bool canBackDate, bool canExceedMax, ref string message)
        {
            ConstraintCheck result = ConstraintCheck.Passed;
            double dMinutes = (end - start).TotalMinutes;

            if (!canBackDate && start < DateTime.Now)
            {
                result = ResourceGroup.Worst(result, ConstraintCheck.Failed, "Appointments can't be scheduled in the past.", ref message);
            }
            if (this.MinApptDuration > 0 && dMinutes < this.MinApptDuration)
            {
                result = ResourceGroup.Worst(result, ConstraintCheck.Failed, string.Format("Appointments must last at least {0} minutes.", this.MinApptDuration), ref message);
            }
            if (this.MaxApptDuration > 0 && dMinutes > this.MaxApptDuration)
            {
                result = ResourceGroup.Worst(result, canExceedMax ? ConstraintCheck.Warning : ConstraintCheck.Failed, string.Format("Appointments may last at most {0} minutes.", this.MaxApptDuration), ref message);
            }
            if (this.UnavailableDates != null && this.UnavailableDates.Exists(d => d.Date == start.Date))
            {
                result = ResourceGroup.Worst(result, ConstraintCheck.Warning, string.Format("{0} is unavailable on {1}.", this.GroupName, start.ToShortDateString()), ref message);
            }
            if (this.OperationHoursStart.TimeOfDay != this.OperationHoursEnd.TimeOfDay
                && (start.TimeOfDay < this.OperationHoursStart.TimeOfDay || end.TimeOfDay > this.OperationHoursEnd.TimeOfDay))
            {
                result = ResourceGroup.Worst(result, ConstraintCheck.Warning, string.Format("The appointment is outside the hours of operation ({0} to {1}).", this.OperationHoursStart.ToShortTimeString(), this.OperationHoursEnd.ToShortTimeString()), ref message);
            }
            if (maxSkill > 0 && this.SkillLevel < maxSkill)
            {
                result = ResourceGroup.Worst(result, ConstraintCheck.Warning, string.Format("The service needs skill level {0}; {1} has {2}.", maxSkill, this.GroupName, this.SkillLevel), ref message);
            }
            if (maxCrew > 0 && this.Contacts.Count < maxCrew)
            {
                result = ResourceGroup.Worst(result, ConstraintCheck.Warning, string.Format("The service needs a crew of {0}; {1} has {2}.", maxCrew, this.GroupName, this.Contacts.Count), ref message);
            }

            return result;
        }

        private static ConstraintCheck Worst(ConstraintCheck current, ConstraintCheck broken, string line, ref string message)
        {
            message += line + Environment.NewLine;
            return broken > current ? broken : current;
        }
    }
}
