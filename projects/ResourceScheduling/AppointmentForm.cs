/*
 * Lets a user view or edit a single scheduling appointment in a dialog. After construction,
 * Initialize must be called before the form is shown: it fills the controls from an existing
 * appointment, or builds a new one with Id "0", removes the tabs that do not apply, and locks
 * fields on completed, cancelled or past-dated appointments. Accept runs CheckRequiredInfo, copies
 * the control values back into the object exposed by Appointment, and saves any held-item changes.
 * Held items live in a DataTable that DisplayHeldItems and the grid's edit handler both work on,
 * and m_bLoading keeps that handler from reacting while the grid is being rebuilt.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;

using MindFusion.Scheduling;

using ResourceSchedulingClassLibrary;

using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.IDataAccess;
using WeltaRia.ProgrammingPoints;

namespace ResourceScheduling
{
    public partial class AppointmentForm : Form
    {
        /// <summary>
        /// Opens the compiled help file at a fixed topic when help is requested on this form; set
        /// up in the constructor.
        /// </summary>
        private HelpProvider hpHelpProvider;
        //help file details
        private const string HELP_FILE_NAME = "BrabeRen.chm";
        private const string HELP_FILE_TOPIC = "BrabeRen/Intro_to_BrabeRen/Introduction_to_BrabeRen.htm";

        /// <summary>
        /// The appointment being edited. It is either the one passed to Initialize or a new object
        /// created there, and it is changed only when Accept succeeds.
        /// </summary>
        private AppointmentObject m_oAppointment;
        /// <summary>
        /// Checks the entered times against the group's limits in CheckRequiredInfo.
        /// </summary>
        private ResourceGroup m_oResourceGroup;
        /// <summary>
        /// When false, an appointment whose start is before now opens read-only; the value is also
        /// passed to the group constraint check.
        /// </summary>
        private bool m_CanBackDateAppointment;
        /// <summary>
        /// Used once in Initialize to narrow the contact list to the users returned for the
        /// appointment's quote.
        /// </summary>
        private AProgrammingPoints m_oProgrammingPoints;
        /// <summary>
        /// Passed to the group constraint check to allow an appointment longer than the usual
        /// maximum.
        /// </summary>
        private bool m_bCanApptExceedMaxTime;
        private ZALDETIA.User.clsUser m_oUser;
        private IResourceSchedulingDataAccess m_oDataAccess;
        private ResourceSchedulingConfiguration m_oConfig;
        /// <summary>
        /// Installation charges for every line item of the quote, loaded once in Initialize and
        /// filtered per line item when the toolbar button is pressed.
        /// </summary>
        private DataTable m_oInstallationCharges;
        /// <summary>
        /// Held items for the quote. It stays null unless the appointment has a quote and retention
        /// is enabled, and while null, Accept saves nothing for held items.
        /// </summary>
        private DataTable m_oHeldItems;
        /// <summary>
        /// While true, igridHeldItems_AfterCommitEdit ignores cell commits, so the checkbox values
        /// written by DisplayHeldItems are not treated as user edits.
        /// </summary>
        private Boolean m_bLoading;

        /// <summary>
        /// Used only by the attachments button, to load the full quote.
        /// </summary>
        private IDataAccess m_oIDataAccess;
        private ZALDETIA.ApplicationObject.clsApplicationObject m_oAppObject;

        public AppointmentForm()
        {
            InitializeComponent();

            // Help is tied to the form itself, so requesting help anywhere on it opens
            // HELP_FILE_NAME at HELP_FILE_TOPIC.
            hpHelpProvider = new HelpProvider();
            this.HelpButton = true;
            this.hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
            this.hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
            this.hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
            this.hpHelpProvider.SetShowHelp(this, true);

            // The Graphics object is only needed to read the screen DPI, so it is disposed right
            // after use.
            using (System.Drawing.Graphics graphics = this.CreateGraphics())
            {
                // Scales a 23-pixel header height designed at 96 DPI. At 120 DPI, 23*120/96 =
                // 28.75 rounds to 29; at 144 DPI, 34.5 rounds to even and gives 34.
                this.dgvContacts.ColumnHeadersHeight = Convert.ToInt32(23 * graphics.DpiY / 96);
            }
        }

        /// <summary>
        /// Must run before the form is shown. alAvailableContacts sets the rows of the contact
        /// grid, alSelectedContacts sets their initial checks, and the dates are used only when
        /// oAppt is null. canCancelAppointment controls whether Cancelled can be picked.
        /// </summary>
        public void Initialize(IResourceSchedulingDataAccess dataAccess, ResourceSchedulingConfiguration Config, AppointmentObject oAppt, List<ContactObject> alAvailableContacts,
                                List<ContactObject> alSelectedContacts, DateTime dtStartDate, DateTime dtEndDate, ResourceGroup oGroup, ZALDETIA.User.clsUser user, bool CanBackDateAppointment,
                                bool canCancelAppointment, Boolean canApptExceedMax, IDataAccess IDataAccess, ZALDETIA.ApplicationObject.clsApplicationObject AppObject,
                                AProgrammingPoints programmingPoints)
        {
            // Set while the controls are filled. DisplayHeldItems also sets and clears this flag
            // when it runs from here.
            this.m_bLoading = true;

            this.m_oConfig = Config;
            this.m_oProgrammingPoints = programmingPoints;

            bool bIsPastDate = false;

            this.m_oResourceGroup = oGroup;
            this.m_CanBackDateAppointment = CanBackDateAppointment;
            this.m_bCanApptExceedMaxTime = canApptExceedMax;

            this.m_oDataAccess = dataAccess;

            this.m_oUser = user;

            // The panel holding the installation-charges toolbar is hidden when the configuration
            // turns the feature off.
            if (!this.m_oConfig.ShowInstallationCharges)
            {
                this.pnlMiddle.Visible = false;
            }

            // Each row keeps its contact object in Tag. Later code reads the Id from Tag, and
            // Accept adds that object to the appointment.
            foreach (ContactObject oContact in alAvailableContacts)
            {
                int nRow = this.dgvContacts.Rows.Add();
                this.dgvContacts.Rows[nRow].Cells["chContactCheck"].Value = alSelectedContacts.Contains(oContact);
                this.dgvContacts.Rows[nRow].Cells["chContactName"].Value = oContact.Name;

                this.dgvContacts.Rows[nRow].Tag = oContact;
            }

            //undo colours when cell is selected
            this.dgvContacts.DefaultCellStyle.SelectionBackColor = this.dgvContacts.DefaultCellStyle.BackColor;
            this.dgvContacts.DefaultCellStyle.SelectionForeColor = this.dgvContacts.DefaultCellStyle.ForeColor;

            //color for alternating rows
            this.dgvContacts.AlternatingRowsDefaultCellStyle.BackColor = this.m_oConfig.AlternateRowColor;
            // Alternate rows also keep their configured colour when selected.
            this.dgvContacts.AlternatingRowsDefaultCellStyle.SelectionBackColor = this.m_oConfig.AlternateRowColor;
            this.dgvContacts.AlternatingRowsDefaultCellStyle.SelectionForeColor = this.dgvContacts.AlternatingRowsDefaultCellStyle.ForeColor;

            // The combo holds enum values, so its Text is the enum name that CheckRequiredInfo
            // parses back with Enum.Parse.
            foreach (AppointmentStatus enmState in Enum.GetValues(typeof(AppointmentStatus)))
            {
                this.cboStatus.Items.Add(enmState);
            }

            // Cancelled is removed for a new appointment, or when the user may not cancel and the
            // appointment is not already cancelled. An already-cancelled appointment keeps the
            // entry so that its status can still be shown.
            if (oAppt == null || (!canCancelAppointment && oAppt.Status != AppointmentStatus.Cancelled))
            {
                this.cboStatus.Items.Remove(AppointmentStatus.Cancelled);
            }

            // Default for a new appointment; an existing one overwrites it below.
            this.cboStatus.SelectedItem = AppointmentStatus.Tentative;

            if (oAppt != null)
            {
                this.m_oAppointment = oAppt;

                this.txtSubject.Text = m_oAppointment.Subject;
                this.txtDetails.Text = m_oAppointment.Details;

                this.dtpStartDate.Value = m_oAppointment.StartTime;
                this.dtpStartTime.Value = m_oAppointment.StartTime;
                this.dtpEndDate.Value = m_oAppointment.EndTime;
                this.dtpEndTime.Value = m_oAppointment.EndTime;

                // Only the start is compared with the current time. An appointment already under
                // way counts as past.
                if (m_oAppointment.StartTime.CompareTo(DateTime.Now) < 0)
                {
                    bIsPastDate = true;
                }

                this.cboStatus.SelectedItem = m_oAppointment.Status;

                // Contacts already on the appointment are checked by matching Id against each
                // row's Tag, stopping at the first match. This adds to the checks set from
                // alSelectedContacts.
                foreach (Contact oContact in m_oAppointment.Contacts)
                {
                    foreach (DataGridViewRow oRow in this.dgvContacts.Rows)
                    {
                        if (((Contact)oRow.Tag).Id == oContact.Id)
                        {
                            oRow.Cells["chContactCheck"].Value = true;
                            break;
                        }
                    }
                }

                // Completed appointments become read-only.
                if (m_oAppointment.Status == AppointmentStatus.Completed)
                {
                    DisableFields();
                }

                // Cancellation details exist only for cancelled appointments. These also become
                // read-only, and the cancellation tab is kept only in this case.
                if (m_oAppointment.CancellationInformation != null)
                {
                    DisableFields();

                    if (!string.IsNullOrEmpty(m_oAppointment.CancellationInformation.Reason))
                    {
                        lblReasonValue.Text = m_oAppointment.CancellationInformation.Reason;
                    }
                    else
                    {
                        lblReasonValue.Text = string.Empty;
                    }

                    if (!string.IsNullOrEmpty(m_oAppointment.CancellationInformation.Notes))
                    {
                        txtNotes.Text = m_oAppointment.CancellationInformation.Notes;
                    }

                    if (!string.IsNullOrEmpty(m_oAppointment.CancellationInformation.UserName))
                    {
                        lblUserValue.Text = m_oAppointment.CancellationInformation.UserName;
                    }
                    else
                    {
                        lblUserValue.Text = string.Empty;
                    }

                    // DateTime.MinValue is treated as "no cancellation date", and the label is
                    // left blank.
                    if (m_oAppointment.CancellationInformation.Date != DateTime.MinValue)
                    {
                        lblDateValue.Text = m_oAppointment.CancellationInformation.Date.ToShortDateString();
                    }
                    else
                    {
                        lblDateValue.Text = string.Empty;
                    }
                }
                else
                {
                    this.tabAppointment.TabPages.Remove(this.tpCancellationInfo);
                }

                // The quote tab is filled only when there is a service, a quote and a non-empty
                // QuoteID. Otherwise the quote and held-item tabs and the attachments button are
                // removed.
                if (m_oAppointment.Service != null && m_oAppointment.Service.Quote != null && m_oAppointment.Service.Quote.QuoteID != Guid.Empty)
                {
                    QuoteInformation oQuote = m_oAppointment.Service.Quote;

                    this.lblQuoteNumValue.Text = oQuote.QuoteNumber;
                    // The quote status number is shown by its enum name.
                    this.lblQuoteStatusValue.Text = Enum.GetName(typeof(TormeVex.Quotation.QuoteStatus), oQuote.QuoteStatus);

                    if (oQuote.LineItems != null && oQuote.LineItems.Count > 0)
                    {
                        // The quantity label shows the number of line items, not the sum of their
                        // quantities. For example, three lines show "3".
                        this.lblQuantityValue.Text = oQuote.LineItems.Count.ToString();
                    }
                    else
                    {
                        this.lblQuantityValue.Text = "";
                    }

                    this.lblClientValue.Text = oQuote.ClientName;

                    // The ship-to block is built line by line, skipping empty parts. A missing
                    // ship name hides the whole label.
                    if (!string.IsNullOrEmpty(oQuote.ShipName))
                    {
                        this.lblShipNameValue.Text = oQuote.ShipName;

                        if (!string.IsNullOrEmpty(oQuote.ShipAddress1))
                        {
                            this.lblShipNameValue.Text += Environment.NewLine + oQuote.ShipAddress1;
                        }

                        if (!string.IsNullOrEmpty(oQuote.ShipAddress2))
                        {
                            this.lblShipNameValue.Text += Environment.NewLine + oQuote.ShipAddress2;
                        }

                        if (!string.IsNullOrEmpty(oQuote.ShipAddress3))
                        {
                            this.lblShipNameValue.Text += Environment.NewLine + oQuote.ShipAddress3;
                        }

                        // The city line is added only when city, state and zip are all present, in
                        // the form "City, State  Zip" with two spaces before the zip.
                        if (!string.IsNullOrEmpty(oQuote.ShipCity) && !string.IsNullOrEmpty(oQuote.ShipState) && !string.IsNullOrEmpty(oQuote.ShipZip))
                        {
                            this.lblShipNameValue.Text += Environment.NewLine + oQuote.ShipCity + ", " + oQuote.ShipState + "  " + oQuote.ShipZip;
                        }

                        if (!string.IsNullOrEmpty(oQuote.ShipPhone))
                        {
                            this.lblShipNameValue.Text += Environment.NewLine + oQuote.ShipPhone;
                        }
                    }
                    else
                    {
                        this.lblShipNameValue.Visible = false;
                    }

                    // Binding generates one column per line-item property. Only the four named
                    // columns stay visible, and LineItemID stays hidden but can still be read by
                    // the installation-charges handler.
                    this.dgvLineItems.DataSource = oQuote.LineItems;
                    foreach (DataGridViewColumn column in this.dgvLineItems.Columns)
                    {
                        switch (column.Name)
                        {
                            case "Quantity":
                            case "LineItemNumber":
                            case "Description":
                            case "ServiceType":
                                column.Visible = true;
                                break;
                            default:
                                column.Visible = false;
                                break;
                        }
                    }
                    // Contains guards against a bound list that lacks the column, which would
                    // otherwise throw on the indexer.
                    if (this.dgvLineItems.Columns.Contains("LineItemNumber"))
                    {
                        this.dgvLineItems.Columns["LineItemNumber"].DisplayIndex = 0;
                    }
                    if (this.dgvLineItems.Columns.Contains("Description"))
                    {
                        this.dgvLineItems.Columns["Description"].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
                    }
                    //alternating rows color for line items
                    this.dgvLineItems.AlternatingRowsDefaultCellStyle.BackColor = this.m_oConfig.AlternateRowColor;

                    this.m_oInstallationCharges = this.m_oDataAccess.GetLineItemInstallationChargesForQuote(oQuote.QuoteID, this.m_oUser.UserContext);

                    // The IDs of all available contacts are sent, and the reply lists which of
                    // them may service this quote.
                    GetUsersToServiceQuoteParameters parameters = new GetUsersToServiceQuoteParameters(AppObject);

                    List<string> userIdList = new List<string>();
                    foreach (ContactObject user1 in alAvailableContacts)
                    {
                        userIdList.Add(user1.Id);
                    }

                    parameters.QuoteID = oQuote.QuoteID;
                    parameters.UserIdList = userIdList;

                    GetUsersToServiceQuoteResultsParameters results = this.m_oProgrammingPoints.GetUsersToServiceQuote(parameters);

                    List<string> serviceQuoteUserList = results.UserIdList;
                    // A null list leaves the contact grid unchanged. Otherwise every row whose
                    // contact Id is not in the list is removed, including rows that were checked.
                    if (serviceQuoteUserList != null)
                    {
                        // Rows are collected first and removed afterwards, because removing rows
                        // while enumerating Rows would change the collection during the loop.
                        List<DataGridViewRow> removeList = new List<DataGridViewRow>();

                        foreach (DataGridViewRow row in this.dgvContacts.Rows)
                        {
                            MindFusion.Scheduling.Contact contact = (MindFusion.Scheduling.Contact)row.Tag;

                            if (!serviceQuoteUserList.Contains(contact.Id))
                            {
                                removeList.Add(row);
                            }
                        }

                        foreach (DataGridViewRow row in removeList)
                        {
                            this.dgvContacts.Rows.Remove(row);
                        }
                    }

                    // Held items are loaded and shown only when retention is enabled; otherwise
                    // their tab is removed.
                    if (this.m_oConfig.RetentionEnabled)
                    {
                        this.m_oHeldItems = this.m_oDataAccess.GetSchedulableHeldItemsForQuote(oQuote.QuoteID);

                        this.DisplayHeldItems();
                    }
                    else
                    {
                        this.tabAppointment.TabPages.Remove(this.tpHeldItems);
                    }


                }
                else
                {
                    this.tabAppointment.TabPages.Remove(this.tpQuoteInfo);
                    this.tabAppointment.TabPages.Remove(this.tpHeldItems);

                    this.btnAttachments.Visible = false;
                }
            }
            else
            {
                // A new appointment gets Id "0", a creation time and a creator before the user
                // enters anything. The supplied start and end fill both the date and time pickers.
                this.m_oAppointment = new AppointmentObject();
                this.m_oAppointment.Id = "0";

                this.m_oAppointment.CreationDate = DateTime.Now;
                this.m_oAppointment.CreatedByUserID = this.m_oUser.UserID;

                this.dtpStartDate.Value = dtStartDate;
                this.dtpStartTime.Value = dtStartDate;
                this.dtpEndDate.Value = dtEndDate;
                this.dtpEndTime.Value = dtEndDate;

                if (dtStartDate.CompareTo(DateTime.Now) < 0)
                {
                    bIsPastDate = true;
                }

                this.tabAppointment.TabPages.Remove(this.tpQuoteInfo);
                this.tabAppointment.TabPages.Remove(this.tpCancellationInfo);
                this.tabAppointment.TabPages.Remove(this.tpHeldItems);

                this.btnAttachments.Visible = false;
            }

            // Past-dated appointments are locked unless back-dating is allowed. Accept is hidden,
            // and the cancel button becomes Close with an Alt+C mnemonic.
            if (!this.m_CanBackDateAppointment && bIsPastDate)
            {
                this.txtSubject.Enabled = false;
                this.txtDetails.Enabled = false;

                this.dtpStartDate.Enabled = false;
                this.dtpStartTime.Enabled = false;
                this.dtpEndDate.Enabled = false;
                this.dtpEndTime.Enabled = false;

                this.dgvContacts.Enabled = false;

                this.cboStatus.Enabled = false;

                this.btnAccept.Visible = false;
                this.btnCancel.Text = "&Close";
            }

            // A null argument leaves any earlier value in place.
            if (IDataAccess != null)
            {
                this.m_oIDataAccess = IDataAccess;
            }

            this.m_bLoading = false;

            this.m_oAppObject = AppObject;

        }

        /// <summary>
        /// Holds the edited values only after Accept succeeds. A caller should read it when
        /// ShowDialog returns OK.
        /// </summary>
        public AppointmentObject Appointment
        {
            get
            {
                return this.m_oAppointment;
            }
        }

        private void btnAccept_Click(object sender, EventArgs e)
        {
            // An appointment that was already cancelled when opened cannot be changed; Accept then
            // just closes with Cancel.
            if (m_oAppointment.Status != AppointmentStatus.Cancelled)
            {
                if (CheckRequiredInfo())
                {
                    m_oAppointment.Subject = this.txtSubject.Text;
                    m_oAppointment.Details = this.txtDetails.Text;
                    // The date comes from the date picker and the hour and minute from the time
                    // picker, with seconds dropped. For example, a time picker showing 14:37:52
                    // gives 14:37:00 on the chosen day.
                    m_oAppointment.StartTime = new DateTime(dtpStartDate.Value.Year, dtpStartDate.Value.Month, dtpStartDate.Value.Day, dtpStartTime.Value.Hour, dtpStartTime.Value.Minute, 0);
                    m_oAppointment.EndTime = new DateTime(dtpEndDate.Value.Year, dtpEndDate.Value.Month, dtpEndDate.Value.Day, dtpEndTime.Value.Hour, dtpEndTime.Value.Minute, 0);
                    m_oAppointment.Status = (AppointmentStatus)this.cboStatus.SelectedItem;

                    // The contact list is rebuilt from the checked rows and not merged with the
                    // old list.
                    m_oAppointment.Contacts.Clear();

                    foreach (DataGridViewRow oRow in this.dgvContacts.Rows)
                    {
                        // A cell value is unboxed only when it is not null.
                        if (oRow.Cells["chContactCheck"].Value != null && (bool)oRow.Cells["chContactCheck"].Value)
                        {
                            Contact oContact = (Contact)oRow.Tag;
                            m_oAppointment.Contacts.Add(oContact);
                        }
                    }

                    // Held-item changes made in the grid live only in the DataTable until this
                    // point. Cancelling the form does not reach this save.
                    if (this.m_oHeldItems != null)
                    {
                        this.m_oDataAccess.UpdateSchedulableHeldItemsForQuote(this.m_oHeldItems);
                    }

                    // A change to Cancelled opens the cancellation dialog, which gets the
                    // appointment, user and data access, after the new values are copied in.
                    if (m_oAppointment.Status == AppointmentStatus.Cancelled)
                    {
                        AppointmentCancellationForm dialog = new AppointmentCancellationForm();
                        dialog.Initialize(m_oAppointment, m_oUser, m_oDataAccess);
                        dialog.ShowDialog();
                        dialog.Dispose();
                    }

                    this.DialogResult = DialogResult.OK;
                }
            }
            else
            {
                this.DialogResult = DialogResult.Cancel;
            }

        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
        }

        /// <summary>
        /// Returns true when the appointment may be saved. Checks run in order, and the first
        /// failure shows a warning and returns false.
        /// </summary>
        private bool CheckRequiredInfo()
        {
            bool hasContact;
            string message;

            ConstraintCheck constraintCheckEmployee;
            List<ContactObject> contacts;
            AppointmentStatus status;
            ConstraintCheck constraintCheckAppointment;

            //  -if same settings were pressed, the appointment never changed, so OK
            if (txtSubject.Text == Appointment.Subject && txtDetails.Text == Appointment.Details
                && dtpEndDate.Value.Date == Appointment.EndTime.Date && dtpEndTime.Value.TimeOfDay == Appointment.EndTime.TimeOfDay
                && dtpStartDate.Value.Date == Appointment.StartTime.Date && dtpStartTime.Value.TimeOfDay == Appointment.StartTime.TimeOfDay
                 && ((AppointmentStatus)this.cboStatus.SelectedItem) != Appointment.Status
                && (AppointmentStatus)this.cboStatus.SelectedItem == AppointmentStatus.Cancelled)
            {
                return true;
            }

            // Whitespace-only subject or details count as empty.
            if (txtSubject.Text.Trim().Length == 0)
            {
                MessageBox.Show(ResourceSchedulingResource.Strings.PleaseFillInASubjectForThisAppointment, ResourceSchedulingResource.Strings.Appointment, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return false;
            }
            else if (txtDetails.Text.Trim().Length == 0)
            {
                MessageBox.Show(ResourceSchedulingResource.Strings.PleaseFillInDetailsForThisAppointment, ResourceSchedulingResource.Strings.Appointment, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return false;
            }

            hasContact = false;
            foreach (DataGridViewRow oRow in this.dgvContacts.Rows)
            {
                if (oRow.Cells["chContactCheck"].Value != null && (bool)oRow.Cells["chContactCheck"].Value)
                {
                    hasContact = true;
                    break;
                }
            }
            if (!hasContact)
            {
                MessageBox.Show(ResourceSchedulingResource.Strings.PleaseAssociateAContactWithThisAppointment, ResourceSchedulingResource.Strings.Appointment, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return false;
            }

            // This compares the two date pickers' values. The combined date-and-time check
            // follows.
            if (dtpEndDate.Value.CompareTo(dtpStartDate.Value) < 0)
            {
                MessageBox.Show(ResourceSchedulingResource.Strings.TheEndDateHasToBeAfterTheStartDate, ResourceSchedulingResource.Strings.Appointment, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return false;
            }

            // Uses <= so that a zero-length appointment fails as well; a start and end both at
            // 09:00 are rejected.
            if (new DateTime(dtpEndDate.Value.Year, dtpEndDate.Value.Month, dtpEndDate.Value.Day, dtpEndTime.Value.Hour, dtpEndTime.Value.Minute, 0).CompareTo(
                new DateTime(dtpStartDate.Value.Year, dtpStartDate.Value.Month, dtpStartDate.Value.Day, dtpStartTime.Value.Hour, dtpStartTime.Value.Minute, 0)) <= 0)
            {
                MessageBox.Show(ResourceSchedulingResource.Strings.TheEndTimeHasToBeAfterTheStartTime, ResourceSchedulingResource.Strings.Appointment, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return false;
            }

            // The same message variable is passed by ref to both constraint checks and is shown
            // with either failure or warning.
            message = "";

            // Without a service, skill and crew are passed as 0.
            constraintCheckEmployee = this.m_oResourceGroup.CheckConstraints(
                new DateTime(dtpStartDate.Value.Year, dtpStartDate.Value.Month, dtpStartDate.Value.Day, dtpStartTime.Value.Hour, dtpStartTime.Value.Minute, 0),
                new DateTime(dtpEndDate.Value.Year, dtpEndDate.Value.Month, dtpEndDate.Value.Day, dtpEndTime.Value.Hour, dtpEndTime.Value.Minute, 0),
                 this.m_oAppointment.Service != null ? this.m_oAppointment.Service.MaxSkill : 0,
                  this.m_oAppointment.Service != null ? this.m_oAppointment.Service.MaxCrew : 0,
                this.m_CanBackDateAppointment,
                this.m_bCanApptExceedMaxTime,
                ref message);

            // Failed stops the save at once. Warning is held until the contact check has also run.
            if (constraintCheckEmployee == ConstraintCheck.Failed)
            {
                MessageBox.Show(message, ResourceSchedulingResource.Strings.Appointment, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return false;
            }

            contacts = new List<ContactObject>();

            foreach (DataGridViewRow oRow in this.dgvContacts.Rows)
            {
                if (oRow.Cells["chContactCheck"].Value != null && (bool)oRow.Cells["chContactCheck"].Value)
                {
                    ContactObject oContact = (ContactObject)oRow.Tag;

                    contacts.Add(oContact);
                }
            }

            status = (AppointmentStatus)Enum.Parse(typeof(AppointmentStatus), this.cboStatus.Text);
            // The contact check gets the checked contacts, the start date and flags for Cancelled
            // and Booked.
            constraintCheckAppointment = AppointmentHelper.CheckConstraints(contacts, dtpStartDate.Value, status == AppointmentStatus.Cancelled, status == AppointmentStatus.Booked, ref message);

            if (constraintCheckAppointment == ConstraintCheck.Failed)
            {
                MessageBox.Show(message, ResourceSchedulingResource.Strings.Appointment, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return false;
            }

            // A warning from either check asks the user to confirm, and answering No cancels the
            // save.
            if (constraintCheckEmployee == ConstraintCheck.Warning || constraintCheckAppointment == ConstraintCheck.Warning)
            {
                if (MessageBox.Show(message + ResourceSchedulingResource.Strings.ContinueAnyway, ResourceSchedulingResource.Strings.AppointmentWarning, MessageBoxButtons.YesNo, MessageBoxIcon.Warning) == DialogResult.No)
                {
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Makes the form read-only for completed or cancelled appointments. Accept is hidden,
        /// Cancel becomes Close, and the held-items grid is also disabled.
        /// </summary>
        private void DisableFields()
        {
            this.txtSubject.Enabled = false;
            this.txtDetails.Enabled = false;

            this.dtpStartDate.Enabled = false;
            this.dtpStartTime.Enabled = false;
            this.dtpEndDate.Enabled = false;
            this.dtpEndTime.Enabled = false;

            this.dgvContacts.Enabled = false;

            this.cboStatus.Enabled = false;

            this.btnAccept.Visible = false;
            this.btnCancel.Text = "Close";

            this.igridHeldItems.Enabled = false;
        }

        /// <summary>
        /// Does nothing unless a line item is selected. The grid allows a single selection, so row
        /// 0 is the chosen line.
        /// </summary>
        private void tsbtnInstallationCharges_Click(object sender, EventArgs e)
        {
            if (this.dgvLineItems.SelectedRows.Count > 0)
            {
                string sLineItemID = this.dgvLineItems.SelectedRows[0].Cells["LineItemID"].Value.ToString();
                InstallationChargesForm dialog = new InstallationChargesForm();

                // Single quotes in the ID are doubled so that the value stays one string literal
                // inside the DataView filter expression. The filter stays set on the shared table
                // after the dialog closes.
                this.m_oInstallationCharges.DefaultView.RowFilter = "LineItemID = '" + sLineItemID.Replace("'", "''") + "'";

                dialog.Initialize(this.m_oInstallationCharges, this.m_oConfig.AlternateRowColor);
                dialog.ShowDialog();
                dialog.Dispose();
            }
        }

        /// <summary>
        /// Rebuilds the held-items grid from m_oHeldItems and stores each DataRow in its grid row's
        /// Tag so that edits can write back to it. m_bLoading is raised during the rebuild.
        /// </summary>
        private void DisplayHeldItems()
        {
            this.m_bLoading = true;

            this.igridHeldItems.SuspendLayout();
            this.igridHeldItems.Rows.Clear();

            foreach (DataRow row in this.m_oHeldItems.Rows)
            {
                var igr = this.igridHeldItems.Rows.Add();

                igr.Cells["LineNumber"].Value = row["LineNumber"].ToString();
                igr.Cells["Name"].Value = row["Name"].ToString();
                igr.Cells["TiedToRetention"].Value = row["TiedToRetention"].ToString();

                string sStatus = ((TormeVex.HeldItemStatuses)Convert.ToInt32(row["Status"])).ToString();
                igr.Cells["Status"].Value = sStatus;

                // A null AppointmentID becomes 0, which means the item is unscheduled.
                int nAppointmentID = 0;
                if (row["AppointmentID"] != DBNull.Value)
                {
                    nAppointmentID = Convert.ToInt32(row["AppointmentID"]);
                }

                // Items already tied to this appointment are checked. Items tied to another
                // appointment, with a non-zero ID, are disabled. Unscheduled items stay free. For
                // example, with Id "57", a row with 57 is checked, a row with 12 is disabled and a
                // row with null is free.
                if (nAppointmentID.ToString() == this.m_oAppointment.Id)
                {
                    igr.Cells["Selected"].Value = true;
                }
                else
                {
                    igr.Cells["Selected"].Value = false;

                    if (nAppointmentID != 0)
                    {
                        igr.CellStyle.Enabled = TenTec.Windows.iGridLib.iGBool.False;
                    }
                }

                igr.Tag = row;
            }

            this.igridHeldItems.ResumeLayout();

            this.m_bLoading = false;
        }

        private void igridHeldItems_AfterCommitEdit(object sender, TenTec.Windows.iGridLib.iGAfterCommitEditEventArgs e)
        {
            // Reacts only to real user commits and only when a row is selected.
            if (!this.m_bLoading && igridHeldItems.SelectedRows.Count > 0)
            {
                var igr = igridHeldItems.Rows[e.RowIndex];
                var igc = igr.Cells[e.ColIndex];

                if (igc.ColKey == "Selected")
                {
                    DataRow row = (DataRow)igr.Tag;

                    // Checking ties the item to this appointment and sets its status to Scheduled.
                    // Unchecking clears the link and sets status 0. The grid is then rebuilt from
                    // the table so that the displayed status matches.
                    if ((bool)igc.Value)
                    {
                        row["AppointmentID"] = Convert.ToInt32(this.m_oAppointment.Id);
                        row["Status"] = TormeVex.HeldItemStatuses.Scheduled;
                    }
                    else
                    {
                        row["AppointmentID"] = DBNull.Value;
                        row["Status"] = 0;
                    }

                    this.DisplayHeldItems();
                }
            }
        }

        private void btnAttachments_Click(object sender, EventArgs e)
        {
            // Runs only when the appointment has a quote. The full quote is loaded by number into
            // a new object and opened in the attachments dialog, owned by this form.
            if (this.m_oAppointment != null && this.m_oAppointment.Service != null && this.m_oAppointment.Service.Quote != null)
            {
                TormeVex.Quotation.clsQuotation quote = new TormeVex.Quotation.clsQuotation();

                this.m_oIDataAccess.LoadQuote(ref quote, this.m_oAppointment.Service.Quote.QuoteNumber);

                ZALDETIA.GeneralUI.FormQuoteAttachments dialog = new ZALDETIA.GeneralUI.FormQuoteAttachments(this.Icon, quote, this.m_oIDataAccess, true, this.m_oAppObject);

                dialog.ShowDialog(this);
                dialog.Dispose();
            }
        }
    }
}
