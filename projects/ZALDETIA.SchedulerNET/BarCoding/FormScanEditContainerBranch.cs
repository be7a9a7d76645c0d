/*
 * Moves a scanned container to another branch, taking barcode-scanner input as keystrokes into a
 * Windows form. Characters build up in a buffer until Enter, and a two-step counter decides how
 * that buffer is read: first as a container code, then as a branch name. When a container is found
 * and an existing, different branch is scanned, the form saves a branch-transfer transaction and
 * points the container at the new branch. If its parent container is in another location, it is
 * detached from that parent; the container is saved and a transaction is passed up the old parent
 * chain. Initialize must run before any scan, because the key handler relies on the data-access
 * object it stores.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using ZALDETIA.ApplicationObject;
using TormeVex;
using ZALDETIA.InventoryManager;
using ZALDETIA.SchedulerNET;


namespace ZALDETIA.SchedulerNET.BarCoding
{
    using Branch = ZALDETIA.InventoryManager.Branch;
    /// <summary>
    /// Summary description for FormScanEditContainerBranch.
    /// </summary>
    public class FormScanEditContainerBranch : System.Windows.Forms.Form
    {
        /// <summary>
        /// Built in the constructor rather than the designer; F1 or the title-bar help button opens
        /// the scan-to-branch topic in the compiled help file.
        /// </summary>
        private System.Windows.Forms.HelpProvider hpHelpProvider;
        private const string HELP_FILE_NAME = "CalnoVio.chm";
        private const string HELP_FILE_TOPIC = "CalnoVio/Barcoding_Module/Scan_to_New_Branch_Form.htm";

        /// <summary>
        /// Characters received since the last Enter; every path through the Enter branch clears it,
        /// so each scan starts empty.
        /// </summary>
        private string m_sInput;
        /// <summary>
        /// 0 means a container code is expected and 1 means a branch name is expected; it starts at
        /// 0 and goes back to 0 only after a successful transfer.
        /// </summary>
        private int m_iCtrSequence;
        private clsApplicationObject m_clsAppObj;
        /// <summary>
        /// Set by a successful step-0 lookup and read in step 1 and in CreateContainerTransaction.
        /// </summary>
        private ContainerWithQuantity m_oContainer;
        /// <summary>
        /// Assigned in step 1 before CreateContainerTransaction runs, which reads its BranchID.
        /// </summary>
        private Branch m_oBranch;
        /// <summary>
        /// Stored by Initialize; the key handler dereferences it on every Enter, so scanning before
        /// Initialize would fail.
        /// </summary>
        private BaseDataAccess m_oDataAccess;

        private ScanStatusControl scanStatusControl1;
        private System.Windows.Forms.TextBox txtContainerCode;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Label lblChoiceInfo;
        private System.Windows.Forms.TextBox txtOldBranch;
        private System.Windows.Forms.TextBox txtNewBranch;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.PictureBox pictureBox1;
        private System.Windows.Forms.ImageList imageList1;
        private System.ComponentModel.IContainer components; //Required by Form Designer

        /// <summary>
        /// Constructor
        /// </summary>
        public FormScanEditContainerBranch()
        {
            InitializeComponent();

            hpHelpProvider = new HelpProvider();
            // The title-bar help button only appears because the designer turns off both the
            // maximize and minimize boxes.
            this.HelpButton = true;
            hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
            hpHelpProvider.SetHelpKeyword(this, FormScanEditContainerBranch.HELP_FILE_TOPIC);
            hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
            hpHelpProvider.SetShowHelp(this, true);
        }
        /// <summary>
        /// Clean up resources being used
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            // Only an explicit Dispose call releases the designer container, which owns the image
            // list.
            if ( disposing )
            {
                if (components != null) 
                {
                    components.Dispose();
                }
            }
            base.Dispose( disposing );
        }

        #region Windows Form Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormScanEditContainerBranch));
            this.scanStatusControl1 = new ScanStatusControl();
            this.txtContainerCode = new System.Windows.Forms.TextBox();
            this.txtOldBranch = new System.Windows.Forms.TextBox();
            this.label1 = new System.Windows.Forms.Label();
            this.lblChoiceInfo = new System.Windows.Forms.Label();
            this.txtNewBranch = new System.Windows.Forms.TextBox();
            this.label2 = new System.Windows.Forms.Label();
            this.pictureBox1 = new System.Windows.Forms.PictureBox();
            this.imageList1 = new System.Windows.Forms.ImageList(this.components);
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).BeginInit();
            this.SuspendLayout();
            // 
            // scanStatusControl1
            // 
            this.scanStatusControl1.InputBoxLeft = 53;
            this.scanStatusControl1.Location = new System.Drawing.Point(0, 0);
            this.scanStatusControl1.Name = "scanStatusControl1";
            this.scanStatusControl1.Size = new System.Drawing.Size(672, 80);
            this.scanStatusControl1.StatusInputLabelLeft = 8;
            this.scanStatusControl1.TabIndex = 2;
            this.scanStatusControl1.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.FormScanEditContainerBranch_KeyPress);
            this.scanStatusControl1.KeyPressEvent += new System.Windows.Forms.KeyPressEventHandler(this.FormScanEditContainerBranch_KeyPress);
            // 
            // txtContainerCode
            // 
            this.txtContainerCode.Location = new System.Drawing.Point(200, 96);
            this.txtContainerCode.MaxLength = 50;
            this.txtContainerCode.Name = "txtContainerCode";
            this.txtContainerCode.ReadOnly = true;
            this.txtContainerCode.Size = new System.Drawing.Size(176, 20);
            this.txtContainerCode.TabIndex = 125;
            // 
            // txtOldBranch
            // 
            this.txtOldBranch.Location = new System.Drawing.Point(200, 128);
            this.txtOldBranch.MaxLength = 10;
            this.txtOldBranch.Name = "txtOldBranch";
            this.txtOldBranch.ReadOnly = true;
            this.txtOldBranch.Size = new System.Drawing.Size(176, 20);
            this.txtOldBranch.TabIndex = 124;
            // 
            // label1
            // 
            this.label1.Location = new System.Drawing.Point(16, 136);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(112, 23);
            this.label1.TabIndex = 123;
            this.label1.Text = "Old Branch";
            // 
            // lblChoiceInfo
            // 
            this.lblChoiceInfo.Location = new System.Drawing.Point(16, 104);
            this.lblChoiceInfo.Name = "lblChoiceInfo";
            this.lblChoiceInfo.Size = new System.Drawing.Size(112, 23);
            this.lblChoiceInfo.TabIndex = 122;
            this.lblChoiceInfo.Text = "Container Code:";
            // 
            // txtNewBranch
            // 
            this.txtNewBranch.Location = new System.Drawing.Point(200, 160);
            this.txtNewBranch.MaxLength = 10;
            this.txtNewBranch.Name = "txtNewBranch";
            this.txtNewBranch.ReadOnly = true;
            this.txtNewBranch.Size = new System.Drawing.Size(176, 20);
            this.txtNewBranch.TabIndex = 127;
            // 
            // label2
            // 
            this.label2.Location = new System.Drawing.Point(16, 168);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(112, 23);
            this.label2.TabIndex = 126;
            this.label2.Text = "New Branch";
            // 
            // pictureBox1
            // 
            this.pictureBox1.Location = new System.Drawing.Point(464, 96);
            this.pictureBox1.Name = "pictureBox1";
            this.pictureBox1.Size = new System.Drawing.Size(160, 160);
            this.pictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize;
            this.pictureBox1.TabIndex = 128;
            this.pictureBox1.TabStop = false;
            // 
            // imageList1
            // 
            this.imageList1.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList1.ImageStream")));
            this.imageList1.TransparentColor = System.Drawing.Color.Transparent;
            this.imageList1.Images.SetKeyName(0, "");
            // 
            // FormScanEditContainerBranch
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.White;
            this.ClientSize = new System.Drawing.Size(664, 294);
            this.Controls.Add(this.pictureBox1);
            this.Controls.Add(this.txtNewBranch);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.txtContainerCode);
            this.Controls.Add(this.txtOldBranch);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.lblChoiceInfo);
            this.Controls.Add(this.scanStatusControl1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormScanEditContainerBranch";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Scan to New Branch";
            this.Activated += new System.EventHandler(this.FormScanEditContainerBranch_Activated);
            this.Deactivate += new System.EventHandler(this.FormScanEditContainerBranch_Deactivate);
            this.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.FormScanEditContainerBranch_KeyPress);
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion

        /// <summary>
        /// Initialize variable and objects associated with the Form
        /// </summary>
        /// <param name="oConfig">The volatile object created when the user successfully log on.</param>
        /// <param name="AppObject">This Object consist of properties and methods common across a specific applications which contains only user specific data</param>
        /// <param name="DataAccess">This object contains properties and methods common across all applications which holds login data plus other information</param>
        public void Initialize(SchedulerConfiguration oConfig, ZALDETIA.ApplicationObject.clsApplicationObject AppObject, BaseDataAccess DataAccess)
        {
            m_clsAppObj = AppObject;
            m_sInput = String.Empty;
            m_oDataAccess = DataAccess;

            // Connects the scan control's GrabFocus event so focus keeps returning to the input
            // control.
            InitializeCustomEvents();
            
            this.Focus();
        }
        /// <summary>
        /// Initialize events
        /// </summary>
        private void InitializeCustomEvents()
        {
            scanStatusControl1.GrabFocus += new OnGrabFocusHandler(OnGrabFocus);
        }
        private void OnGrabFocus()
        {
            // Keystrokes must reach the scan control, whose KeyPress events the designer routes to
            // FormScanEditContainerBranch_KeyPress.
            scanStatusControl1.Focus();
        }
        ///<summary>
        ///Event triggerred when form is activated.
        ///</summary>
        private void FormScanEditContainerBranch_Activated(object sender, EventArgs e)
        {
            scanStatusControl1.UpdateInputLabel("Ready to entry");
            // The status text follows the step, so a half-finished transfer resumes at the branch
            // prompt after the form regains focus.
            if (m_iCtrSequence == 0)
            {
                scanStatusControl1.UpdateFormStatusLabel("Ready to scan Container Code");
            }
            else
            {
                scanStatusControl1.UpdateFormStatusLabel("Ready to scan New Container Branch");
            }
            scanStatusControl1.UpdateFormStatusPanelColor(Color.Green);
        }

        ///<summary>
        ///Event triggerred when form loses focus.
        ///</summary>
        private void FormScanEditContainerBranch_Deactivate(object sender, EventArgs e)
        {
            // Scanner keystrokes are lost while another window has focus, so the panel turns red
            // to warn the operator.
            scanStatusControl1.UpdateFormStatusLabel("Unable to scan, click on form to activate");
            scanStatusControl1.UpdateFormStatusPanelColor(Color.Red);
        }
        ///<summary>
        ///Event triggerred when user enter a character
        ///</summary>
        private void FormScanEditContainerBranch_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
        {
            //Check if enter key is pressed...
            if ( e.KeyChar == (char)13 )
            {	
                //process input/enter
                this.Cursor = Cursors.WaitCursor; 
                // Echoes the whole buffered scan before it is processed.
                scanStatusControl1.UpdateInputLabel(m_sInput);

                switch (m_iCtrSequence)
                {
                    case 0: // search for ContainerCode entered
                        // This lookup only rejects inactive containers; a null result falls
                        // through to the id lookup below, which reports the unknown code.
                        Container oContainer = m_oDataAccess.GetContainerByCode(m_sInput);
                        if (oContainer != null && !oContainer.IsActive)
                        {
                            scanStatusControl1.UpdateScanStatusLabel("Container " + m_sInput + " has been inactive");
                            scanStatusControl1.UpdateScanStatusPanelColor(Color.Red);
                            // Image 0 of the image list is the error picture used by every failure
                            // path.
                            pictureBox1.Image = imageList1.Images[0];
                            if (m_oDataAccess.SchedulerConfiguration.ErrorBeep)
                            {
                                // The warning sound plays only when the ErrorBeep setting is on.
                                Scanning.MessageBeep(Properties.Resources.Warning);
                            }
                            m_sInput = String.Empty;
                            this.Cursor = Cursors.Default;
                            // Returning early skips the cursor reset at the end of the handler, so
                            // the cursor is restored just above; the sequence stays 0.
                            return;
                        }
                        // The input is quote-escaped before the lookup, and a returned id of 0 is
                        // treated as "not found".
                        int iContainerId = m_oDataAccess.GetLocationOrContainer(SQLHelper.MakeSQLStatementSafeQuotesAllowed(m_sInput), false, false);
                        if (iContainerId != 0)
                        {
                            // Loads the full container with quantity data for step 1, then moves
                            // the sequence to 1 so the next Enter is read as a branch.
                            m_oContainer = m_oDataAccess.GetContainer(iContainerId);
                            txtContainerCode.Text = m_oContainer.ContainerCode;
                            txtOldBranch.Text = m_oContainer.BranchName;
                            scanStatusControl1.UpdateFormStatusLabel("Ready to scan New Branch");
                            scanStatusControl1.UpdateInputLabel("Ready to entry");
                            scanStatusControl1.UpdateScanStatusLabel("");
                            pictureBox1.Image = null;
                            m_sInput = String.Empty;
                            m_iCtrSequence++;
                        }
                        else
                        {
                            // An unknown code leaves the sequence at 0, so the next scan is again
                            // read as a container code.
                            scanStatusControl1.UpdateScanStatusPanelColor(Color.Red);
                            scanStatusControl1.UpdateScanStatusLabel("Container Code " + m_sInput + " does not exist");
                            m_sInput = String.Empty;
                            scanStatusControl1.UpdateInputLabel("Ready to entry");
                            pictureBox1.Image = imageList1.Images[0];
                            if (m_oDataAccess.SchedulerConfiguration.ErrorBeep)
                            {
                                Scanning.MessageBeep(Properties.Resources.Warning);
                            }
                            scanStatusControl1.Focus();                            
                        }
                        break;
                    case 1:
                        // A branch scan equal to the old branch is discarded: the sequence stays
                        // at 1 and no status or sound is given.
                        if (m_sInput.Trim() != txtOldBranch.Text.Trim())
                        {// search for Branch entered
                            // Looks up the branch by its trimmed name; a null result means no such
                            // branch.
                            m_oBranch = m_oDataAccess.GetParentBranchByName(SQLHelper.MakeSQLStatementSafeQuotesAllowed(m_sInput.Trim()), false);
                            if(m_oBranch != null)
                            {
                                txtNewBranch.Text = m_oBranch.BranchName;
                                //transfer branch
                                m_iCtrSequence = 0;
                                
                                //get Parent Container info before transferring
                                int iOldParentContainerID = m_oContainer.ParentContainerID;
                                // Snapshot of the parent chain before the move, so
                                // BubbleUpContainerTransaction can compare before and after.
                                List<ContainerWithQuantity> ContainersParentsBefore = m_oDataAccess.GetContainerAndAllParents(m_oContainer.ParentContainerID);

                                // Must run before LocationID is overwritten, because it reads the
                                // current LocationID as the previous branch; run afterwards, both
                                // ids would match and nothing would be saved.
                                string sTitle = CreateContainerTransaction();

                                // The new branch id becomes the container's location.
                                m_oContainer.LocationID = m_oBranch.BranchID;                                
                                //Get Old Parent container ID
                                int iPrevParentContainerID = 0;
                                // A container that had a parent is detached only when the parent's
                                // location differs from the new branch; the parent id is kept for
                                // UpdateContainerItemID.
                                if(m_oContainer.ParentContainerID != 0)
                                {//check if the container move with its parent
                                    ContainerWithQuantity oPrevParent = m_oDataAccess.GetContainer(m_oContainer.ParentContainerID);
                                    if (m_oContainer.LocationID != oPrevParent.LocationID)
                                    {
                                        iPrevParentContainerID =m_oContainer.ParentContainerID;
                                        m_oContainer.ParentContainerID = 0;
                                    }
                                }
                                // iPrevParentContainerID stays 0 when no detach happened, so
                                // UpdateContainerItemID gets 0 and the unchanged parent id.
                                m_oDataAccess.SaveContainer(m_oContainer);
                                m_oDataAccess.UpdateContainerItemID(iPrevParentContainerID, m_oContainer.ContainerID, m_oContainer.ContainerCode, m_oContainer.ParentContainerID);    
                                                                
                                // Remains empty when the container had no parent, so the
                                // after-list passed below is empty.
                                List<ContainerWithQuantity> ContainersParents = new List<ContainerWithQuantity>();
                                if (iOldParentContainerID != 0)
                                {//get Parent Container info of current container after transferring
                                    // Re-reads the old parent's chain, which no longer includes
                                    // the container if it was detached.
                                    ContainersParents = m_oDataAccess.GetContainerAndAllParents(iOldParentContainerID);
                                }
                                //Update Parent Container transaction
                                m_oDataAccess.BubbleUpContainerTransaction(0,
                                    sTitle + " (" + m_oContainer.ContainerCode + " - Out)",
                                    ContainersParentsBefore, ContainersParents);

                                // Resets the display for the next container; the sequence was
                                // already set back to 0 above.
                                scanStatusControl1.UpdateFormStatusLabel("Ready to scan Container Code");
                                scanStatusControl1.UpdateInputLabel("Ready to entry");
                                scanStatusControl1.UpdateScanStatusLabel("");
                                pictureBox1.Image = null;
                                m_sInput = String.Empty;
                                scanStatusControl1.Focus();
                                if (m_oDataAccess.SchedulerConfiguration.ErrorBeep)
                                {
                                    // The success sound is also controlled by the ErrorBeep
                                    // setting.
                                    Scanning.MessageBeep(Properties.Resources.Ok);
                                }
                            }
                            else
                            {
                                // An unknown branch keeps the sequence at 1 and keeps
                                // m_oContainer, so the operator can scan another branch for the
                                // same container.
                                scanStatusControl1.UpdateScanStatusPanelColor(Color.Red);
                                scanStatusControl1.UpdateScanStatusLabel("Branch name " + m_sInput + " does not exist");
                                m_sInput = String.Empty;
                                scanStatusControl1.UpdateInputLabel("Ready to entry");
                                pictureBox1.Image = imageList1.Images[0];
                                if (m_oDataAccess.SchedulerConfiguration.ErrorBeep)
                                {
                                    Scanning.MessageBeep(Properties.Resources.Warning);
                                }
                                scanStatusControl1.Focus();
                            }
                        }
                        else
                        {
                            m_sInput = String.Empty;
                        }
                        break;
                }
                // Restores the normal cursor after any processed Enter, including a discarded
                // same-branch scan.
                this.Cursor = Cursors.Arrow;
            }
            else // A character is read...
            {
                // Backspace is the only control character handled; any other one is dropped but
                // still refreshes the status display below.
                if( Char.IsControl(e.KeyChar) )
                { //not a hard return char
                    if( (e.KeyChar == (char)8) && (m_sInput.Length > 0) )
                    {//Backspace, delete last char					
                        // Removes the last character, for example "C10X" becomes "C10"; the length
                        // check makes backspace on an empty buffer do nothing.
                        m_sInput = m_sInput.Remove(m_sInput.Length-1, 1);
                    }
                }
                else
                {
                    // add character
                    m_sInput += e.KeyChar;
                }

                // While a new container code is being typed, the fields from the previous transfer
                // are cleared.
                if (m_iCtrSequence == 0)
                {
                    scanStatusControl1.UpdateScanStatusLabel("Reading input Container Code");
                    scanStatusControl1.UpdateFormStatusLabel("Ready to scan Container Code");
                    txtOldBranch.Text = "";
                    txtNewBranch.Text = "";
                    txtContainerCode.Text = "";
                }
                else
                {
                    scanStatusControl1.UpdateScanStatusLabel("Reading input New Branch");
                    scanStatusControl1.UpdateFormStatusLabel("Ready to scan New Branch");
                }
                // A white panel and no picture mean input is being read and no result is shown
                // yet.
                scanStatusControl1.UpdateScanStatusPanelColor(Color.White);
                pictureBox1.Image = null;
            }
        }

        /// <summary>
        /// Builds a transaction recording the container's branch change: its quantity and parent
        /// are written as unchanged, and only the branch fields differ. It is saved only when a
        /// title was set, that is when the old and new branch ids differ. The returned title,
        /// possibly empty, is the prefix of the parent-chain title: with title "Branch Transfer
        /// (Scan)" and code C100 the caller writes "Branch Transfer (Scan) (C100 - Out)".
        /// </summary>
        private string CreateContainerTransaction()
        {
            ContainerTransaction oCtransac = new ContainerTransaction();

            oCtransac.DateCreated = m_oDataAccess.GetDateAndTime();
            oCtransac.UserID = m_clsAppObj.User.UserID;
            // A new random Guid is generated for each transaction.
            oCtransac.MachineID = Guid.NewGuid();

            oCtransac.ContainerID = m_oContainer.ContainerID;
            oCtransac.ContainerType = m_oContainer.ContainerTypeID;
            oCtransac.Title = "";
            oCtransac.Message = "";

            // Previous and current on-hand quantities are the same because a branch move does not
            // change contents.
            oCtransac.PrevOnHandQuantity = CountOnHandQuantity(m_oDataAccess.GetAllItemsForContainer(m_oContainer.ContainerID));
            oCtransac.OnHandQuantity = oCtransac.PrevOnHandQuantity;

            // Read before the caller may detach the container, so this record always shows the
            // original parent id in both fields.
            oCtransac.PrevParentContainerID = m_oContainer.ParentContainerID;
            oCtransac.ParentContainerID = m_oContainer.ParentContainerID;
            oCtransac.PrevParentBranchID = m_oContainer.LocationID;
            oCtransac.ParentBranchID = m_oBranch.BranchID;

            // The comparison uses ids, while step 1 rejected the same branch by comparing names.
            if (oCtransac.PrevParentBranchID != oCtransac.ParentBranchID)
            {
                oCtransac.Title = "Branch Transfer (Scan)";
            }
            
            if (oCtransac.Title != "")
            {
                m_oDataAccess.SaveContainerTransaction(oCtransac);
            }
            return oCtransac.Title;
        }
        /// <summary>
        /// Count the number of On Hand Quantity of items from a specific container 
        /// </summary>
        /// <param name="ItemContainers">A list of Items</param>
        /// <returns>count of items quantity</returns>
        private double CountOnHandQuantity(List<ItemContainer> ItemContainers)
        {
            // Sums on-hand quantity over the container's entries; an empty list returns 0.
            double Quantity = 0;
            for (int iCtr = 0; iCtr < ItemContainers.Count; iCtr++)
            {
                ItemContainer oItemContainer = ItemContainers[iCtr];
                // Nested containers add the data-access total for that container, while other
                // entries add their own QtyOnHand; for example, an item with 3 plus a child
                // container totalling 5 gives 8.
                if (oItemContainer.ItemType == ItemTypeInventoryTransfer.Container)
                {//item is container
                    Quantity += m_oDataAccess.GetTotalQuantityOnHandOfContainer(oItemContainer.ItemID);
                }
                else
                {//items are not container (can be unserialized item, serialized item or tote)
                    Quantity += oItemContainer.QtyOnHand;
                }
            }
            return Quantity;
        }
    }
}
