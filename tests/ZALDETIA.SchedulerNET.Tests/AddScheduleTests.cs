/*
 * Tests the schedule set-up dialog and the related-schedule picker against ScheduleData, a data
 * layer whose overrides return workstations the test supplies and record each save as a line of
 * text. The first test loads an existing schedule and checks which workstations are ticked. It
 * then presses OK with a blank name and again with a real one, comparing the recorded writes and
 * the dialog result each time. The second test hosts the picker on a bare form and expects its
 * validation to warn about, and refuse, a ticked schedule marked as in use.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using TormeVex.Scheduling;
using ZALDETIA.SchedulerNET.ToUser;
using ZALDETIA.User;
using ZALDETIA.View;
using Xunit;

namespace ZALDETIA.SchedulerNET.Tests
{
    public class AddScheduleTests
    {
        /// <summary>Stands in for the scheduler database's schedule set-up calls: answers with the workstations and machines a test gives and keeps what the dialog saves.</summary>
        private class ScheduleData : BaseDataAccess
        {
            /// <summary>
            /// Each entry is one save call written as text, so a test can assert both which saves
            /// happened and in what order.
            /// </summary>
            public List<string> Writes = new List<string>();
            public List<Workstation> Workstations = new List<Workstation>();

            public override List<IView> GetAllViews() { return new List<IView>(); }
            public override ItemsToUserList GetAllUsersByItemID(List<int> ItemIDs, ItemType Type) { return new ItemsToUserList(); }
            public override List<Workstation> GetAllWorkstations() { return Workstations; }
            /// <summary>
            /// Only workstations whose MasterScheduleID equals the requested ID come back, which is
            /// how Saw (3) belongs to schedule 3 while Glazing, which sets no schedule ID, does
            /// not.
            /// </summary>
            public override List<Workstation> GetAllWorkstationsForSchedule(int ScheduleID) { return Workstations.Where(w => w.MasterScheduleID == ScheduleID).ToList(); }
            public HashSet<int> InUse = new HashSet<int>();
            /// <summary>
            /// The ScheduleID argument is ignored, so any ID placed in InUse counts as in use for
            /// every schedule.
            /// </summary>
            public override bool WorkStationInUse(int WorkStationID, int ScheduleID) { return InUse.Contains(WorkStationID); }
            public override void SaveMasterSchedule(MasterSchedule Schedule, ItemsToUserList Users) { Writes.Add("schedule " + Schedule.ScheduleID + " " + Schedule.Name + " " + Schedule.LeadTime); }
            public override void DeleteWorkCenterEntries(int ScheduleID) { Writes.Add("clear workstations " + ScheduleID); }
            public override void AddMasterScheduleWorkCenter(int ScheduleID, List<Workstation> Workstations) { Writes.Add("workstations " + ScheduleID + ": " + string.Join(",", Workstations.Select(w => w.Name))); }
        }

        private static T Find<T>(Control parent, string name) where T : Control
        {
            // Searches all nested controls and takes the first match; indexing the empty result
            // throws if no control has that name.
            return (T)parent.Controls.Find(name, true)[0];
        }

        [Fact]
        public void AScheduleIsSavedWithItsGeneralFieldsAndTheWorkstationsTickedAndRefusedWithoutAName()
        {
            RecordingDataAccess config = RecordingDataAccess.Configured("");
            ScheduleData data = new ScheduleData();
            clsUser user = new clsUser { UserName = "planner", UserID = Guid.NewGuid() };
            data.Initialize("", "", "", Guid.Empty, config.SchedulerConfiguration, user, "");
            data.Workstations.Add(new Workstation { ID = 11, Name = "Saw", MasterScheduleID = 3 });
            data.Workstations.Add(new Workstation { ID = 12, Name = "Glazing" });
            MasterSchedule schedule = new MasterSchedule { ScheduleID = 3, Name = "Glass", LeadTime = 2 };
            schedule.LinkToReportLists.Add(new LinkToReport());

            using (AddSchedule form = new AddSchedule(null, config.SchedulerConfiguration, data, schedule, user))
            {
                form.Show();
                Assert.Equal("Glass", Find<TextBox>(form, "txtName").Text);
                TabControl tabs = Find<TabControl>(form, "tcMain");
                tabs.SelectedTab = tabs.TabPages["tpWorkstations"];
                // Cell 0 of each row is the tick box, and the rows are expected in the order
                // GetAllWorkstations returns them: Saw, then Glazing.
                DataGridView workstations = Find<DataGridView>(form, "dgvWorkstations");
                // The schedule's own workstation comes ticked.
                Assert.Equal(new object[] { true, false }, workstations.Rows.Cast<DataGridViewRow>().Select(r => (object)Convert.ToBoolean(r.Cells[0].Value)));
                // Ticking Glazing here is why the final save lists both workstations.
                workstations.Rows[1].Cells[0].Value = true;

                // With a blank name, OK must save nothing and must leave DialogResult at None, so
                // the form stays open.
                Find<TextBox>(form, "txtName").Text = "";
                Find<Button>(form, "butOK").PerformClick();
                Assert.Empty(data.Writes);
                Assert.Equal(DialogResult.None, form.DialogResult);

                Find<TextBox>(form, "txtName").Text = "Glass line";
                Find<Button>(form, "butOK").PerformClick();
                // The expected order is the schedule itself, then clearing its old workstation
                // entries, then adding every ticked workstation, Saw and Glazing.
                Assert.Equal(new[] { "schedule 3 Glass line 2", "clear workstations 3", "workstations 3: Saw,Glazing" }, data.Writes);
                Assert.Equal(DialogResult.OK, form.DialogResult);
                // The Link to Report tab was never opened, so the schedule keeps its link.
                Assert.Single(schedule.LinkToReportLists);
            }
        }

        [Fact]
        public void ATickedRelatedScheduleInUseOnAnotherMasterScheduleIsRefusedWithAWarning()
        {
            RecordingDataAccess config = RecordingDataAccess.Configured("");
            ScheduleData data = new ScheduleData();
            data.Initialize("", "", "", Guid.Empty, config.SchedulerConfiguration, null, "");
            // Only Frames carries MasterScheduleID 4, the one ID in InUse, so Frames is the
            // schedule the warning must name.
            data.InUse.Add(4);
            Schedule frames = new Schedule { MasterScheduleID = 4, Name = "Frames" };

            using (Form form = new Form())
            {
                ScheduleToScheduleControl schedules = new ScheduleToScheduleControl { DataAccess = data, ScheduleID = 3 };
                form.Controls.Add(schedules);
                form.Show();
                // Frames is in both lists, while Glass (5, not in use) is only in the first.
                schedules.Initialize(new List<Schedule> { new Schedule { MasterScheduleID = 5, Name = "Glass" }, frames }, new List<Schedule> { frames });

                // valid starts as true, so the false assertion can pass only if ValidInput itself
                // returned false.
                bool valid = true;
                // The text that MessageBoxCloser.Run returns is compared with the expected
                // warning.
                Assert.Equal("WorkStation Frames is already in use on a master schedule", MessageBoxCloser.Run(() => valid = schedules.ValidInput));
                Assert.False(valid);
            }
        }
    }
}
