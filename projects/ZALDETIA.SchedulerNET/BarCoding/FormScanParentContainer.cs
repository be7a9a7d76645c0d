/*
 * Moves a scanned container under a new parent container in two scans. Keystrokes build up in
 * m_sInput until Enter, and m_iCtrSequence decides whether that entry is the container (step 0) or
 * its new parent (step 1). Initialize must be called first, because it supplies the data access
 * and application objects that every later handler uses. A valid second scan records a container
 * transaction, saves the new parent and location, and updates item links. It then bubbles Out and
 * In transactions up the old and new ancestor chains and returns to step 0. Focus is steered back
 * to the scan status control so scanner input reaches the key handler.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using ZALDETIA.SchedulerNET;
using ZALDETIA.InventoryManager;
using TormeVex;
using ZALDETIA.SchedulerNET.Properties;

namespace ZALDETIA.SchedulerNET.BarCoding
{
    public class FormScanParentContainer : System.Windows.Forms.Form
    {
        #region Data Member

        /// <summary>
        /// Help provider for the form.
        /// </summary>
        private HelpProvider hpHelpProvider;
        /// <summary>
        /// Help file and topic path handed to hpHelpProvider in the constructor, so the help button
        /// and F1 open this form's topic.
        /// </summary>
        private const string HELP_FILE_NAME = "CalnoVio.chm";
        private const string HELP_FILE_TOPIC = "CalnoVio/Barcoding_Module/Scan_Container_into_New_Parent_Container_Form.htm";
        private System.Windows.Forms.Panel panel3;
        private ZALDETIA.SchedulerNET.ScanStatusControl scanStatusControl1;
        private System.Windows.Forms.PictureBox pictureBox1;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.TextBox txtContainerCode;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Label lblChoiceInfo;
        private System.Windows.Forms.TextBox txtNewParent;
        private System.Windows.Forms.TextBox txtOldParent;
        private System.ComponentModel.IContainer components;
        private ZALDETIA.ApplicationObject.clsApplicationObject m_clsAppObj;
        /// <summary>
        /// Characters typed or scanned since the last Enter; it is emptied after each committed
        /// entry, whether that entry succeeded or failed.
        /// </summary>
        private string m_sInput;
        private System.Windows.Forms.ImageList imageList1;
        /// <summary>
        /// Scan step: 0 waits for the container to move, 1 waits for its new parent. Only a
        /// successful step 0 raises it; success in step 1 or the reset link sets it back to 0.
        /// </summary>
        private int m_iCtrSequence;
        private System.Windows.Forms.Panel panel4;
        private System.Windows.Forms.LinkLabel linkName;
        /// <summary>
        /// Container chosen in step 0; step 1 changes and saves it, then sets it to null.
        /// </summary>
        private ContainerWithQuantity m_oContainer;
        /// <summary>
        /// Set by Initialize; every lookup and save in the key handler goes through it.
        /// </summary>
        private BaseDataAccess m_oDataAccess;

        #endregion

        #region Public Method

        /// <summary>
        /// Constructor for the form
        /// </summary>
        public FormScanParentContainer()
        {
            InitializeComponent();
            // Context help is wired after the designer controls exist and points the form at the
            // topic inside the help file.
            hpHelpProvider = new HelpProvider();
            this.HelpButton = true;
            this.hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
            this.hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
            this.hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
            this.hpHelpProvider.SetShowHelp(this, true);
        }

        #endregion

        #region Protected Method

        /// <summary>
        /// Disposes the designer components, including imageList1, when called with disposing true.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Designer layout. FormScanParentContainer_KeyPress is attached to the scan status
        /// control's KeyPressEvent and KeyPress and to the form's KeyPress. The three read-only
        /// text boxes send focus back to that control when entered.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormScanParentContainer));
            this.panel3 = new System.Windows.Forms.Panel();
            this.scanStatusControl1 = new ZALDETIA.SchedulerNET.ScanStatusControl();
            this.pictureBox1 = new System.Windows.Forms.PictureBox();
            this.txtNewParent = new System.Windows.Forms.TextBox();
            this.label2 = new System.Windows.Forms.Label();
            this.txtContainerCode = new System.Windows.Forms.TextBox();
            this.txtOldParent = new System.Windows.Forms.TextBox();
            this.label1 = new System.Windows.Forms.Label();
            this.lblChoiceInfo = new System.Windows.Forms.Label();
            this.imageList1 = new System.Windows.Forms.ImageList(this.components);
            this.panel4 = new System.Windows.Forms.Panel();
            this.linkName = new System.Windows.Forms.LinkLabel();
            this.panel3.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).BeginInit();
            this.panel4.SuspendLayout();
            this.SuspendLayout();
            // 
            // panel3
            // 
            this.panel3.BackColor = System.Drawing.Color.White;
            this.panel3.Controls.Add(this.scanStatusControl1);
            this.panel3.Location = new System.Drawing.Point(0, 24);
            this.panel3.Name = "panel3";
            this.panel3.Size = new System.Drawing.Size(658, 80);
            this.panel3.TabIndex = 1;
            // 
            // scanStatusControl1
            // 
            this.scanStatusControl1.BackColor = System.Drawing.Color.White;
            this.scanStatusControl1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.scanStatusControl1.InputBoxLeft = 53;
            this.scanStatusControl1.Location = new System.Drawing.Point(0, 0);
            this.scanStatusControl1.Name = "scanStatusControl1";
            this.scanStatusControl1.Size = new System.Drawing.Size(658, 80);
            this.scanStatusControl1.StatusInputLabelLeft = 8;
            this.scanStatusControl1.TabIndex = 2;
            this.scanStatusControl1.KeyPressEvent += new System.Windows.Forms.KeyPressEventHandler(this.FormScanParentContainer_KeyPress);
            this.scanStatusControl1.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.FormScanParentContainer_KeyPress);
            // 
            // pictureBox1
            // 
            this.pictureBox1.Location = new System.Drawing.Point(472, 120);
            this.pictureBox1.Name = "pictureBox1";
            this.pictureBox1.Size = new System.Drawing.Size(160, 160);
            this.pictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize;
            this.pictureBox1.TabIndex = 135;
            this.pictureBox1.TabStop = false;
            // 
            // txtNewParent
            // 
            this.txtNewParent.Location = new System.Drawing.Point(208, 184);
            this.txtNewParent.MaxLength = 10;
            this.txtNewParent.Name = "txtNewParent";
            this.txtNewParent.ReadOnly = true;
            this.txtNewParent.Size = new System.Drawing.Size(176, 20);
            this.txtNewParent.TabIndex = 134;
            this.txtNewParent.Enter += new System.EventHandler(this.txtNewParent_Enter);
            // 
            // label2
            // 
            this.label2.Location = new System.Drawing.Point(24, 192);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(136, 23);
            this.label2.TabIndex = 133;
            this.label2.Text = "New Parent Container";
            // 
            // txtContainerCode
            // 
            this.txtContainerCode.Location = new System.Drawing.Point(208, 120);
            this.txtContainerCode.MaxLength = 50;
            this.txtContainerCode.Name = "txtContainerCode";
            this.txtContainerCode.ReadOnly = true;
            this.txtContainerCode.Size = new System.Drawing.Size(176, 20);
            this.txtContainerCode.TabIndex = 132;
            this.txtContainerCode.Enter += new System.EventHandler(this.txtContainerCode_Enter);
            // 
            // txtOldParent
            // 
            this.txtOldParent.Location = new System.Drawing.Point(208, 152);
            this.txtOldParent.MaxLength = 10;
            this.txtOldParent.Name = "txtOldParent";
            this.txtOldParent.ReadOnly = true;
            this.txtOldParent.Size = new System.Drawing.Size(176, 20);
            this.txtOldParent.TabIndex = 131;
            this.txtOldParent.Enter += new System.EventHandler(this.txtOldParent_Enter);
            // 
            // label1
            // 
            this.label1.Location = new System.Drawing.Point(24, 160);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(136, 23);
            this.label1.TabIndex = 130;
            this.label1.Text = "Old Parent Container";
            // 
            // lblChoiceInfo
            // 
            this.lblChoiceInfo.Location = new System.Drawing.Point(24, 128);
            this.lblChoiceInfo.Name = "lblChoiceInfo";
            this.lblChoiceInfo.Size = new System.Drawing.Size(136, 23);
            this.lblChoiceInfo.TabIndex = 129;
            this.lblChoiceInfo.Text = "Container Code:";
            // 
            // imageList1
            // 
            this.imageList1.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList1.ImageStream")));
            this.imageList1.TransparentColor = System.Drawing.Color.Transparent;
            this.imageList1.Images.SetKeyName(0, "");
            // 
            // panel4
            // 
            this.panel4.BackColor = System.Drawing.Color.Green;
            this.panel4.Controls.Add(this.linkName);
            this.panel4.Dock = System.Windows.Forms.DockStyle.Top;
            this.panel4.Location = new System.Drawing.Point(0, 0);
            this.panel4.Name = "panel4";
            this.panel4.Size = new System.Drawing.Size(658, 24);
            this.panel4.TabIndex = 136;
            // 
            // linkName
            // 
            this.linkName.AutoSize = true;
            this.linkName.LinkColor = System.Drawing.Color.Blue;
            this.linkName.Location = new System.Drawing.Point(8, 5);
            this.linkName.Name = "linkName";
            this.linkName.Size = new System.Drawing.Size(77, 13);
            this.linkName.TabIndex = 0;
            this.linkName.TabStop = true;
            this.linkName.Text = "New Container";
            this.linkName.Visible = false;
            this.linkName.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.linkName_LinkClicked);
            // 
            // FormScanParentContainer
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.White;
            this.ClientSize = new System.Drawing.Size(658, 296);
            this.Controls.Add(this.panel4);
            this.Controls.Add(this.pictureBox1);
            this.Controls.Add(this.txtNewParent);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.txtContainerCode);
            this.Controls.Add(this.txtOldParent);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.lblChoiceInfo);
            this.Controls.Add(this.panel3);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormScanParentContainer";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Scan Container into New Parent Container";
            this.Activated += new System.EventHandler(this.FormScanParentContainer_Activated);
            this.Deactivate += new System.EventHandler(this.FormScanParentContainer_Deactivate);
            this.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.FormScanParentContainer_KeyPress);
            this.panel3.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).EndInit();
            this.panel4.ResumeLayout(false);
            this.panel4.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        #region Initialize

        /// <summary>
        /// Initializes the form
        /// </summary>
        /// <param name="oConfig"></param>
        /// <param name="AppObject"></param>
        /// <param name="DataAccess"></param>
        public void Initialize(SchedulerConfiguration oConfig, ZALDETIA.ApplicationObject.clsApplicationObject AppObject, BaseDataAccess DataAccess)
        {
            // Must run before any key is handled: the key handler reads m_oDataAccess and
            // m_sInput, and m_clsAppObj supplies the user ID for container transactions.
            m_oDataAccess = DataAccess;
            m_clsAppObj = AppObject;
            this.m_sInput = string.Empty;

            // Hooking GrabFocus lets the status control pull keyboard focus back to itself.
            InitializeCustomEvents();
            this.Focus();
        }

        /// <summary>
        /// Attaches control events
        /// </summary>
        private void InitializeCustomEvents()
        {
            scanStatusControl1.GrabFocus += new OnGrabFocusHandler(OnGrabFocus);
        }

        /// <summary>
        /// Casts focus to status control
        /// </summary>
        private void OnGrabFocus()
        {
            scanStatusControl1.Focus();
        }
        #endregion

        /// <summary>
        /// Handler for when form is activated
        /// </summary>
        /// <param name="sender">object that triggered the event</param>
        /// <param name="e">info about what happened</param>
        private void FormScanParentContainer_Activated(object sender, EventArgs e)
        {
            // The status text follows the current step, so reactivating the form partway through a
            // move still prompts for the new parent.
            scanStatusControl1.UpdateInputLabel("Ready to entry");
            if (this.m_iCtrSequence == 0)
            {
                scanStatusControl1.UpdateFormStatusLabel("Ready to scan Container Code");
            }
            else
            {
                scanStatusControl1.UpdateFormStatusLabel("Ready to scan New Parent Container");
            }
            scanStatusControl1.UpdateFormStatusPanelColor(Color.Green);
        }

        /// <summary>
        /// Handle for when form is deactivated
        /// </summary>
        /// <param name="sender">object that triggered the event</param>
        /// <param name="e">info about what happened</param>
        private void FormScanParentContainer_Deactivate(object sender, EventArgs e)
        {
            // Losing activation turns the form status red, because keystrokes no longer reach the
            // handler.
            scanStatusControl1.UpdateFormStatusLabel("Unable to scan, click on form to activate");
            scanStatusControl1.UpdateFormStatusPanelColor(Color.Red);
        }

        private void FormScanParentContainer_KeyPress(object sender, KeyPressEventArgs e)
        {
            // If Key pressed is Enter
            if (e.KeyChar == '\r')
            {
                // Enter commits m_sInput. A wait cursor covers the database calls, and every path
                // out of this branch restores the default cursor.
                this.Cursor = Cursors.WaitCursor;
                scanStatusControl1.UpdateInputLabel(m_sInput);

                // An existing but inactive container is rejected before either step, so an
                // inactive code can be neither the container moved nor the new parent. An unknown
                // code passes this check and is handled by the step logic.
                Container existedContainer = m_oDataAccess.GetContainerByCode(m_sInput);
                if (existedContainer != null && !existedContainer.IsActive)
                {
                    this.scanStatusControl1.UpdateScanStatusLabel("Container " + m_sInput + " has been inactive");
                    this.scanStatusControl1.UpdateScanStatusPanelColor(Color.Red);
                    // Images[0] is the error picture shown beside the fields on every rejection;
                    // success clears it.
                    this.pictureBox1.Image = this.imageList1.Images[0];
                    if (m_oDataAccess.SchedulerConfiguration.ErrorBeep)
                    {
                        Scanning.MessageBeep(ZALDETIA.SchedulerNET.Properties.Resources.Warning);
                    }
                    m_sInput = String.Empty;
                    this.Cursor = Cursors.Default;
                    return;
                }

                switch (m_iCtrSequence)
                {
                    // Step 0 resolves the scanned code. The input is quote-escaped for the SQL
                    // lookup, and a result of 0 is treated as no matching container.
                    case 0:
                        // Check if the label that has been scanned is a container or not.
                        int iLoc = m_oDataAccess.GetLocationOrContainer(SQLHelper.MakeSQLStatementSafeQuotesAllowed(m_sInput), false, false);

                        if (iLoc != 0)
                        {
                            // Loads the full container and shows its code and current parent, so
                            // step 1 can compare the next scan against the old parent.
                            m_oContainer = m_oDataAccess.GetContainer(iLoc);
                            txtContainerCode.Text = m_oContainer.ContainerCode;
                            txtOldParent.Text = m_oContainer.ParentContainerCode;
                            scanStatusControl1.UpdateScanStatusLabel("Reading input...");
                            scanStatusControl1.UpdateFormStatusLabel("Ready to scan New Parent");
                            scanStatusControl1.UpdateInputLabel("Ready to entry");
                            pictureBox1.Image = null;
                            m_sInput = string.Empty;
                            // Moves to step 1 and shows the link that lets the user abandon this
                            // container.
                            m_iCtrSequence++;
                            linkName.Visible = true;
                        }
                        else
                        {
                            scanStatusControl1.UpdateScanStatusPanelColor(Color.Red);
                            scanStatusControl1.UpdateScanStatusLabel("Container Code " + m_sInput + " does not exist");
                            m_sInput = string.Empty;
                            scanStatusControl1.UpdateInputLabel("Ready to entry");
                            pictureBox1.Image = imageList1.Images[0];
                            if (m_oDataAccess.SchedulerConfiguration.ErrorBeep)
                            {
                                Scanning.MessageBeep(ZALDETIA.SchedulerNET.Properties.Resources.Warning);
                            }
                            // On failure the form stays in step 0, and the user rescans the
                            // container code.
                            this.scanStatusControl1.Focus();
                        }
                        break;
                    // Step 1: the scanned code is the new parent.
                    case 1:
                        // The comparison trims and ignores case. For example, scanning " box1 "
                        // while the old parent shows "BOX1" is refused as the same parent.
                        if (m_sInput.Trim().ToLower() != this.txtOldParent.Text.Trim().ToLower())
                        {
                            Container existingContainer = m_oDataAccess.GetContainerByCode(m_sInput);
                            if (existingContainer != null)
                            {
                                List<ContainerWithQuantity> oldContainerAndParent = new List<ContainerWithQuantity>();
                                List<ContainerWithQuantity> newContainerAndParent = new List<ContainerWithQuantity>();
                                List<ContainerWithQuantity> originalNewContainerAndParent = new List<ContainerWithQuantity>();
                                List<ContainerWithQuantity> moveNewContainerAndParent = new List<ContainerWithQuantity>();
                                // Snapshot of the container before any change. m_oContainer is
                                // changed below, so the snapshot keeps the old parent ID, the
                                // container ID and the code for the item update and the
                                // transaction titles.
                                ContainerWithQuantity originalContainer = m_oContainer.Clone() as ContainerWithQuantity;

                                int originalParentContainerID = originalContainer.ParentContainerID;
                                // Both parents are loaded before the move so that their ancestor
                                // chains can be captured as the before state of each side.
                                ContainerWithQuantity oldParent = m_oDataAccess.GetContainer(originalParentContainerID, true);
                                ContainerWithQuantity newParent = m_oDataAccess.GetContainer(existingContainer.ContainerID, true);

                                if (oldParent != null)
                                {
                                    // Old side's chain: the result of GetContainerAndAllParents
                                    // for the old parent's parent, with the old parent itself
                                    // appended last.
                                    oldContainerAndParent = m_oDataAccess.GetContainerAndAllParents(oldParent.ParentContainerID);
                                    oldContainerAndParent.Add(oldParent);
                                }

                                if (newParent != null)
                                {
                                    originalNewContainerAndParent = m_oDataAccess.GetContainerAndAllParents(newParent.ParentContainerID);
                                    originalNewContainerAndParent.Add(newParent);
                                }

                                //Checking if the New Parent Container is the same on the Container itself
                                if (originalContainer.ContainerID == existingContainer.ContainerID)
                                {
                                    this.scanStatusControl1.UpdateScanStatusPanelColor(Color.Red);
                                    this.scanStatusControl1.UpdateScanStatusLabel(m_oContainer.ContainerCode + " cannot be assigned as a parent of itself. Please input another parent container.");
                                    this.scanStatusControl1.UpdateInputLabel("Ready to entry");
                                    this.pictureBox1.Image = imageList1.Images[0];
                                    if (this.m_oDataAccess.SchedulerConfiguration.ErrorBeep)
                                    {
                                        Scanning.MessageBeep(ZALDETIA.SchedulerNET.Properties.Resources.Warning);
                                    }
                                    m_sInput = String.Empty;
                                    this.scanStatusControl1.Focus();
                                }
                                //Checking if the New Parent Container is a child of Container
                                else if (originalNewContainerAndParent.Any(x => x.ParentContainerID == originalContainer.ContainerID))
                                {
                                    // The check above stops cycles. The list holds the new parent
                                    // and the chain built from its parent, so a member whose
                                    // parent is the moving container means the new parent sits
                                    // beneath it. For example, if A holds B and B holds C, moving
                                    // A into C matches B, whose parent is A.
                                    this.scanStatusControl1.UpdateScanStatusPanelColor(Color.Red);
                                    this.scanStatusControl1.UpdateScanStatusLabel("New parent container is a child of " + m_oContainer.ContainerCode + ". Please input another parent container.");
                                    this.scanStatusControl1.UpdateInputLabel("Ready to entry");
                                    this.pictureBox1.Image = imageList1.Images[0];
                                    if (this.m_oDataAccess.SchedulerConfiguration.ErrorBeep)
                                    {
                                        Scanning.MessageBeep(ZALDETIA.SchedulerNET.Properties.Resources.Warning);
                                    }
                                    m_sInput = String.Empty;
                                    this.scanStatusControl1.Focus();
                                }
                                else
                                {
                                    // The transaction must be created before m_oContainer's parent
                                    // and location change. It records the current parent and
                                    // location as the previous ones and compares the locations to
                                    // choose its title.
                                    string title = this.CreateContainerTransaction(newParent);
                                    // The moved container takes the new parent's location as well
                                    // as its parent ID.
                                    m_oContainer.ParentContainerID = existingContainer.ContainerID;
                                    m_oContainer.LocationID = existingContainer.LocationID;
                                    this.m_oDataAccess.SaveContainer(m_oContainer);
                                    // If the new parent's code is empty, the box shows NOT FOUND
                                    // and the item update and bubbling are skipped, although the
                                    // container has already been saved above.
                                    if (existingContainer.ContainerCode != String.Empty)
                                    {
                                        txtNewParent.Text = existingContainer.ContainerCode;
                                        // Passes the old parent ID from the snapshot, since
                                        // m_oContainer now carries the new parent.
                                        m_oDataAccess.UpdateContainerItemID(originalContainer.ParentContainerID, originalContainer.ContainerID, originalContainer.ContainerCode, existingContainer.ContainerID);

                                        // Both parents are reloaded after the save to build the
                                        // after-state chains for each side.
                                        oldParent = m_oDataAccess.GetContainer(originalContainer.ParentContainerID, true);
                                        newParent = m_oDataAccess.GetContainer(existingContainer.ContainerID, true);

                                        //Rebubbling for container transaction
                                        if (oldParent != null)
                                        {
                                            moveNewContainerAndParent = m_oDataAccess.GetContainerAndAllParents(oldParent.ParentContainerID);
                                            moveNewContainerAndParent.Add(oldParent);
                                        }

                                        if (newParent != null)
                                        {
                                            newContainerAndParent = m_oDataAccess.GetContainerAndAllParents(newParent.ParentContainerID);
                                            newContainerAndParent.Add(newParent);
                                        }

                                        // CreateContainerTransaction returns one of two non-empty
                                        // titles, so this runs whenever the new parent has a code.
                                        // The Out entry pairs the old side's before and after
                                        // chains, and the In entry pairs the new side's. For
                                        // example, a title T and code C1 give "T (C1 - Out)" and
                                        // "T (C1 - In)".
                                        if (title.Length > 0)
                                        {
                                            m_oDataAccess.BubbleUpContainerTransaction(0, title + " (" + originalContainer.ContainerCode + " - Out)", oldContainerAndParent, moveNewContainerAndParent);
                                            m_oDataAccess.BubbleUpContainerTransaction(0, title + " (" + originalContainer.ContainerCode + " - In)", originalNewContainerAndParent, newContainerAndParent);
                                            if (m_oDataAccess.SchedulerConfiguration.ErrorBeep)
                                            {
                                                // The success beep is also governed by the ErrorBeep
                                                // setting.
                                                Scanning.MessageBeep(ZALDETIA.SchedulerNET.Properties.Resources.Ok);
                                            }
                                        }
                                    }
                                    else
                                    {
                                        txtNewParent.Text = "NOT FOUND";
                                    }
                                    // Success returns to step 0 but leaves the text boxes filled
                                    // until the next keystroke in step 0 clears them.
                                    scanStatusControl1.UpdateFormStatusLabel("Ready to scan Container Code");
                                    scanStatusControl1.UpdateScanStatusLabel("Reading input...");
                                    scanStatusControl1.UpdateInputLabel("Ready to entry");
                                    pictureBox1.Image = null;
                                    m_iCtrSequence = 0;
                                    m_oContainer = null;
                                    scanStatusControl1.Focus();
                                    m_sInput = string.Empty;
                                }
                            }
                            else
                            {
                                // Unknown parent code: the form stays in step 1 so the user can
                                // scan another parent.
                                this.scanStatusControl1.UpdateScanStatusPanelColor(Color.Red);
                                this.scanStatusControl1.UpdateScanStatusLabel("Parent Container Code " + m_sInput + " does not exist");
                                m_sInput = String.Empty;
                                this.scanStatusControl1.UpdateInputLabel("Ready to entry");
                                this.pictureBox1.Image = this.imageList1.Images[0];
                                if (this.m_oDataAccess.SchedulerConfiguration.ErrorBeep)
                                {
                                    Scanning.MessageBeep(ZALDETIA.SchedulerNET.Properties.Resources.Warning);
                                }
                                this.scanStatusControl1.Focus();
                            }
                        }
                        else
                        {
                            // The scanned parent is the current one, so nothing is saved and the
                            // step stays at 1.
                            m_sInput = String.Empty;
                            this.scanStatusControl1.UpdateScanStatusPanelColor(Color.Red);
                            this.scanStatusControl1.UpdateScanStatusLabel("New Parent Container is the same as Old Parent Container");
                            this.scanStatusControl1.UpdateInputLabel("Ready to entry");
                            this.pictureBox1.Image = this.imageList1.Images[0];
                            if (this.m_oDataAccess.SchedulerConfiguration.ErrorBeep)
                            {
                                Scanning.MessageBeep(ZALDETIA.SchedulerNET.Properties.Resources.Warning);
                            }
                            this.scanStatusControl1.Focus();
                        }
                        break;
                }
                this.Cursor = Cursors.Default;
            }
            //Controlling what can be entered into textbox
            else
            {
                // Backspace (char 8) removes the last character, other control characters are
                // ignored, and anything else is appended. For example, typing A, B, then backspace
                // leaves "A".
                if (Char.IsControl(e.KeyChar))
                {
                    if ((e.KeyChar == (char)8) && (m_sInput.Length > 0))
                    {
                        m_sInput = m_sInput.Remove(m_sInput.Length - 1, 1);
                    }
                }
                else
                {
                    m_sInput += e.KeyChar.ToString();
                }
                scanStatusControl1.UpdateScanStatusLabel("Reading input...");
                // In step 0, the first keystroke of a new code clears the previous move's results
                // from the text boxes.
                if (this.m_iCtrSequence == 0)
                {
                    scanStatusControl1.UpdateFormStatusLabel("Ready to scan Container Code");
                    txtOldParent.Text = "";
                    txtNewParent.Text = "";
                    txtContainerCode.Text = "";
                }
                else
                {
                    scanStatusControl1.UpdateFormStatusLabel("Ready to scan New Parent Container");
                }
                // Any keystroke clears the red error state left by the last Enter.
                scanStatusControl1.UpdateScanStatusPanelColor(Color.White);
                pictureBox1.Image = null;
            }
        }

		/// <summary>
		/// Creates a container transaction for container transfers and returns the title of the transaction.
		/// </summary>
		/// <param name="container">Container to be transferred.</param>
		/// <returns>Title of the transaction.</returns>
		private string CreateContainerTransaction(ContainerWithQuantity container)
		{
            // Records the move as a transaction. The on-hand quantity is set to the same value
            // before and after, since moving a container leaves its contents unchanged.
            ContainerTransaction newContainerTran = new ContainerTransaction();
            newContainerTran.UserID = m_clsAppObj.User.UserID;
            // Each transaction gets a fresh random MachineID.
            newContainerTran.MachineID = Guid.NewGuid();
            newContainerTran.ContainerID = m_oContainer.ContainerID;
            newContainerTran.ContainerType = m_oContainer.ContainerTypeID;
            newContainerTran.Title = "";
            newContainerTran.Message = "";
            // Precondition: m_oContainer still holds the parent and location from before the move,
            // so these fields describe where it came from.
            newContainerTran.PrevOnHandQuantity = this.CountOnHandQuantity(m_oDataAccess.GetAllItemsForContainer(m_oContainer.ContainerID));
            newContainerTran.OnHandQuantity = newContainerTran.PrevOnHandQuantity;
            newContainerTran.PrevParentContainerID = m_oContainer.ParentContainerID;
            newContainerTran.ParentContainerID = container.ContainerID;
            // Branch fields are filled only when the locations differ, and the title records which
            // kind of transfer took place.
            if (m_oContainer.LocationID != container.LocationID)
            {
                newContainerTran.PrevParentBranchID = m_oContainer.LocationID;
                newContainerTran.ParentBranchID = container.LocationID;
                newContainerTran.Title = "Parent Container and Branch Transfer (Scan)";
            }
            else
            {
                newContainerTran.Title = "Parent Container Transfer (Scan)";
            }
            m_oDataAccess.SaveContainerTransaction(newContainerTran);
			return newContainerTran.Title;
		}


		/// <summary>
		/// Count the total onhand qty in all envelopes, and pkgs in this container
		/// </summary>
		/// <param name="ItemContainers">List of Item Containers contained in this Container</param>
		/// <returns>Total qty onhand</returns>
		private double CountOnHandQuantity(List<ItemContainer> ItemContainers)
		{
			// Sums the on-hand quantity over the container's items. Nested containers add their
			// own total from the data layer, and other items add their QtyOnHand. For example, an
			// envelope of 5 plus a nested container totalling 12 gives 17; an empty list gives 0.
			double qty = 0;
			for (int i = 0; i < ItemContainers.Count; i++)
			{	
				ItemContainer itemCont = ItemContainers[i];
				if (itemCont.ItemType == ItemTypeInventoryTransfer.Container)
				{
					qty += m_oDataAccess.GetTotalQuantityOnHandOfContainer(itemCont.ItemID);
				}
				else
				{
					qty += itemCont.QtyOnHand;
				}
			}
			return qty;
		}

        private void txtContainerCode_Enter(object sender, EventArgs e)
        {
            // The read-only text boxes never keep focus. Entering any of them hands focus back to
            // the scan control, so scanner keystrokes keep reaching the handler.
            scanStatusControl1.Focus();
        }

        private void txtOldParent_Enter(object sender, EventArgs e)
        {
            scanStatusControl1.Focus();
        }

        private void txtNewParent_Enter(object sender, EventArgs e)
        {
            scanStatusControl1.Focus();
        }

        private void linkName_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            // Abandons the current move and restores the step-0 state without changing any data.
            // The link is made visible only after step 0 succeeds.
            linkName.Visible = false;
            txtContainerCode.Text = "";
            txtNewParent.Text = "";
            txtOldParent.Text = "";
            m_iCtrSequence = 0;
            m_oContainer = null;
            m_sInput = "";
            scanStatusControl1.UpdateInputLabel("Ready to entry");
            scanStatusControl1.UpdateScanStatusLabel("Reading input...");
            scanStatusControl1.UpdateFormStatusLabel("Ready to scan Container Code");
            scanStatusControl1.UpdateFormStatusPanelColor(Color.Green);
            scanStatusControl1.UpdateScanStatusPanelColor(Color.White);
            pictureBox1.Image = null;
        }
    }
}
