/*
 * Edits one weekly shipment in a Windows Forms panel. The host calls Initialize with the data
 * access object, the configuration, the record and the user, which fills the controls. Most edits
 * are written into the shared record at once by the change handlers, each raising Dirty; a
 * committed shipping method change also raises TrailerNeeded with the method's NeedTrailer flag.
 * SaveInput validates the branch and receiving location, copies the shown fields back and reports
 * whether it did. The BranchFiltering and InternalShipments settings decide whether the branch and
 * internal shipment controls are shown, checked and saved.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using TormeVex;
using TormeVex.Scheduling;

namespace ZALDETIA.SchedulerNET.ShippingRevised
{
    public partial class WeeklyShipmentDetails : System.Windows.Forms.UserControl
    {
        /// <summary>
        /// Used only while filling the lists in InitializeControls.
        /// </summary>
        private BaseDataAccess m_oDataAccess = null;
        /// <summary>
        /// Read by InitializeControls, ValidateInput and SaveInput to decide whether the branch and
        /// internal shipment controls are used.
        /// </summary>
        private SchedulerConfiguration m_oConfig = null;
        /// <summary>
        /// The record this panel edits in place; handlers and SaveInput both write to it.
        /// </summary>
        private WeeklyShipment m_oWeeklyShipment = null;
        /// <summary>
        /// Read only to fetch the user's parent branches for the shipping branch list.
        /// </summary>
        private ZALDETIA.User.clsUser m_oUser = null;
        #region Control Fields
        private System.Windows.Forms.Label label15;
        private System.Windows.Forms.ComboBox cbxWeightType;
        private System.Windows.Forms.Label label14;
        private System.Windows.Forms.TextBox txtNotes;
        private System.Windows.Forms.Label label10;
        private System.Windows.Forms.ComboBox cbxShippingMethods;
        private System.Windows.Forms.ComboBox cbxShippingZones;
        private System.Windows.Forms.Label label8;
        private System.Windows.Forms.Label label7;
        private System.Windows.Forms.Label label6;
        private System.Windows.Forms.Label label5;
        private System.Windows.Forms.TextBox txtShipmentName;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.ComboBox cbxLoadDay;
        private System.Windows.Forms.ComboBox cbxShipDay;
        private System.Windows.Forms.ComboBox cbxReturnDay;
        private System.Windows.Forms.TextBox txtShipmentNumber;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.ComboBox cbxBranches;
        private System.Windows.Forms.Label lblShippingBranch;
        private System.Windows.Forms.ComboBox cbxReceivingLocation;
        private System.Windows.Forms.Label lblReceivingLocation;
        private System.Windows.Forms.CheckBox chkInternal;
        private System.Windows.Forms.ToolTip ttInternalShipment;
        private System.ComponentModel.IContainer components;
        #endregion
        /// <summary>
        /// Shipment is dirty
        /// </summary>
        public event ShippingEventHandler Dirty;
        /// <summary>
        /// Trailer needed
        /// </summary>
        public event ShippingTrailerEventHandler TrailerNeeded;
        #region Constructor
        /// <summary>
        /// Builds the controls only. Initialize must be called before any list changes, since every
        /// handler reads the record that Initialize supplies.
        /// </summary>
        public WeeklyShipmentDetails()
        {
            InitializeComponent();
        }
        #endregion

        #region Dispose
        /// <summary>
        /// Disposing the components container also disposes the tooltip, which was created with it.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && this.components != null)
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }
        #endregion

        #region Component Designer generated code
        /// <summary>
        /// The branch and receiving location controls start hidden, and the shipment number starts
        /// as N/A. InitializeControls shows the branch pair and writes the number, while the
        /// Internal check box handler shows the receiving location.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.label15 = new System.Windows.Forms.Label();
            this.cbxWeightType = new System.Windows.Forms.ComboBox();
            this.label14 = new System.Windows.Forms.Label();
            this.txtNotes = new System.Windows.Forms.TextBox();
            this.label10 = new System.Windows.Forms.Label();
            this.cbxShippingMethods = new System.Windows.Forms.ComboBox();
            this.cbxShippingZones = new System.Windows.Forms.ComboBox();
            this.label8 = new System.Windows.Forms.Label();
            this.label7 = new System.Windows.Forms.Label();
            this.label6 = new System.Windows.Forms.Label();
            this.label5 = new System.Windows.Forms.Label();
            this.txtShipmentName = new System.Windows.Forms.TextBox();
            this.label2 = new System.Windows.Forms.Label();
            this.cbxLoadDay = new System.Windows.Forms.ComboBox();
            this.cbxShipDay = new System.Windows.Forms.ComboBox();
            this.cbxReturnDay = new System.Windows.Forms.ComboBox();
            this.txtShipmentNumber = new System.Windows.Forms.TextBox();
            this.label1 = new System.Windows.Forms.Label();
            this.cbxBranches = new System.Windows.Forms.ComboBox();
            this.lblShippingBranch = new System.Windows.Forms.Label();
            this.cbxReceivingLocation = new System.Windows.Forms.ComboBox();
            this.lblReceivingLocation = new System.Windows.Forms.Label();
            this.chkInternal = new System.Windows.Forms.CheckBox();
            this.ttInternalShipment = new System.Windows.Forms.ToolTip(this.components);
            this.SuspendLayout();
            // 
            // label15
            // 
            this.label15.Location = new System.Drawing.Point(8, 171);
            this.label15.Name = "label15";
            this.label15.Size = new System.Drawing.Size(104, 17);
            this.label15.TabIndex = 12;
            this.label15.Text = "Return day:";
            // 
            // cbxWeightType
            // 
            this.cbxWeightType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxWeightType.Location = new System.Drawing.Point(448, 8);
            this.cbxWeightType.Name = "cbxWeightType";
            this.cbxWeightType.Size = new System.Drawing.Size(192, 21);
            this.cbxWeightType.TabIndex = 20;
            this.cbxWeightType.SelectedIndexChanged += new System.EventHandler(this.cbxWeightType_SelectedIndexChanged);
            // 
            // label14
            // 
            this.label14.Location = new System.Drawing.Point(336, 11);
            this.label14.Name = "label14";
            this.label14.Size = new System.Drawing.Size(104, 23);
            this.label14.TabIndex = 19;
            this.label14.Text = "Weight Type:";
            // 
            // txtNotes
            // 
            this.txtNotes.Location = new System.Drawing.Point(448, 32);
            this.txtNotes.Multiline = true;
            this.txtNotes.Name = "txtNotes";
            this.txtNotes.Size = new System.Drawing.Size(192, 128);
            this.txtNotes.TabIndex = 22;
            // 
            // label10
            // 
            this.label10.Location = new System.Drawing.Point(336, 35);
            this.label10.Name = "label10";
            this.label10.Size = new System.Drawing.Size(104, 23);
            this.label10.TabIndex = 21;
            this.label10.Text = "Notes:";
            // 
            // cbxShippingMethods
            // 
            this.cbxShippingMethods.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxShippingMethods.Location = new System.Drawing.Point(120, 80);
            this.cbxShippingMethods.Name = "cbxShippingMethods";
            this.cbxShippingMethods.Size = new System.Drawing.Size(200, 21);
            this.cbxShippingMethods.TabIndex = 7;
            this.cbxShippingMethods.SelectionChangeCommitted += new System.EventHandler(this.cbxShippingMethods_SelectionChangeCommitted);
            // 
            // cbxShippingZones
            // 
            this.cbxShippingZones.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxShippingZones.Location = new System.Drawing.Point(120, 56);
            this.cbxShippingZones.Name = "cbxShippingZones";
            this.cbxShippingZones.Size = new System.Drawing.Size(200, 21);
            this.cbxShippingZones.TabIndex = 5;
            this.cbxShippingZones.SelectedIndexChanged += new System.EventHandler(this.cbxShippingZones_SelectedIndexChanged);
            // 
            // label8
            // 
            this.label8.Location = new System.Drawing.Point(8, 83);
            this.label8.Name = "label8";
            this.label8.Size = new System.Drawing.Size(104, 23);
            this.label8.TabIndex = 6;
            this.label8.Text = "Shipment method:";
            // 
            // label7
            // 
            this.label7.Location = new System.Drawing.Point(8, 59);
            this.label7.Name = "label7";
            this.label7.Size = new System.Drawing.Size(104, 23);
            this.label7.TabIndex = 4;
            this.label7.Text = "Shipping zone:";
            // 
            // label6
            // 
            this.label6.Location = new System.Drawing.Point(8, 123);
            this.label6.Name = "label6";
            this.label6.Size = new System.Drawing.Size(104, 23);
            this.label6.TabIndex = 8;
            this.label6.Text = "Load day:";
            // 
            // label5
            // 
            this.label5.Location = new System.Drawing.Point(8, 147);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(104, 23);
            this.label5.TabIndex = 10;
            this.label5.Text = "Ship day:";
            // 
            // txtShipmentName
            // 
            this.txtShipmentName.Location = new System.Drawing.Point(120, 32);
            this.txtShipmentName.Name = "txtShipmentName";
            this.txtShipmentName.Size = new System.Drawing.Size(200, 20);
            this.txtShipmentName.TabIndex = 3;
            // 
            // label2
            // 
            this.label2.Location = new System.Drawing.Point(8, 35);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(104, 23);
            this.label2.TabIndex = 2;
            this.label2.Text = "Shipment name:";
            // 
            // cbxLoadDay
            // 
            this.cbxLoadDay.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxLoadDay.Location = new System.Drawing.Point(120, 120);
            this.cbxLoadDay.Name = "cbxLoadDay";
            this.cbxLoadDay.Size = new System.Drawing.Size(200, 21);
            this.cbxLoadDay.TabIndex = 9;
            this.cbxLoadDay.SelectionChangeCommitted += new System.EventHandler(this.cbxLoadDay_SelectionChangeCommitted);
            // 
            // cbxShipDay
            // 
            this.cbxShipDay.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxShipDay.Location = new System.Drawing.Point(120, 144);
            this.cbxShipDay.Name = "cbxShipDay";
            this.cbxShipDay.Size = new System.Drawing.Size(200, 21);
            this.cbxShipDay.TabIndex = 11;
            this.cbxShipDay.SelectionChangeCommitted += new System.EventHandler(this.cbxShipDay_SelectionChangeCommitted);
            // 
            // cbxReturnDay
            // 
            this.cbxReturnDay.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxReturnDay.Location = new System.Drawing.Point(120, 168);
            this.cbxReturnDay.Name = "cbxReturnDay";
            this.cbxReturnDay.Size = new System.Drawing.Size(200, 21);
            this.cbxReturnDay.TabIndex = 13;
            this.cbxReturnDay.SelectionChangeCommitted += new System.EventHandler(this.cbxReturnDay_SelectionChangeCommitted);
            // 
            // txtShipmentNumber
            // 
            this.txtShipmentNumber.Location = new System.Drawing.Point(120, 8);
            this.txtShipmentNumber.Name = "txtShipmentNumber";
            this.txtShipmentNumber.ReadOnly = true;
            this.txtShipmentNumber.Size = new System.Drawing.Size(200, 20);
            this.txtShipmentNumber.TabIndex = 1;
            this.txtShipmentNumber.Text = "N/A";
            // 
            // label1
            // 
            this.label1.Location = new System.Drawing.Point(8, 11);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(104, 23);
            this.label1.TabIndex = 0;
            this.label1.Text = "Shipment #:";
            // 
            // cbxBranches
            // 
            this.cbxBranches.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxBranches.Location = new System.Drawing.Point(120, 192);
            this.cbxBranches.Name = "cbxBranches";
            this.cbxBranches.Size = new System.Drawing.Size(200, 21);
            this.cbxBranches.TabIndex = 15;
            this.cbxBranches.Visible = false;
            this.cbxBranches.SelectedIndexChanged += new System.EventHandler(this.cbxBranches_SelectedIndexChanged);
            this.cbxBranches.MouseEnter += new System.EventHandler(this.cbxBranches_MouseEnter);
            // 
            // lblShippingBranch
            // 
            this.lblShippingBranch.Location = new System.Drawing.Point(8, 195);
            this.lblShippingBranch.Name = "lblShippingBranch";
            this.lblShippingBranch.Size = new System.Drawing.Size(104, 17);
            this.lblShippingBranch.TabIndex = 14;
            this.lblShippingBranch.Text = "Shipping branch:";
            this.lblShippingBranch.Visible = false;
            // 
            // cbxReceivingLocation
            // 
            this.cbxReceivingLocation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxReceivingLocation.Location = new System.Drawing.Point(120, 239);
            this.cbxReceivingLocation.Name = "cbxReceivingLocation";
            this.cbxReceivingLocation.Size = new System.Drawing.Size(200, 21);
            this.cbxReceivingLocation.TabIndex = 18;
            this.cbxReceivingLocation.Visible = false;
            this.cbxReceivingLocation.SelectedIndexChanged += new System.EventHandler(this.cbxReceivingLocation_SelectedIndexChanged);
            this.cbxReceivingLocation.MouseEnter += new System.EventHandler(this.cbxReceivingLocation_MouseEnter);
            // 
            // lblReceivingLocation
            // 
            this.lblReceivingLocation.Location = new System.Drawing.Point(8, 242);
            this.lblReceivingLocation.Name = "lblReceivingLocation";
            this.lblReceivingLocation.Size = new System.Drawing.Size(104, 17);
            this.lblReceivingLocation.TabIndex = 17;
            this.lblReceivingLocation.Text = "Receiving location:";
            this.lblReceivingLocation.Visible = false;
            // 
            // chkInternal
            // 
            this.chkInternal.Location = new System.Drawing.Point(11, 215);
            this.chkInternal.Name = "chkInternal";
            this.chkInternal.Size = new System.Drawing.Size(134, 24);
            this.chkInternal.TabIndex = 16;
            this.chkInternal.Text = "Internal";
            this.chkInternal.UseVisualStyleBackColor = true;
            this.chkInternal.CheckedChanged += new System.EventHandler(this.chkInternal_CheckedChanged);
            this.chkInternal.MouseEnter += new System.EventHandler(this.chkInternal_MouseEnter);
            // 
            // WeeklyShipmentDetails
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.chkInternal);
            this.Controls.Add(this.cbxReceivingLocation);
            this.Controls.Add(this.lblReceivingLocation);
            this.Controls.Add(this.cbxBranches);
            this.Controls.Add(this.lblShippingBranch);
            this.Controls.Add(this.txtShipmentNumber);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.cbxReturnDay);
            this.Controls.Add(this.cbxShipDay);
            this.Controls.Add(this.cbxLoadDay);
            this.Controls.Add(this.label15);
            this.Controls.Add(this.cbxWeightType);
            this.Controls.Add(this.label14);
            this.Controls.Add(this.txtNotes);
            this.Controls.Add(this.label10);
            this.Controls.Add(this.cbxShippingMethods);
            this.Controls.Add(this.cbxShippingZones);
            this.Controls.Add(this.label8);
            this.Controls.Add(this.label7);
            this.Controls.Add(this.label6);
            this.Controls.Add(this.label5);
            this.Controls.Add(this.txtShipmentName);
            this.Controls.Add(this.label2);
            this.Name = "WeeklyShipmentDetails";
            this.Size = new System.Drawing.Size(648, 299);
            this.ResumeLayout(false);
            this.PerformLayout();
        }
        #endregion
        #region Initialization
        /// <summary>
        /// The fields are set before InitializeControls so that it, and any change events it
        /// raises, can reach the shipment and configuration; the handlers dereference the shipment
        /// without a null check.
        /// </summary>
        public void Initialize(BaseDataAccess dataAccess, SchedulerConfiguration config,WeeklyShipment ws, ZALDETIA.User.clsUser user)
        {
            m_oDataAccess = dataAccess;
            m_oConfig = config;
            m_oWeeklyShipment = ws;
            m_oUser = user;

            InitializeControls();
        }
        #endregion

        #region Save Input
        /// <summary>
        /// Returns true only when ValidateInput passes, after copying every shown field into the
        /// record.
        /// </summary>
        public bool SaveInput()
        {
            bool bSuccess = false;

            // When validation fails, nothing is written here, but the change handlers have already
            // written zone, method, days and weight type into the record.
            if (ValidateInput())
            {
                // If all data valid save
                m_oWeeklyShipment.ShipmentNumber = Convert.ToInt32(txtShipmentNumber.Text);
                // The typed name is saved as it stands, even though zone and load day changes
                // overwrite the box with a generated name.
                m_oWeeklyShipment.Name = txtShipmentName.Text;
                // No zone or method is required. With nothing selected, SelectedItem is null and
                // the record's zone or method becomes null.
                m_oWeeklyShipment.ShippingZone = ((ShippingZone)cbxShippingZones.SelectedItem);
                m_oWeeklyShipment.ShippingMethod = ((ShippingMethod)cbxShippingMethods.SelectedItem);
                // Days are kept as list indexes, the same numbering the name builder casts to
                // DayOfWeek.
                m_oWeeklyShipment.LoadDay = cbxLoadDay.SelectedIndex;
                m_oWeeklyShipment.ShipDay = cbxShipDay.SelectedIndex;
                m_oWeeklyShipment.ReturnDay = cbxReturnDay.SelectedIndex;
                // The cast relies on the weight type list order matching the WeightType values.
                m_oWeeklyShipment.WeightType = (WeightType)cbxWeightType.SelectedIndex;
                m_oWeeklyShipment.Notes = txtNotes.Text;
                if (m_oConfig.BranchFiltering)
                {
                    // SelectedValue is the BranchID of the chosen row from the parent branch
                    // table; ValidateInput has already ruled out the blank row with ID 0.
                    m_oWeeklyShipment.BranchID = (int)cbxBranches.SelectedValue;
                }
                if (m_oConfig.InternalShipments)
                {
                    // Stays 0 if no receiving location is selected.
                    int nReceivingBranchID = 0;
                    if (chkInternal.Checked)
                    {
                        // Internal shipment
                        if (cbxReceivingLocation.SelectedIndex != -1 || cbxReceivingLocation.SelectedItem != null)
                        {
                            // ValidateInput has already rejected a null item when the box is
                            // checked, so the cast has an item to read.
                            nReceivingBranchID = ((NameInt)cbxReceivingLocation.SelectedItem).ID;
                        }
                        // Only an internal shipment writes the receiving branch; unchecking keeps
                        // the earlier ID on the record.
                        m_oWeeklyShipment.ReceivingBranchID = nReceivingBranchID;
                        // Checking the box makes the shipment Open, whatever internal status it
                        // had before.
                        m_oWeeklyShipment.InternalShipmentStatus = InternalShipmentStatus.Open;
                    }
                    else // external/staged shipment
                    {
                        m_oWeeklyShipment.InternalShipmentStatus = InternalShipmentStatus.NotInternal;
                    }
                }

                bSuccess = true;
            }

            return bSuccess;
        }
        #endregion

        #region ValidateInput
        /// <summary>
        /// Shows a message box for each failed check and returns false if any check failed. With
        /// both settings off it always returns true.
        /// </summary>
        private bool ValidateInput()
        {
            bool bResult = true;

            if (m_oConfig.BranchFiltering)
            {
                // A branch value of 0 counts as no branch chosen.
                if ((int)cbxBranches.SelectedValue == 0 )
                {
                    ZALDETIABox.Show("A Shipping Branch must be selected for this shipment.", "No Branch for Shipment");
                    bResult = false;
                }
            }
            // Both checks run even after a failure, so the user may see two message boxes in one
            // save.
            if (m_oConfig.InternalShipments)
            {
                if (chkInternal.Checked)
                {
                        // Internal shipments must have a receiving location
                        if (cbxReceivingLocation.SelectedItem == null)
                        {
                            ZALDETIABox.Show("Internal shipments must have a receiving location.", "No Receiving Location");
                            bResult = false;
                        }
                }
            }
            return bResult;
        }
        #endregion

        #region Event Handlers
        /// <summary>
        /// Edits go straight into the shared shipment object, then Dirty tells the host.
        /// </summary>
        private void cbxShippingZones_SelectedIndexChanged(object sender, EventArgs e)
        {
            // SelectedIndexChanged also fires when code sets the zone, unlike the
            // SelectionChangeCommitted handlers, so filling or preselecting the list rewrites the
            // name and raises Dirty.
            m_oWeeklyShipment.ShippingZone = (ShippingZone)cbxShippingZones.SelectedItem;
            // Update the name to match the new zone
            m_oWeeklyShipment.Name = ((DayOfWeek)cbxLoadDay.SelectedIndex).ToString() + " " + m_oWeeklyShipment.ShippingZone.Name;
            // The generated name is copied into the text box, which SaveInput reads back. For
            // example, load index 1 and a zone named North give "Monday North".
            txtShipmentName.Text = m_oWeeklyShipment.Name;

            if (Dirty != null)
            {
                Dirty();
            }
        }

        /// <summary>
        /// SelectionChangeCommitted fires only on a user's choice, so the method preselected in
        /// InitializeControls raises neither Dirty nor TrailerNeeded.
        /// </summary>
        private void cbxShippingMethods_SelectionChangeCommitted(object sender, EventArgs e)
        {
            m_oWeeklyShipment.ShippingMethod = (ShippingMethod)cbxShippingMethods.SelectedItem;

            if (Dirty != null)
            {
                Dirty();
            }
            if (TrailerNeeded != null)
            {
                // Raised after Dirty, passing whether the newly chosen method needs a trailer.
                TrailerNeeded(sender, m_oWeeklyShipment.ShippingMethod.NeedTrailer, e);
            }
        }

        private void cbxLoadDay_SelectionChangeCommitted(object sender, System.EventArgs e)
        {
            // Days are stored as list indexes, from Sunday 0 to Saturday 6.
            m_oWeeklyShipment.LoadDay = cbxLoadDay.SelectedIndex;

            // Update the name to match the new Load day (if ZONE selected)
            if (cbxShippingZones.SelectedIndex >= 0)
            {
                // A selected zone has already been put on the record by the zone handler, so its
                // name is available here.
                m_oWeeklyShipment.Name = ((DayOfWeek)cbxLoadDay.SelectedIndex).ToString() + " " + m_oWeeklyShipment.ShippingZone.Name;
                txtShipmentName.Text = m_oWeeklyShipment.Name;                
            }
            if (Dirty != null)
            {
                Dirty();
            }
        }

        /// <summary>
        /// Shipment day changed
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void cbxShipDay_SelectionChangeCommitted(object sender, System.EventArgs e)
        {
            // Ship and return day changes leave the generated name alone; only the load day and
            // the zone feed it.
            m_oWeeklyShipment.ShipDay = cbxShipDay.SelectedIndex;

            if (Dirty != null)
            {
                Dirty();
            }
        }

        /// <summary>
        /// Return day changed
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void cbxReturnDay_SelectionChangeCommitted(object sender, System.EventArgs e)
        {
            m_oWeeklyShipment.ReturnDay = cbxReturnDay.SelectedIndex;

            if (Dirty != null)
            {
                Dirty();
            }
        }

        /// <summary>
        /// Weight type changed, update
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void cbxWeightType_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            // Unlike the day lists, this handler fires on code changes too, including the
            // preselection in InitializeControls.
            m_oWeeklyShipment.WeightType = (WeightType)cbxWeightType.SelectedIndex;

            if (Dirty != null)
            {
                Dirty();
            }
        }

        /// <summary>
        /// Runs when InitializeControls checks the box as well as on user clicks, so an internal
        /// record shows its receiving location from the start.
        /// </summary>
        private void chkInternal_CheckedChanged(object sender, EventArgs e)
        {
            // Hiding the receiving location does not clear its selection; SaveInput ignores it
            // while the box is unchecked.
            if (chkInternal.Checked)
            {
                lblReceivingLocation.Visible = true;
                cbxReceivingLocation.Visible = true;
            }
            else
            {
                lblReceivingLocation.Visible = false;
                cbxReceivingLocation.Visible = false;
            }
            if (Dirty != null)
            {
                Dirty();
            }
        }

        /// <summary>
        /// Branch and receiving location are only read back in SaveInput, so these handlers just
        /// raise Dirty.
        /// </summary>
        private void cbxBranches_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Also fires when InitializeControls binds and preselects the branch list, so opening
            // a record with branch filtering raises Dirty.
            if (Dirty != null)
            {
                Dirty();
            }
        }

        private void cbxReceivingLocation_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Also fires when InitializeControls preselects the record's receiving branch.
            if (Dirty != null)
            {
                Dirty();
            }
        }

        private void cbxBranches_MouseEnter(object sender, EventArgs e)
        {
            // The tooltip text is set again on every mouse entry, and the three MouseEnter
            // handlers share the one ToolTip component.
            ttInternalShipment.SetToolTip(cbxBranches, "The branch that sends the shipment");
        }

        private void chkInternal_MouseEnter(object sender, EventArgs e)
        {
            ttInternalShipment.SetToolTip(chkInternal, "A shipment between branches");
        }

        private void cbxReceivingLocation_MouseEnter(object sender, EventArgs e)
        {
            ttInternalShipment.SetToolTip(cbxReceivingLocation, "The location that receives the internal shipment");
        }
        #endregion

    }
}
