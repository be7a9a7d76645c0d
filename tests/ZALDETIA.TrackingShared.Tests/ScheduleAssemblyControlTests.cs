using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using TormeVex.Scheduling;
using Xunit;

namespace ZALDETIA.TrackingShared.Tests
{
    /// <summary>ZALDETIA.TrackingShared's list of a master schedule's assemblies, shown from the schedule handed in.</summary>
    public class ScheduleAssemblyControlTests
    {
        /// <summary>The scans of a sequence on a schedule, in place of the tracking database.</summary>
        private class TrackingData : TrackingDataAccess
        {
            public string Asked;

            public TrackingData() : base("", 0, 0, 30, null, false)
            {
            }

            /// <summary>No scans kept with the schedule's sequences when the list is shown.</summary>
            public override List<TrackingHistory> GetAssemblySequenceScheduleHistory(int AssemblySequenceID, int MasterScheduleID)
            {
                return new List<TrackingHistory>();
            }

            public override List<TrackingHistory> GetAssemblyToMasterScheduleHistory(int AssemblySequenceID, int MasterScheduleID)
            {
                Asked = AssemblySequenceID + "/" + MasterScheduleID;
                return new List<TrackingHistory> { new TrackingHistory { Status = AssemblyStatus.InProduction, UserName = "sam", Location = "Bay 2" } };
            }
        }

        private static AssemblySequenceSchedule Sequence(MasterSchedule Schedule, int ID, string Name, bool Rush)
        {
            return new AssemblySequenceSchedule { Schedule = Schedule, Status = AssemblyStatus.InProduction, UserName = "sam",
                AssemblySequence = new AssemblySequence { AssemblySequenceID = ID, SequenceNumber = 1000 + ID, Rush = Rush, Assembly = new TormeVex.Scheduling.Assembly { AssemblyName = Name } } };
        }

        private static void Run(ScheduleAssemblyControl Control, string Handler)
        {
            typeof(ScheduleAssemblyControl).GetMethod(Handler, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(Control, new object[] { null, EventArgs.Empty });
        }

        /// <summary>
        /// The schedule's sequences are listed under its name, the rush column shown since one is a rush; the history
        /// button shows the chosen sequence's scans on that schedule, read then since none came with the list.
        /// </summary>
        [Fact]
        public void AScheduleListsItsSequencesAndTheChosenOnesHistory()
        {
            TrackingData data = new TrackingData();
            MasterSchedule saws = new MasterSchedule { MasterScheduleID = 3, MasterScheduleName = "Saws" };
            saws.AssemblySequences.Add(Sequence(saws, 41, "Frame", false));
            saws.AssemblySequences.Add(Sequence(saws, 42, "Sash", true));
            using (ScheduleAssemblyControl control = new ScheduleAssemblyControl())
            {
                control.Initialize(true, DisplayOptions.Main, Color.Beige, false, data, false);
                control.DisplaySchedule(saws);
                DataGridView grid = (DataGridView)control.Controls.Find("dgvAssm", true)[0];

                Assert.Equal("Saws", control.Controls.Find("gbxSchedule", true)[0].Text);
                Assert.Equal(new[] { "Frame 1041", "Sash 1042" }, grid.Rows.Cast<DataGridViewRow>().Select(r => r.Cells["chAssmName"].Value + " " + r.Cells["chSeqNum"].Value));
                Assert.True(grid.Columns["chRushRework"].Visible);

                grid.ClearSelection();
                grid.Rows[1].Selected = true;
                Run(control, "toolStripButtonHistory_Click");

                ListView history = (ListView)control.Controls.Find("lvHistory", true)[0];
                Assert.Equal("42/3", data.Asked);
                Assert.Equal(new[] { "InProduction sam Bay 2" }, history.Items.Cast<ListViewItem>().Select(i => i.SubItems[1].Text + " " + i.SubItems[2].Text + " " + i.SubItems[3].Text));
            }
        }

        /// <summary>Asking for a sequence's details with none chosen says to choose one and drills nowhere.</summary>
        [Fact]
        public void DetailsWithNoSequenceChosenAskForOne()
        {
            MasterSchedule saws = new MasterSchedule { MasterScheduleID = 3, MasterScheduleName = "Saws" };
            saws.AssemblySequences.Add(Sequence(saws, 41, "Frame", false));
            using (ScheduleAssemblyControl control = new ScheduleAssemblyControl())
            {
                bool drilled = false;
                control.DrillDown += (display, id) => drilled = true;
                control.Initialize(true, DisplayOptions.Main, Color.Beige, false, new TrackingData(), false);
                control.DisplaySchedule(saws);
                ((DataGridView)control.Controls.Find("dgvAssm", true)[0]).ClearSelection();
                string said = MessageBoxCloser.Run(() => Run(control, "toolStripButtonDetails_Click"));

                Assert.Equal("--Select an Assembly--", said);
                Assert.False(drilled);
            }
        }
    }
}
