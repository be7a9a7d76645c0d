/*
 * Covers the release to WIP in two places: the batch dialog and the release screen. The dialog is
 * set up with shifts, report lists, machines, a batch name, optional links and a configuration;
 * the screen also gets the assemblies. Helpers build the same reports and machines for both, plus
 * link groups whose pairs tie one item ID to another, so ticking one item can tick or untick
 * others. The dialog is only created, never shown, so its OK handler is reached through
 * reflection. The screen's lists are reached through their tab pages.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using TormeVex;
using TormeVex.Scheduling;
using TormeVex.Security;
using ZALDETIA.View;
using Xunit;

namespace ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised.Tests
{
    /// <summary>The release to WIP: the batch dialog (FormRelease) and the release screen (ReleaseToWIPControl), on what the schedules screen hands them.</summary>
    public class ReleaseTests
    {
        /// <summary>
        /// Wraps the given attribute text in a config element, so each test picks its own settings.
        /// The temporary folder is removed even when reading fails.
        /// </summary>
        private static SchedulerConfiguration Configuration(string settings)
        {
            string folder = Path.Combine(Path.GetTempPath(), "release-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            try
            {
                new Encryption().Encrypt("<scheduler><config " + settings + " /></scheduler>", Path.Combine(folder, "scheduler.config.enc"));
                return new SchedulerConfiguration(folder, "");
            }
            finally
            {
                Directory.Delete(folder, true);
            }
        }

        private static SchedulerActiveReport Report(int id, string name, bool releaseDefault)
        {
            // The ID is kept as text, and the link pairs refer to these numbers. ReleaseDefault
            // marks a report ticked when the dialog opens.
            return new SchedulerActiveReport { ID = id.ToString(), Name = name, PrinterName = "Shop", QuantityToPrint = 2, ReleaseDefault = releaseDefault };
        }

        private static List<MachineSchedule> Machines()
        {
            // Saw, ID 3, is the release default machine; Welder, ID 4, is not.
            return new List<MachineSchedule> { new MachineSchedule { MachineID = 3, MachineName = "Saw", ReleaseDefault = true }, new MachineSchedule { MachineID = 4, MachineName = "Welder" } };
        }

        /// <summary>Links of one type: each pair runs from its first ID to its second.</summary>
        private static LinkToReportListGroup Links(ScheduleLinkType type, params int[] fromTo)
        {
            LinkToReportListGroup group = new LinkToReportListGroup { ScheduleLinkType = type };
            // IDs are read two at a time: Links(Label, 5, 2) gives one link from 5 to 2. An odd
            // count indexes past the end and throws.
            for (int i = 0; i < fromTo.Length; i += 2)
                group.LinkToReportList.Add(new LinkToReport { FromItemID = fromTo[i], ToItemID = fromTo[i + 1] });
            return group;
        }

        private static T Find<T>(Control owner, string name) where T : Control
        {
            // Searches all nested controls and takes the first match; a missing name throws
            // IndexOutOfRangeException.
            return (T)owner.Controls.Find(name, true)[0];
        }

        private static string[] Checked(ListView list)
        {
            // Texts of the ticked rows in list order, including a Select All row where the list
            // has one.
            return list.Items.Cast<ListViewItem>().Where(i => i.Checked).Select(i => i.Text).ToArray();
        }

        private static FormRelease Dialog(List<LinkToReportListGroup> links)
        {
            NameIntList shifts = new NameIntList { new NameInt { ID = 1, Name = "Day" }, new NameInt { ID = 2, Name = "Night" } };
            FormRelease form = new FormRelease();
            // Paperwork is Traveler (a default) and Pick List, labels are Unit Label, and cut
            // lists are Cut List (a default). The configuration keeps existing start dates on the
            // batch.
            form.Initialize(ViewTypes.Assembly, shifts, new ArrayList { Report(1, "Traveler", true), Report(2, "Pick List", false) }, Machines(),
                new ArrayList { Report(5, "Unit Label", false) }, new ArrayList { Report(8, "Cut List", true) }, "Batch 12", links, Configuration("KeepExistingStartDatesOnBatch=\"True\""));
            // Creates the form and its children without showing them.
            form.CreateControl();
            return form;
        }

        private static void ClickOK(FormRelease form)
        {
            // Button.PerformClick does nothing on a control that can't be selected, and the dialog
            // is never shown. So the private click handler is invoked directly, with the form as
            // sender.
            typeof(FormRelease).GetMethod("btnOK_Click", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(form, new object[] { form, EventArgs.Empty });
        }

        [Fact]
        public void TheBatchDialogReleasesTheChosenShiftDateAndTheReportsAndMachinesTickedByDefault()
        {
            using (FormRelease form = Dialog(null))
            {
                // The text the KeepExistingStartDatesOnBatch setting gives.
                Assert.Equal("Assembly start dates will not be modified.", Find<Label>(form, "label6").Text);
                Assert.Equal("Batch 12", Find<Label>(form, "lblBatch").Text);
                DateTimePicker date = Find<DateTimePicker>(form, "dtpStartDate");
                // Setting the format and a value acts as the user picking a date. With the picker
                // untouched, OK is refused, as the last dialog test shows.
                date.Format = DateTimePickerFormat.Long;
                date.Value = new DateTime(2026, 3, 9);
                // Index 1 is Night.
                Find<ComboBox>(form, "cbxShift").SelectedIndex = 1;
                Find<TextBox>(form, "txtNotes").Text = "rush";

                ClickOK(form);

                Assert.Equal(DialogResult.OK, form.DialogResult);
                Assert.Equal(new DateTime(2026, 3, 9), form.StartDate);
                Assert.Equal("Night", form.Shift.Name);
                Assert.Equal("rush", form.Notes);
                // With nothing ticked by the user, only the release defaults are picked: Traveler,
                // Saw and Cut List. Unit Label is not a default, so no labels are released.
                Assert.Equal(new[] { "Traveler" }, form.SelectedPaperwork.Cast<IActiveReport>().Select(r => r.Name));
                Assert.Equal(new[] { "Saw" }, form.SelectedMachines.Select(m => m.MachineName));
                Assert.Empty(form.SelectedLabels);
                Assert.Equal(new[] { "Cut List" }, form.SelectedCutList.Cast<IActiveReport>().Select(r => r.Name));
                Assert.True(form.ReleasePaperwork);
                Assert.False(form.ReleaseLabels);
            }
        }

        [Fact]
        public void TickingAReportTogglesWhatIsLinkedToItAndSelectAllTicksItsWholeList()
        {
            // Unit Label (5) is linked to Pick List (2), and Pick List to Traveler (1).
            List<LinkToReportListGroup> links = new List<LinkToReportListGroup> { Links(ScheduleLinkType.Label, 5, 2), Links(ScheduleLinkType.Paperwork, 2, 1) };
            using (FormRelease form = Dialog(links))
            {
                ListView paperwork = Find<ListView>(form, "lvPaperworks");
                ListView labels = Find<ListView>(form, "lvLabels");

                // Row 0 of these lists is Select All, as the machines list shows, so row 2 is Pick
                // List.
                paperwork.Items[2].Checked = true;

                // The label linked to the pick list, and the traveler linked from it, take its new state.
                Assert.Equal(new[] { "Unit Label" }, Checked(labels));
                Assert.Equal(new[] { "Traveler", "Pick List" }, Checked(paperwork));

                // Unticking Pick List unticks both linked items again, including Traveler, which
                // started ticked as a default.
                paperwork.Items[2].Checked = false;

                Assert.Empty(Checked(labels));
                Assert.Empty(Checked(paperwork));

                ListView machines = Find<ListView>(form, "lvMachines");
                // Ticking Select All ticks every machine and stays ticked itself.
                machines.Items[0].Checked = true;
                Assert.Equal(new[] { "Select All", "Saw", "Welder" }, Checked(machines));
            }
        }

        [Fact]
        public void TickingAReportLeavesAnAlreadyTickedLinkedMachineAndLabelTicked()
        {
            // Saw (3) and Unit Label (5) are both linked to Pick List (2).
            List<LinkToReportListGroup> links = new List<LinkToReportListGroup> { Links(ScheduleLinkType.Machine, 3, 2), Links(ScheduleLinkType.Label, 5, 2) };
            using (FormRelease form = Dialog(links))
            {
                // Row 1 is Unit Label, ticked before the report. Saw is already ticked as a
                // default.
                Find<ListView>(form, "lvLabels").Items[1].Checked = true;

                Find<ListView>(form, "lvPaperworks").Items[2].Checked = true;

                // Both stay ticked: the linked items take Pick List's new, ticked state rather
                // than flipping.
                Assert.Equal(new[] { "Saw" }, Checked(Find<ListView>(form, "lvMachines")));
                Assert.Equal(new[] { "Unit Label" }, Checked(Find<ListView>(form, "lvLabels")));
            }
        }

        [Fact]
        public void TheBatchDialogRefusesOKUntilAStartDateIsPicked()
        {
            using (FormRelease form = Dialog(null))
            {
                // The date picker is left untouched.
                string said = MessageBoxCloser.Run(() => ClickOK(form));

                Assert.Equal("Please select a valid start date to continue.", said);
                Assert.NotEqual(DialogResult.OK, form.DialogResult);
                // A refused OK sets none of the selections.
                Assert.Null(form.SelectedPaperwork);
            }
        }

        private static ReleaseToWIPControl Screen(List<LinkToReportListGroup> links)
        {
            // One assembly in production and one not scheduled; the list shows the status by its
            // enum name.
            AssemblySequencesList assemblies = new AssemblySequencesList
            {
                new AssemblySequenceArray { WorkOrderNumber = "WO-100", SequenceNumber = 1, AssemblyStatus = AssemblyStatus.InProduction, AssemblySequenceID = 41 },
                new AssemblySequenceArray { WorkOrderNumber = "WO-101", SequenceNumber = 2, AssemblyStatus = AssemblyStatus.NotScheduled, AssemblySequenceID = 42 },
            };
            ReleaseToWIPControl control = new ReleaseToWIPControl();
            control.InitializeComponentForRelease(null, ViewTypes.Assembly, 7, assemblies,
                new ArrayList { Report(1, "Traveler", true), Report(2, "Pick List", false) }, Machines(), new ArrayList { Report(5, "Unit Label", false) },
                new ArrayList { new ActiveReport { ID = "9", Name = "Cut List", PrinterName = "Saw Printer" } }, Configuration(""), links, null);
            control.CreateControl();
            return control;
        }

        [Fact]
        public void TheReleaseScreenListsTheAssembliesAndReleasesEverythingTickedBySelectAll()
        {
            using (ReleaseToWIPControl control = Screen(null))
            {
                Assert.Equal(new[] { "WO-100|1|InProduction", "WO-101|2|NotScheduled" },
                    Find<ListView>(control, "listViewAssembly").Items.Cast<ListViewItem>().Select(i => string.Join("|", i.SubItems.Cast<ListViewItem.ListViewSubItem>().Select(s => s.Text))));
                // Unlike the dialog, the screen starts with nothing ticked, though Traveler and
                // Saw are release defaults.
                Assert.False(control.ReleasePaperwork());

                // Ticks every list at once.
                control.CheckAll(true);

                Assert.Equal(new[] { "Traveler", "Pick List" }, control.GetCheckedItemsPaperWorks().Cast<IActiveReport>().Select(r => r.Name));
                Assert.Equal(new[] { "Saw", "Welder" }, control.GetCheckedItemsMachines().Select(m => m.MachineName));
                Assert.Equal(new[] { "Unit Label" }, control.GetCheckedItemsLabels().Cast<IActiveReport>().Select(r => r.Name));
                Assert.Equal(new[] { "Cut List" }, control.GetCheckedItemsCutLists().Cast<IActiveReport>().Select(r => r.Name));
                Assert.True(control.ReleasePaperwork() && control.ReleaseMachines() && control.ReleaseLabels() && control.ReleaseCutLists());

                // Unticks every list again; the machines are checked as one example.
                control.CheckAll(false);

                Assert.Empty(control.GetCheckedItemsMachines());
                Assert.False(control.ReleaseMachines());
            }
        }

        [Fact]
        public void OnTheReleaseScreenTickingAMachineTicksTheMachinesAndPaperworkLinkedToIt()
        {
            // Saw (3) is linked to Welder (4), and Pick List (2) to Saw.
            List<LinkToReportListGroup> links = new List<LinkToReportListGroup> { Links(ScheduleLinkType.Machine, 3, 4), Links(ScheduleLinkType.Paperwork, 2, 3) };
            using (ReleaseToWIPControl control = Screen(links))
            {
                // The machine list is the first control on the tpMachine page.
                MachineRelease machines = (MachineRelease)Find<TabControl>(control, "tabRelease").TabPages["tpMachine"].Controls[0];

                // On this list, row 0 is Saw, with no Select All row before it.
                machines.ListDetail.Items[0].Checked = true;

                // Saw is the first ID of one link and the second of the other, and both are
                // followed: Welder and Pick List are ticked with it.
                Assert.Equal(new[] { "Saw", "Welder" }, control.GetCheckedItemsMachines().Select(m => m.MachineName));
                Assert.Equal(new[] { "Pick List" }, control.GetCheckedItemsPaperWorks().Cast<IActiveReport>().Select(r => r.Name));
            }
        }

        [Fact]
        public void OnTheReleaseScreenTickingAReportLeavesAnAlreadyTickedLinkedMachineTicked()
        {
            // Welder (4) is linked to Pick List (2).
            using (ReleaseToWIPControl control = Screen(new List<LinkToReportListGroup> { Links(ScheduleLinkType.Machine, 4, 2) }))
            {
                TabControl tabs = Find<TabControl>(control, "tabRelease");
                ((MachineRelease)tabs.TabPages["tpMachine"].Controls[0]).ListDetail.Items[1].Checked = true;

                ((PaperworkRelease)tabs.TabPages["tpPaperwork"].Controls[0]).ListDetail.Items[1].Checked = true;

                // Ticking the linked report leaves Welder ticked, and Saw stays unticked.
                Assert.Equal(new[] { "Welder" }, control.GetCheckedItemsMachines().Select(m => m.MachineName));
            }
        }
    }
}
