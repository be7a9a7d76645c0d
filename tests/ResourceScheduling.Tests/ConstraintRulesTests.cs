/*
 * Checks the pass, warning and fail outcomes of ResourceGroup.CheckConstraints and
 * AppointmentHelper.CheckConstraints, and the lines they add to a message passed by ref. Each test
 * builds a group or a contact list in memory and probes it with starts and durations just inside
 * and just outside each limit. The Check helper turns a start and a length in minutes into the
 * start and end pair the group method takes.
 */
using System;
using System.Collections.Generic;
using ResourceSchedulingClassLibrary;
using Xunit;

namespace ResourceScheduling.Tests
{
    /// <summary>The rules that Accept checks an appointment against.</summary>
    public class ConstraintRulesTests
    {
        /// <summary>
        /// Two days ahead at 9:00, so an appointment here is never in the past and falls inside the
        /// 8:00 to 17:00 hours the second test sets.
        /// </summary>
        private static readonly DateTime Start = DateTime.Today.AddDays(2).AddHours(9);

        /// <summary>
        /// The message is reset on each call, so a test sees only that call's text; skill, crew and
        /// both override flags default to 0 and false.
        /// </summary>
        private static ConstraintCheck Check(ResourceGroup group, DateTime start, int minutes, out string message, int maxSkill = 0, int maxCrew = 0, bool canBackDate = false, bool canExceedMax = false)
        {
            message = "";
            // The text is built through ref, and every expected message ends in a newline, one
            // line per problem.
            return group.CheckConstraints(start, start.AddMinutes(minutes), maxSkill, maxCrew, canBackDate, canExceedMax, ref message);
        }

        [Fact]
        public void GroupLimitsFailAnAppointment()
        {
            string message;
            ResourceGroup group = new ResourceGroup { MinApptDuration = 30, MaxApptDuration = 240 };
            // 30 minutes equals MinApptDuration, so it passes; 29 is one below the minimum and 241
            // one above the 240 maximum, so both fail.
            Assert.Equal(ConstraintCheck.Passed, Check(group, Start, 30, out message));
            Assert.Equal("", message);
            Assert.Equal(ConstraintCheck.Failed, Check(group, Start, 29, out message));
            Assert.Equal(ConstraintCheck.Failed, Check(group, Start, 241, out message));
            Assert.Equal("Appointments may last at most 240 minutes." + Environment.NewLine, message);
            // With canExceedMax the same 241-minute length becomes a warning rather than a
            // failure.
            Assert.Equal(ConstraintCheck.Warning, Check(group, Start, 241, out message, canExceedMax: true));
            // A start an hour before now fails unless canBackDate is set.
            Assert.Equal(ConstraintCheck.Failed, Check(group, DateTime.Now.AddHours(-1), 60, out message));
            Assert.Equal(ConstraintCheck.Passed, Check(group, DateTime.Now.AddHours(-1), 60, out message, canBackDate: true));
        }

        [Fact]
        public void GroupAvailabilityHoursSkillAndCrewWarn()
        {
            string message;
            // The hours give a 9-hour day from 8:00 to 17:00, and the one contact added next makes
            // a crew of 1.
            ResourceGroup group = new ResourceGroup { GroupName = "Crew 1", OperationHoursStart = DateTime.Today.AddHours(8), OperationHoursEnd = DateTime.Today.AddHours(17), SkillLevel = 2 };
            group.Contacts.Add(new ContactObject());
            // 9:00 plus 480 minutes ends at exactly 17:00, and skill 2 and crew 1 match the group,
            // so nothing is raised.
            Assert.Equal(ConstraintCheck.Passed, Check(group, Start, 480, out message, maxSkill: 2, maxCrew: 1));
            // Starting at 7:00 is before the 8:00 opening; 481 minutes ends at 17:01, past
            // closing; both only warn.
            Assert.Equal(ConstraintCheck.Warning, Check(group, Start.AddHours(-2), 60, out message));
            Assert.Equal(ConstraintCheck.Warning, Check(group, Start, 481, out message));

            group.UnavailableDates = new List<DateTime> { Start.Date };
            // An unavailable day, skill 3 against 2 and crew 2 against 1 each add a warning line,
            // and together they still give Warning rather than Failed.
            Assert.Equal(ConstraintCheck.Warning, Check(group, Start, 60, out message, maxSkill: 3, maxCrew: 2));
            // The final empty element comes from the newline that ends the last line.
            Assert.Equal(new[] { "Crew 1 is unavailable on " + Start.ToShortDateString() + ".", "The service needs skill level 3; Crew 1 has 2.", "The service needs a crew of 2; Crew 1 has 1.", "" },
                         message.Split(new[] { Environment.NewLine }, StringSplitOptions.None));
        }

        [Fact]
        public void AnAwayContactFailsABookingAndWarnsOtherwise()
        {
            List<ContactObject> contacts = new List<ContactObject>
            {
                new ContactObject { Name = "Ann" },
                new ContactObject { Name = "Bob", UnavailableDates = new List<DateTime> { Start.Date.AddDays(1) } }
            };
            // The message is never reset between these calls; the exact check after the first away
            // call holds only Bob's line, so the passing call at Start added nothing.
            string message = "";
            Assert.Equal(ConstraintCheck.Passed, AppointmentHelper.CheckConstraints(contacts, Start, false, true, ref message));

            DateTime away = Start.AddDays(1);
            // Bob is away on this day. With the third argument false and the fourth true the
            // result is Failed; with the fourth false it is only a Warning; with the third true it
            // is Passed.
            Assert.Equal(ConstraintCheck.Failed, AppointmentHelper.CheckConstraints(contacts, away, false, true, ref message));
            Assert.Equal("Bob is unavailable on " + away.ToShortDateString() + "." + Environment.NewLine, message);
            Assert.Equal(ConstraintCheck.Warning, AppointmentHelper.CheckConstraints(contacts, away, false, false, ref message));
            Assert.Equal(ConstraintCheck.Passed, AppointmentHelper.CheckConstraints(contacts, away, true, true, ref message));
        }
    }
}
