/*
 * Tests drive the appointment form as the scheduler does. Open calls Initialize with two
 * schedulable contacts, one group contact, a one-hour slot tomorrow, a resource group, the user
 * and the rights flags, then shows the form. Each test sets controls and clicks Accept while
 * MessageBoxCloser answers whatever dialog appears. The fake scheduling data serves charge and
 * held-item tables and records the calls the form makes, which the tests compare with what should
 * be read or saved. The tests cover Accept's checks, the quote tab, held items, cancelling and the
 * read-only states of closed or past appointments.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using MindFusion.Scheduling;
using ResourceSchedulingClassLibrary;
using TenTec.Windows.iGridLib;
using TormeVex;
using TormeVex.Quotation;
using Xunit;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.User;

namespace ResourceScheduling.Tests
{
    /// <summary>The appointment form as the scheduler opens it: Initialize, then the user's clicks.</summary>
    public class AppointmentFormTests : IDisposable
    {
        /// <summary>
        /// Computed once for the whole run; appointments tomorrow lie in the future and stay
        /// editable, unlike the past one in the read-only test.
        /// </summary>
        private static readonly DateTime Tomorrow = DateTime.Today.AddDays(1);
        /// <summary>
        /// Tests read data.Calls as the list of calls the form made, each an array whose first item
        /// names the call.
        /// </summary>
        private readonly FakeSchedulingData data = new FakeSchedulingData();
        private readonly clsUser user = new clsUser { UserID = Guid.NewGuid(), UserName = "ann", UserContext = UserContexts.Dealer };
        /// <summary>
        /// ann is also passed as the group's contact, so a new appointment starts with ann ticked;
        /// bob (Id B) is the contact booked appointments carry.
        /// </summary>
        private readonly ContactObject ann = new ContactObject { Id = "A", Name = "Ann" };
        private readonly ContactObject bob = new ContactObject { Id = "B", Name = "Bob" };
        private readonly Guid line1 = Guid.NewGuid(), line2 = Guid.NewGuid();
        /// <summary>
        /// Holds the most recently opened form; Dispose releases only that one, so a test that
        /// opens several disposes the earlier ones itself.
        /// </summary>
        private AppointmentForm form;

        public void Dispose()
        {
            form.Dispose();
        }

        private AppointmentForm Open(AppointmentObject appt, ResourceSchedulingConfiguration config, bool canCancel = false, ResourceGroup group = null,
                                     OnlyUsers points = null, ZALDETIA.IDataAccess.IDataAccess quotes = null, bool canExceedMax = false)
        {
            // The group contact list is ann alone, and the slot runs from 10:00 to 11:00 tomorrow;
            // the duration checks measure against these times.
            form = new AppointmentForm();
            form.Initialize(data, config, appt, new List<ContactObject> { ann, bob }, new List<ContactObject> { ann }, Tomorrow.AddHours(10), Tomorrow.AddHours(11),
                            group ?? new ResourceGroup(), user, false, canCancel, canExceedMax, quotes, null, points ?? new OnlyUsers());
            // Showing the form matters for the Visible checks, since a control reports Visible as
            // false while its form is not shown.
            form.Show();
            return form;
        }

        private T Get<T>(string name)
        {
            return Ui.Get<T>(form, name);
        }

        private List<string> Accept(Func<Form, DialogResult> answer = null)
        {
            // Clicks Accept while each dialog it opens is answered by the function, OK by default.
            // The tests compare the returned list with message texts and, for the cancel dialog,
            // with its caption.
            return MessageBoxCloser.Answer(() => Get<Button>("btnAccept").PerformClick(), answer ?? (f => DialogResult.OK));
        }

        private AppointmentObject Booked(DateTime start, QuoteInformation quote = null)
        {
            // A booked appointment lasting 90 minutes, with bob's Id as its contact; Id 17 is what
            // the held-items test expects as this appointment's link.
            AppointmentObject appt = new AppointmentObject { Id = "17", Subject = "Install", Details = "Windows", StartTime = start, EndTime = start.AddMinutes(90), Status = AppointmentStatus.Booked };
            appt.Contacts.Add(new Contact { Id = "B" });
            // Only a quote appointment gets service information.
            if (quote != null)
            {
                appt.Service = new ServiceInformation { Quote = quote };
            }
            return appt;
        }

        private QuoteInformation Quote()
        {
            QuoteInformation quote = new QuoteInformation { QuoteID = Guid.NewGuid(), QuoteNumber = "Q-1", QuoteStatus = QuoteStatus.Revision, ClientName = "Lake Co",
                ShipName = "Ann Lake", ShipAddress1 = "1 Main St", ShipCity = "Springfield", ShipState = "IL", ShipZip = "62701", ShipPhone = "555-0100" };
            // Two lines with quantities 1 and 2; the charge and held-item tests refer to them by
            // ID.
            quote.LineItems.Add(new LineItemInformation { LineItemID = line1, LineItemNumber = "1", Description = "Bay window", Quantity = 1, ProductCode = "BW" });
            quote.LineItems.Add(new LineItemInformation { LineItemID = line2, LineItemNumber = "2", Description = "Door", Quantity = 2, ProductCode = "DR" });
            return quote;
        }

        [Fact]
        public void NewAppointmentIsBuiltFromTheFields()
        {
            Open(null, new ResourceSchedulingConfiguration());
            Assert.Equal(new[] { "tpAppointmentInfo", "tpUsers" }, Get<TabControl>("tabAppointment").TabPages.Cast<TabPage>().Select(p => p.Name));
            // Without a quote there is no third tab and no attachments button.
            Assert.False(Get<Button>("btnAttachments").Visible);
            // With the cancel right off, Cancelled is not offered.
            Assert.DoesNotContain(AppointmentStatus.Cancelled, Get<ComboBox>("cboStatus").Items.Cast<AppointmentStatus>());
            Get<TextBox>("txtSubject").Text = "Measure";
            Get<TextBox>("txtDetails").Text = "Kitchen";
            // The seconds set here are dropped: the saved start is 10:00.
            Get<DateTimePicker>("dtpStartTime").Value = Tomorrow.AddHours(10).AddSeconds(30);

            Assert.Empty(Accept());

            Assert.Equal(DialogResult.OK, form.DialogResult);
            AppointmentObject appt = form.Appointment;
            Assert.Equal(new object[] { "0", "Measure", "Kitchen", Tomorrow.AddHours(10), Tomorrow.AddHours(11), AppointmentStatus.Tentative, user.UserID },
                         new object[] { appt.Id, appt.Subject, appt.Details, appt.StartTime, appt.EndTime, appt.Status, appt.CreatedByUserID });
            Assert.Same(ann, appt.Contacts.Single());
            // Accepting a new appointment makes no data call; the form only builds the
            // appointment.
            Assert.Empty(data.Calls);
        }

        [Fact]
        public void TheGroupsContactsReadOnTheirOwnAreTickedAmongTheSchedulableUsers()
        {
            form = new AppointmentForm();
            // The group contact is a new object with bob's Id, so ticking matches contacts by Id
            // rather than by reference; the form is not shown here.
            form.Initialize(data, new ResourceSchedulingConfiguration(), null, new List<ContactObject> { ann, bob }, new List<ContactObject> { new ContactObject { Id = "B", Name = "Bob" } },
                            Tomorrow.AddHours(10), Tomorrow.AddHours(11), new ResourceGroup(), user, false, false, false, null, null, new OnlyUsers());

            Assert.Equal(new object[] { false, true }, Get<DataGridView>("dgvContacts").Rows.Cast<DataGridViewRow>().Select(r => r.Cells["chContactCheck"].Value));
        }

        [Fact]
        public void AcceptStopsAtTheFirstMissingField()
        {
            Open(null, new ResourceSchedulingConfiguration());
            TextBox subject = Get<TextBox>("txtSubject"), details = Get<TextBox>("txtDetails");
            DataGridView contacts = Get<DataGridView>("dgvContacts");

            // Each click reports one problem only, in the order subject, details, contact, end
            // time.
            Assert.Equal(new[] { "Please fill in a subject for this appointment." }, Accept());
            subject.Text = "Measure";
            Assert.Equal(new[] { "Please fill in details for this appointment." }, Accept());
            details.Text = "Kitchen";
            contacts.Rows[0].Cells["chContactCheck"].Value = false;
            // Unticking ann leaves no contact.
            Assert.Equal(new[] { "Please associate a contact with this appointment." }, Accept());
            contacts.Rows[1].Cells["chContactCheck"].Value = true;
            // An end equal to the 10:00 start is refused as well.
            Get<DateTimePicker>("dtpEndTime").Value = Tomorrow.AddHours(10);
            Assert.Equal(new[] { "The end time has to be after the start time." }, Accept());

            Assert.Equal(DialogResult.None, form.DialogResult);
            // Nothing is copied into the appointment while a check fails.
            Assert.Null(form.Appointment.Subject);
        }

        [Fact]
        public void AnAppointmentMayEndNextDayAtAnEarlierHour()
        {
            Open(null, new ResourceSchedulingConfiguration());
            Get<TextBox>("txtSubject").Text = "Measure";
            Get<TextBox>("txtDetails").Text = "Kitchen";
            Get<DateTimePicker>("dtpEndDate").Value = Tomorrow.AddDays(1);
            // The end time alone is earlier than the start, but the end date is a day later, so
            // the end is checked and saved as date and time together.
            Get<DateTimePicker>("dtpEndTime").Value = Tomorrow.AddHours(9);

            Assert.Empty(Accept());
            Assert.Equal(Tomorrow.AddDays(1).AddHours(9), form.Appointment.EndTime);
        }

        [Fact]
        public void ConstraintChecksFailOrAskBeforeSaving()
        {
            Open(null, new ResourceSchedulingConfiguration(), group: new ResourceGroup { GroupName = "Crew 1", MinApptDuration = 120 });
            Get<TextBox>("txtSubject").Text = "Measure";
            Get<TextBox>("txtDetails").Text = "Kitchen";
            // The default hour is shorter than the 120-minute minimum; this is a plain error with
            // no question, and the form stays open.
            Assert.Equal(new[] { "Appointments must last at least 120 minutes." + Environment.NewLine }, Accept());
            Assert.Equal(DialogResult.None, form.DialogResult);

            // A tentative appointment with a contact away that day asks; No keeps the form open.
            Get<DateTimePicker>("dtpEndTime").Value = Tomorrow.AddHours(12);
            // ann's unavailable date is the appointment's own day.
            ann.UnavailableDates = new List<DateTime> { Tomorrow };
            string warning = "Ann is unavailable on " + Tomorrow.ToShortDateString() + "." + Environment.NewLine + "Continue anyway?";
            Assert.Equal(new[] { warning }, Accept(f => DialogResult.No));
            Assert.Equal(DialogResult.None, form.DialogResult);
            // Yes saves, keeping the two-hour end, which meets the minimum exactly.
            Assert.Equal(new[] { warning }, Accept(f => DialogResult.Yes));
            Assert.Equal(DialogResult.OK, form.DialogResult);
            Assert.Equal(Tomorrow.AddHours(12), form.Appointment.EndTime);
        }

        [Fact]
        public void AUserWhoMayExceedTheMaximumLengthIsOnlyWarned()
        {
            // The default hour exceeds the 30-minute maximum; with canExceedMax the limit becomes
            // a question, and Yes saves.
            Open(null, new ResourceSchedulingConfiguration(), group: new ResourceGroup { MaxApptDuration = 30 }, canExceedMax: true);
            Get<TextBox>("txtSubject").Text = "Measure";
            Get<TextBox>("txtDetails").Text = "Kitchen";
            Assert.Equal(new[] { "Appointments may last at most 30 minutes." + Environment.NewLine + "Continue anyway?" }, Accept(f => DialogResult.Yes));
            Assert.Equal(DialogResult.OK, form.DialogResult);
        }

        [Fact]
        public void AQuoteAppointmentIsCheckedAgainstTheSkillAndCrewItsServiceNeeds()
        {
            AppointmentObject appt = Booked(Tomorrow.AddHours(9), Quote());
            appt.Service.MaxSkill = 3;
            appt.Service.MaxCrew = 2;
            ResourceGroup group = new ResourceGroup { GroupName = "Crew 1", SkillLevel = 2 };
            group.Contacts.Add(bob);
            Open(appt, new ResourceSchedulingConfiguration(), group: group);

            // Skill 2 against 3 and one member against a crew of 2: both problems are listed in a
            // single question.
            Assert.Equal(new[] { string.Join(Environment.NewLine, "The service needs skill level 3; Crew 1 has 2.", "The service needs a crew of 2; Crew 1 has 1.", "Continue anyway?") },
                         Accept(f => DialogResult.Yes));
            Assert.Equal(DialogResult.OK, form.DialogResult);
        }

        [Fact]
        public void QuoteAppointmentShowsTheQuoteAndTheUsersWhoMayServiceIt()
        {
            OnlyUsers points = new OnlyUsers { Allowed = new List<string> { "B" } };
            QuoteInformation quote = Quote();
            // Only Id B may service the quote, and the configuration turns on line-level
            // installation.
            Open(Booked(Tomorrow.AddHours(9), quote), Ui.Config("UseLineLevelInstallation=\"true\""), points: points);

            // The quantity label shows 2 for lines of quantity 1 and 2, so it is not their sum.
            Assert.Equal(new[] { "Q-1", "Revision", "2", "Lake Co" },
                         new[] { "lblQuoteNumValue", "lblQuoteStatusValue", "lblQuantityValue", "lblClientValue" }.Select(n => Get<Label>(n).Text));
            // The ship-to block puts name, street, city line and phone on separate lines, with two
            // spaces before the zip.
            Assert.Equal(string.Join(Environment.NewLine, "Ann Lake", "1 Main St", "Springfield, IL  62701", "555-0100"), Get<Label>("lblShipNameValue").Text);
            Assert.Equal(new[] { "LineItemNumber", "Description", "Quantity", "ServiceType" },
                         Get<DataGridView>("dgvLineItems").Columns.Cast<DataGridViewColumn>().Where(c => c.Visible).OrderBy(c => c.DisplayIndex).Select(c => c.Name));
            // Opening a quote appointment reads the charges once, with the quote's ID and the
            // user's context.
            Assert.Equal(new object[] { "Charges", quote.QuoteID, UserContexts.Dealer }, data.Calls.Single());
            // Both schedulable contacts are asked about, for this quote.
            Assert.Equal(new[] { "A", "B" }, points.Asked.UserIdList);
            Assert.Equal(quote.QuoteID, points.Asked.QuoteID);
            // Only Bob may service the quote; he is ticked because the appointment names his Id.
            DataGridViewRow row = Get<DataGridView>("dgvContacts").Rows.Cast<DataGridViewRow>().Single();
            Assert.Equal(new object[] { bob, true }, new[] { row.Tag, row.Cells["chContactCheck"].Value });
            Assert.Equal(new[] { "tpAppointmentInfo", "tpUsers", "tpQuoteInfo" }, Get<TabControl>("tabAppointment").TabPages.Cast<TabPage>().Select(p => p.Name));
        }

        [Fact]
        public void InstallationChargesShowTheSelectedLineItemsOnly()
        {
            // line1 has two charge rows and line2 has one.
            data.Charges.Columns.Add("LineItemID", typeof(Guid));
            data.Charges.Columns.Add("Charge", typeof(decimal));
            data.Charges.Rows.Add(line1, 10m);
            data.Charges.Rows.Add(line2, 25m);
            data.Charges.Rows.Add(line1, 5m);
            Open(Booked(Tomorrow.AddHours(9), Quote()), Ui.Config("UseLineLevelInstallation=\"true\""));
            Get<TabControl>("tabAppointment").SelectedTab = Get<TabPage>("tpQuoteInfo");
            DataGridView lines = Get<DataGridView>("dgvLineItems");
            // Making the second grid row current selects line2.
            lines.CurrentCell = lines.Rows[1].Cells["Description"];

            List<decimal> shown = null;
            MessageBoxCloser.Answer(() => Get<ToolStripButton>("tsbtnInstallationCharges").PerformClick(), f =>
            {
                shown = ((DataGridView)f.Controls["dgvCharges"]).Rows.Cast<DataGridViewRow>().Select(r => (decimal)r.Cells["Charge"].Value).ToList();
                // Closed through its own button: under Xvfb, with no window manager, a window has no close box.
                ((Button)f.CancelButton).PerformClick();
                return DialogResult.Cancel;
            });

            // Only line2's charge of 25 is shown; neither of line1's rows appears.
            Assert.Equal(new[] { 25m }, shown);
        }

        [Fact]
        public void TickedHeldItemsAreLinkedToTheAppointmentAndSaved()
        {
            DataTable held = data.HeldItems;
            held.Columns.Add("LineItemHeldItemID", typeof(int));
            held.Columns.Add("LineNumber", typeof(string));
            held.Columns.Add("Name", typeof(string));
            held.Columns.Add("TiedToRetention", typeof(bool));
            held.Columns.Add("Status", typeof(int));
            held.Columns.Add("AppointmentID", typeof(int));
            // Row 1 is unlinked, row 2 is linked to this appointment (17) and row 3 to another
            // (99).
            held.Rows.Add(1, "1", "Screen", true, 0, DBNull.Value);
            held.Rows.Add(2, "2", "Grille", false, 1, 17);
            held.Rows.Add(3, "3", "Lock", false, 1, 99);
            Open(Booked(Tomorrow.AddHours(9), Quote()), Ui.Config("EnableRetentionAndHeldItems=\"true\""));
            Get<TabControl>("tabAppointment").SelectedTab = Get<TabPage>("tpHeldItems");
            iGrid grid = Get<iGrid>("igridHeldItems");
            // The iGrid's first child control is the DataGridView holding the cells, which the
            // edit below goes through.
            DataGridView cells = (DataGridView)grid.Controls[0];

            // A row is ticked when linked to this appointment; status 0 shows as None and 1 as
            // Scheduled, and only the row linked elsewhere is read-only.
            Assert.Equal(new object[] { false, true, false }, Enumerable.Range(0, 3).Select(i => grid.Rows[i].Cells["Selected"].Value));
            Assert.Equal(new object[] { "None", "Scheduled", "Scheduled" }, Enumerable.Range(0, 3).Select(i => grid.Rows[i].Cells["Status"].Value));
            Assert.Equal(new[] { false, false, true }, cells.Rows.Cast<DataGridViewRow>().Select(r => r.ReadOnly));

            // The user ticks the first item.
            cells.CurrentCell = cells.Rows[0].Cells["Selected"];
            // The edit is made as a user would: begin an edit, set the value, mark the cell dirty.
            cells.BeginEdit(false);
            cells.CurrentCell.Value = true;
            cells.NotifyCurrentCellDirty(true);

            // The tick reaches the held table at once, before Accept: the row takes this
            // appointment's Id and status 1.
            Assert.Equal(new object[] { 17, 1 }, new[] { held.Rows[0]["AppointmentID"], held.Rows[0]["Status"] });
            Assert.Equal("Scheduled", grid.Rows[0].Cells["Status"].Value);
            Assert.Empty(Accept());
            // Accept saves the same table object as its last data call.
            Assert.Same(held, data.Calls.Last()[1]);
            Assert.Equal("UpdateHeldItems", data.Calls.Last()[0]);
        }

        [Fact]
        public void CancellingRecordsWhoAndWhyAndSavesTheCancellation()
        {
            AppointmentObject appt = Booked(Tomorrow.AddHours(9));
            // canCancel lets Cancelled be chosen in the status list.
            Open(appt, new ResourceSchedulingConfiguration(), canCancel: true);
            Get<ComboBox>("cboStatus").SelectedItem = AppointmentStatus.Cancelled;

            List<string> seen = Accept(f =>
            {
                // The cancel dialog takes the notes and is closed through its OK button.
                f.Controls["txtNotes"].Text = "Client moved";
                ((Button)f.Controls["btnOK"]).PerformClick();
                return DialogResult.OK;
            });

            Assert.Equal(new[] { "Cancel Appointment" }, seen);
            Assert.Equal(DialogResult.OK, form.DialogResult);
            // The cancellation is saved by one Cancel call carrying the appointment and the user's
            // context as an int.
            Assert.Equal(new object[] { "Cancel", appt, (int)UserContexts.Dealer }, data.Calls.Single());
            CancellationInformation info = appt.CancellationInformation;
            // The appointment passed to Initialize is itself updated, with its status and a record
            // of the notes, the user's name and ID, and today's date.
            Assert.Equal(new object[] { AppointmentStatus.Cancelled, "Client moved", "ann", user.UserID, DateTime.Today },
                         new object[] { appt.Status, info.Notes, info.UserName, info.UserID, info.Date.Date });
        }

        [Fact]
        public void ClosedAppointmentsOpenReadOnly()
        {
            AppointmentObject cancelled = Booked(Tomorrow.AddHours(9));
            cancelled.Status = AppointmentStatus.Cancelled;
            cancelled.CancellationInformation = new CancellationInformation { Reason = "Weather", Notes = "Rain", UserName = "bob", Date = new DateTime(2026, 3, 1) };
            Open(cancelled, new ResourceSchedulingConfiguration());
            // A cancelled appointment shows its stored reason, notes, user and date.
            Assert.Equal(new[] { "Weather", "Rain", "bob", new DateTime(2026, 3, 1).ToShortDateString() },
                         new[] { Get<Label>("lblReasonValue").Text, Get<TextBox>("txtNotes").Text, Get<Label>("lblUserValue").Text, Get<Label>("lblDateValue").Text });
            Assert.Equal(AppointmentStatus.Cancelled, Get<ComboBox>("cboStatus").SelectedItem);
            // It opens read-only: subject disabled, no Accept button, and the cancel button reads
            // Close.
            Assert.Equal(new object[] { false, false, "Close" }, new object[] { Get<TextBox>("txtSubject").Enabled, Get<Button>("btnAccept").Visible, Get<Button>("btnCancel").Text });
            form.Dispose();

            AppointmentObject completed = Booked(Tomorrow.AddHours(9));
            completed.Status = AppointmentStatus.Completed;
            Open(completed, new ResourceSchedulingConfiguration());
            // A completed appointment also locks its status and contacts.
            Assert.Equal(new object[] { false, false, false }, new object[] { Get<ComboBox>("cboStatus").Enabled, Get<DataGridView>("dgvContacts").Enabled, Get<Button>("btnAccept").Visible });
            form.Dispose();

            // A past appointment may not be changed without the right to back-date.
            Open(Booked(DateTime.Today.AddDays(-1).AddHours(9)), new ResourceSchedulingConfiguration());
            // Here the button reads &Close, with an access key, unlike the plain Close of the
            // cancelled case.
            Assert.Equal(new object[] { false, false, "&Close" }, new object[] { Get<DateTimePicker>("dtpStartDate").Enabled, Get<Button>("btnAccept").Visible, Get<Button>("btnCancel").Text });
        }

        [Fact]
        public void AttachmentsOfTheQuoteAreListed()
        {
            // Quotes are found by quote number, which matches Q-1 from Quote().
            FakeQuotes quotes = new FakeQuotes();
            clsQuotation stored = new clsQuotation { QuoteNumber = "Q-1" };
            stored.QuoteAttachments.Add(new QuoteAttachmentBase { Name = "plan.pdf" });
            stored.QuoteAttachments.Add(new QuoteAttachmentBase { Name = "photo.jpg" });
            quotes.Quotes["Q-1"] = stored;
            Open(Booked(Tomorrow.AddHours(9), Quote()), new ResourceSchedulingConfiguration(), quotes: quotes);

            List<string> listed = null;
            MessageBoxCloser.Answer(() => Get<Button>("btnAttachments").PerformClick(), f =>
            {
                listed = ((ListBox)f.Controls["lstAttachments"]).Items.Cast<string>().ToList();
                return DialogResult.Cancel;
            });

            // The attachments are listed by name in their stored order.
            Assert.Equal(new[] { "plan.pdf", "photo.jpg" }, listed);
        }
    }
}
