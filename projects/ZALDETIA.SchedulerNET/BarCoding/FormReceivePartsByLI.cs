/*
 * Runs a two-stage receiving dialog in which key presses build an input buffer. Each Enter either
 * looks up a purchase order or, once an order is held in m_PurchaseOrderInfo, passes the text to
 * the details control as a line number. A null m_PurchaseOrderInfo means the form is waiting for
 * an order. StartScanPO returns the form to that stage; it is reached from the New PO button, a
 * configured reset text, a delimited scan, unchecking the continuous box, the details control's
 * variance event, and a successful line in non-continuous mode. A scan containing the configured
 * delimiter supplies order and line together in one Enter. The continuous setting is loaded in
 * Initialize and saved when the form closes.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using TormeVex;
using ZALDETIA.SchedulerNET.Properties;

namespace ZALDETIA.SchedulerNET.BarCoding
{
    public class FormReceivePartsByLI : System.Windows.Forms.Form
    {
        #region private members
        private HelpProvider hpHelpProvider;
        private const string HELP_FILE_NAME = "CalnoVio.chm";
        private const string HELP_FILE_TOPIC = "CalnoVio/Barcoding_Module/Scan_Purchased_Part_Received_by_Line.htm";
        /// <summary>
        /// Text gathered since the last handled Enter; a delimited scan replaces it first with the
        /// order part, then with the line part.
        /// </summary>
        private string m_sInput;
        private bool m_bClosing;
        /// <summary>
        /// The order being received. Null means the next Enter is read as an order number;
        /// non-null, including a NotApproved order, means it is read as a line number.
        /// </summary>
        private TormeVex.Scheduling.PurchaseOrderInfo m_PurchaseOrderInfo = null;
        private BaseDataAccess m_oDA;
        private SchedulerConfiguration m_oConfig;
        #endregion

        #region Public API
        public FormReceivePartsByLI()
        {
            //
            // Required for Windows Form Designer support
            //

            InitializeComponent();
            hpHelpProvider = new HelpProvider();
            this.HelpButton = true;
            hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
            hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
            hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
            hpHelpProvider.SetShowHelp(this, true);
        }

        /// <summary>
        /// Initializes the details control, empties the buffer and hooks events, then loads the
        /// saved continuous setting last, so a saved false raises CheckedChanged only after the
        /// details control is ready.
        /// </summary>
        public void Initialize(BaseDataAccess oDA, SchedulerConfiguration config, ZALDETIA.ApplicationObject.clsApplicationObject clsAppObject)
        {
            this.m_oDA = oDA;
            this.m_oConfig = config;
            this.specialOrderPartDetails1.Initialize(m_oDA, m_oConfig, clsAppObject);
            m_sInput = string.Empty;
            m_bClosing = false;
            InitializeCustomEvents();
            LoadPreference();
        }

        #endregion

        #region Private methods

        private void InitializeCustomEvents()
        {
            specialOrderPartDetails1.HideShowDetails(false);
            specialOrderPartDetails1.GrabFocus += new OnGrabFocusHandler(GrabFocus);
            // The details control's variance event sends the form back to the order stage.
            specialOrderPartDetails1.ClosePOWithVariance += new OnClosePOHandler(StartScanPO);
        }

        // If we found the purchase order but the status is canceled we will return 
        // false, which means don't attempt to move on to scanning the line item.
        private bool UpdateDetailsPurchaseOrder(TormeVex.Scheduling.PurchaseOrderInfo po)
        {
            // Details are shown for any found order except New, so a Cancelled order is displayed
            // even though false is returned below.
            if (po != null && po.Status != TormeVex.Scheduling.PurchasedPartStatusEnum.New)
            {
                specialOrderPartDetails1.SetDetails(po);
            }
            scanStatusControl1.UpdateInputLabel(m_sInput);
            // For a missing or Cancelled order the sound follows the data access object's
            // ErrorBeep, while the New branch below reads m_oConfig.
            if ((po == null) || (po.Status == TormeVex.Scheduling.PurchasedPartStatusEnum.Cancelled))
            {
                if (po == null)
                {
                    scanStatusControl1.UpdateScanStatusLabel("PO #" + m_sInput + " not found.");
                }
                else
                {
                    scanStatusControl1.UpdateScanStatusLabel("PO #" + m_sInput + " was cancelled.");
                }
                scanStatusControl1.UpdateScanStatusPanelColor(Color.Red);
                if (m_oDA.SchedulerConfiguration.ErrorBeep == true)
                {
                    Scanning.MessageBeep(ZALDETIA.SchedulerNET.Properties.Resources.Warning);
                }
                
                return false;
            }

            else if(po.Status == TormeVex.Scheduling.PurchasedPartStatusEnum.New)
            {
                scanStatusControl1.UpdateScanStatusLabel("PO #" + m_sInput + " is not yet ordered.");
                scanStatusControl1.UpdateScanStatusPanelColor(Color.Red);
                if (m_oConfig.ErrorBeep == true)
                {
                    Scanning.MessageBeep(ZALDETIA.SchedulerNET.Properties.Resources.Warning);
                }
                return false;
            }
            else
            {
                scanStatusControl1.UpdateScanStatusLabel("PO #" + m_sInput + " found.");
                scanStatusControl1.UpdateScanStatusPanelColor(Color.White);
            }
            // return true to tell the caller to continue on to scan the actual line item
            // it looks as though if we had an error then we would have exited above.
            return true;
        }

        /// <summary>
        /// An empty message from the details control means the line was applied; anything else is
        /// shown in red. The message is returned so the key handler can decide whether to go back
        /// to the order stage.
        /// </summary>
        private string UpdateDetailsPartNumber(string PartNumber)
        {
            string strMessage = specialOrderPartDetails1.SetDetailsPartNumber(PartNumber);

            scanStatusControl1.UpdateInputLabel(PartNumber);

            if (strMessage != string.Empty)
            {
                scanStatusControl1.UpdateScanStatusLabel(strMessage);
                scanStatusControl1.UpdateScanStatusPanelColor(Color.Red);
                if (m_oConfig.ErrorBeep == true)
                {
                    Scanning.MessageBeep(ZALDETIA.SchedulerNET.Properties.Resources.Warning);
                }
            }
            else
            {
                // The success wording depends on the continuous box: received when checked,
                // updated when not.
                if(checkContinousLine.Checked)
                    scanStatusControl1.UpdateScanStatusLabel("PurchasedPart Line# " + PartNumber + " has been received.");
                else
                    scanStatusControl1.UpdateScanStatusLabel("PurchasedPart Line# " + PartNumber + " was updated.");

                scanStatusControl1.UpdateInputLabel("Ready to entry");
                scanStatusControl1.Focus();
                scanStatusControl1.UpdateScanStatusPanelColor(Color.White);
            }

            return strMessage;
        }


        #endregion

        #region Events
        private void GrabFocus()
        {
            scanStatusControl1.Focus();
        }

        private void FormReceiveParts_KeyPress(object sender, KeyPressEventArgs e)
        {
            // Checked before the key itself, so the reset fires on the key after the buffer
            // matches, and that key is discarded. Example: with reset text NEWPO, typing N, E, W,
            // P, O fills the buffer, and the next key, even Enter, runs StartScanPO and empties
            // it.
            if (m_oConfig.ScanReceiveNewPOInput != null && m_oConfig.ScanReceiveNewPOInput == m_sInput)
            {
              
                StartScanPO();
                m_sInput = string.Empty;
                return;
            }

            if (e.KeyChar == '\r')
            {
                string txtPo = string.Empty;
                string txtLineItem = string.Empty;
                // b marks a delimited scan; bPONumber decides whether the line stage also runs in
                // this same Enter.
                bool b = false;

                bool bPONumber = true;

                //form delimiter scan for repo form and line#
                if (!string.IsNullOrEmpty(m_oConfig.ScanFormDelimiter) && m_sInput.Contains(m_oConfig.ScanFormDelimiter))
                {
                    // A delimited scan first returns to the order stage, so it replaces any order
                    // already held.
                    StartScanPO();
                    string[] a = m_sInput.Split(m_oConfig.ScanFormDelimiter.ToCharArray());

                    for (int i = 0; i < a.Length; i++)
                    {
                        switch (i)
                        {
                            case 0:
                                txtPo = a[i].Trim();
                                break;
                            case 1:
                                txtLineItem = a[i].Trim();
                                break;
                        }
                    }

                    // This return comes before the buffer reset at the end, so the buffer still
                    // holds the rejected text and later keys append to it.
                    if (txtPo.Length == 0 || txtLineItem.Length == 0)
                    {

                        scanStatusControl1.UpdateScanStatusLabel("Invalid input.");
                        scanStatusControl1.UpdateScanStatusPanelColor(Color.Red);
                        if (m_oConfig.ErrorBeep == true)
                        {
                            Scanning.MessageBeep(ZALDETIA.SchedulerNET.Properties.Resources.Warning);
                        }
                        return;


                    }
                    b = true;
                }

                if (m_PurchaseOrderInfo == null)
                {
                    // In the order stage the line is processed only if the lookup succeeds and the
                    // scan was delimited.
                    bPONumber = false;

                    if (b)
                    {
                        m_sInput = txtPo;
                    }

                    // The New PO button becomes visible once any order lookup has been attempted.
                    btnNewPO.Visible = true;
                    specialOrderPartDetails1.SetDetails(null);


                    TormeVex.Scheduling.PurchaseOrderInfo po = m_oDA.GetPurchaseOrder(SQLHelper.MakeSQLStatementSafeNoQuotes(m_sInput), true);
                    // Stored before its status is checked. A NotApproved order therefore stays
                    // held, and later Enters reach the line stage but are skipped by its status
                    // check until StartScanPO clears it.
                    m_PurchaseOrderInfo = po;

                    if (po != null)
                    {
                        if (po.Status == TormeVex.Scheduling.PurchasedPartStatusEnum.NotApproved)
                        {
                            scanStatusControl1.UpdateFormStatusLabel("PO is not approved and can not be received");
                            scanStatusControl1.UpdateFormStatusPanelColor(Color.Red);
                            if (m_oConfig.ErrorBeep == true)
                            {
                                Scanning.MessageBeep(ZALDETIA.SchedulerNET.Properties.Resources.Warning);
                            }
                        }
                        // if we were able to update the Scan status label for the purchase order then
                        // uppdate the Scan Form Status label and go ahead and Scan the line item, 
                        //else see the comment below
                        else if (UpdateDetailsPurchaseOrder(po) == true)
                        {
                            // Without continuous mode, each new order starts with an empty details
                            // history.
                            if (checkContinousLine.Checked == false)
                            {
                                specialOrderPartDetails1.ClearHistory();
                            }


                            if (m_PurchaseOrderInfo != null)
                            {
                                scanStatusControl1.UpdateFormStatusLabel("Scan Line#");
                                scanStatusControl1.UpdateInputLabel("Ready to entry");
                                scanStatusControl1.UpdateFormStatusPanelColor(Color.Green);
                                scanStatusControl1.Focus();
                                // A plain order scan stops here and waits for the line; a
                                // delimited scan goes on to its line part below.
                                bPONumber = b;

                            }
                        }
                        else
                        {
                            // setting the purchase_order_info variable to null will then prevent us from moving on 
                            // to scan the line item which only happens if there is an error
                            // scanning the purchase order info.  This variable may not be required but did not want
                            // to breakout deeply nested "if" statements.
                            m_PurchaseOrderInfo = null;
                            if (m_PurchaseOrderInfo == null)
                            {
                                scanStatusControl1.UpdateInputLabel("Ready to entry");
                                scanStatusControl1.Focus();
                            }
                        }
                    }
                    else
                    {
                        m_PurchaseOrderInfo = null;
                        if (m_PurchaseOrderInfo == null)
                        {
                            // The message uses the buffer, which for a delimited scan already
                            // holds only the order part.
                            scanStatusControl1.UpdateScanStatusLabel("PO #" + m_sInput + " not found.");
                            scanStatusControl1.UpdateScanStatusPanelColor(Color.Red);
                            scanStatusControl1.UpdateInputLabel("Ready to entry");
                            scanStatusControl1.Focus();
                            if (m_oDA.SchedulerConfiguration.ErrorBeep == true)
                            {
                                Scanning.MessageBeep(ZALDETIA.SchedulerNET.Properties.Resources.Warning);
                            }
                        }
                    }
                }
                // Runs when an order was already held at Enter, or when a delimited scan has just
                // found one.
                if (m_PurchaseOrderInfo != null && bPONumber)
                {
                    if (b)
                    {
                        m_sInput = txtLineItem;
                    }

                    if (m_PurchaseOrderInfo.Status != TormeVex.Scheduling.PurchasedPartStatusEnum.NotApproved)
                    {
                        string strResults = UpdateDetailsPartNumber(SQLHelper.MakeSQLStatementSafeNoQuotes(m_sInput));
                        // In non-continuous mode a successful line returns the form to the order
                        // stage; in continuous mode the same order stays held for more lines.
                        if (checkContinousLine.Checked == false && strResults == string.Empty)
                        {
                            StartScanPO();
                        }
                    }
                }
                // Every Enter that reaches this point leaves an empty buffer, whatever the
                // outcome.
                m_sInput = string.Empty;
            }
            else
            {
                // Backspace trims the last character, other control keys are ignored, and
                // printable keys are appended.
                if (char.IsControl(e.KeyChar))
                {
                    if (e.KeyChar == '\b')
                    {
                        if (m_sInput.Length > 0)
                        {
                            m_sInput = m_sInput.Remove(m_sInput.Length - 1, 1);
                        }
                    }
                }
                else
                {
                    m_sInput = m_sInput + e.KeyChar;
                }
                scanStatusControl1.UpdateScanStatusLabel("Reading input...");
            }
        }

        private void FormReceiveParts_Deactivate(object sender, System.EventArgs e)
        {
            scanStatusControl1.UpdateFormStatusLabel("Unable to scan, click on form to enable");
            scanStatusControl1.UpdateFormStatusPanelColor(Color.Red);
            if (m_bClosing)
            {
                return;
            }
        }

        /// <summary>
        /// Shows the prompt for the current stage. StartScanPO also calls this directly, with null
        /// event args, which are not read here.
        /// </summary>
        private void FormReceiveParts_Activated(object sender, System.EventArgs e)
        {
            if (m_PurchaseOrderInfo == null)
            {
                scanStatusControl1.UpdateFormStatusLabel("Scan PO#");
            }
            else
            {
                scanStatusControl1.UpdateFormStatusLabel("Scan Line#");
            }
            scanStatusControl1.UpdateInputLabel("Ready to entry");
            scanStatusControl1.UpdateFormStatusPanelColor(Color.Green);
        }


        private void FormReceiveParts_Closing(object sender, System.ComponentModel.CancelEventArgs e)
        {

            // Persists the continuous box so LoadPreference can restore it when the form is next
            // initialized.
            SavePreferences();
  
            m_bClosing = true;
        }


        #endregion

        #region Windows Form Designer generated code

        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.Panel panel2;
        private SpecialOrderPartDetailsByLI specialOrderPartDetails1;
        private System.Windows.Forms.Panel panel3;
        private System.Windows.Forms.CheckBox checkContinousLine;
        private System.Windows.Forms.Button btnNewPO;
        private ScanStatusControl scanStatusControl1;
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.Container components = null;


        /// <summary>
        /// Clean up any resources being used.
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
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormReceivePartsByLI));
            this.panel1 = new System.Windows.Forms.Panel();
            this.scanStatusControl1 = new ScanStatusControl();
            this.panel2 = new System.Windows.Forms.Panel();
            this.specialOrderPartDetails1 = new SpecialOrderPartDetailsByLI();
            this.panel3 = new System.Windows.Forms.Panel();
            this.btnNewPO = new System.Windows.Forms.Button();
            this.checkContinousLine = new System.Windows.Forms.CheckBox();
            this.panel1.SuspendLayout();
            this.panel2.SuspendLayout();
            this.panel3.SuspendLayout();
            this.SuspendLayout();
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.scanStatusControl1);
            this.panel1.Dock = System.Windows.Forms.DockStyle.Top;
            this.panel1.Location = new System.Drawing.Point(0, 29);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(780, 84);
            this.panel1.TabIndex = 0;
            // 
            // scanStatusControl1
            // 
            this.scanStatusControl1.Dock = DockStyle.Fill;
            this.scanStatusControl1.InputBoxLeft = 53;
            this.scanStatusControl1.Location = new Point(0, 0);
            this.scanStatusControl1.Name = "scanStatusControl1";
            this.scanStatusControl1.Size = new System.Drawing.Size(780, 84);
            this.scanStatusControl1.StatusInputLabelLeft = 8;
            this.scanStatusControl1.TabIndex = 0;
            this.scanStatusControl1.KeyPressEvent += new System.Windows.Forms.KeyPressEventHandler(this.FormReceiveParts_KeyPress);
            this.scanStatusControl1.Enter += new System.EventHandler(this.scanStatusControl1_Enter);
            this.scanStatusControl1.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.FormReceiveParts_KeyPress);
            // 
            // panel2
            // 
            this.panel2.Controls.Add(this.specialOrderPartDetails1);
            this.panel2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panel2.Location = new System.Drawing.Point(0, 113);
            this.panel2.Name = "panel2";
            this.panel2.Size = new System.Drawing.Size(780, 397);
            this.panel2.TabIndex = 1;
            // 
            // specialOrderPartDetails1
            // 
            this.specialOrderPartDetails1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.specialOrderPartDetails1.Location = new System.Drawing.Point(0, 0);
            this.specialOrderPartDetails1.Name = "specialOrderPartDetails1";
            this.specialOrderPartDetails1.Size = new System.Drawing.Size(780, 397);
            this.specialOrderPartDetails1.TabIndex = 0;
            this.specialOrderPartDetails1.Enter += new System.EventHandler(this.specialOrderPartDetails1_Enter);
            this.specialOrderPartDetails1.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.FormReceiveParts_KeyPress);
            // 
            // panel3
            // 
            this.panel3.BackColor = System.Drawing.Color.Green;
            this.panel3.Controls.Add(this.btnNewPO);
            this.panel3.Controls.Add(this.checkContinousLine);
            this.panel3.Dock = System.Windows.Forms.DockStyle.Top;
            this.panel3.Location = new System.Drawing.Point(0, 0);
            this.panel3.Name = "panel3";
            this.panel3.Size = new System.Drawing.Size(780, 29);
            this.panel3.TabIndex = 6;
            this.panel3.Enter += new System.EventHandler(this.panel3_Enter);
            // 
            // btnNewPO
            // 
            this.btnNewPO.Location = new System.Drawing.Point(3, 4);
            this.btnNewPO.Name = "btnNewPO";
            this.btnNewPO.Size = new System.Drawing.Size(75, 23);
            this.btnNewPO.TabIndex = 2;
            this.btnNewPO.Text = "New PO";
            this.btnNewPO.UseVisualStyleBackColor = true;
            this.btnNewPO.Visible = false;
            this.btnNewPO.Click += new System.EventHandler(this.btnNewPO_Click);
            // 
            // checkContinousLine
            // 
            this.checkContinousLine.Checked = true;
            this.checkContinousLine.CheckState = System.Windows.Forms.CheckState.Checked;
            this.checkContinousLine.ForeColor = System.Drawing.SystemColors.ActiveCaptionText;
            this.checkContinousLine.Location = new System.Drawing.Point(84, 8);
            this.checkContinousLine.Name = "checkContinousLine";
            this.checkContinousLine.Size = new System.Drawing.Size(144, 16);
            this.checkContinousLine.TabIndex = 1;
            this.checkContinousLine.Text = "Scan Line Continuously";
            this.checkContinousLine.CheckedChanged += new System.EventHandler(this.checkContinousLine_CheckedChanged);
            // 
            // FormReceivePartsByLI
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(780, 510);
            this.Controls.Add(this.panel2);
            this.Controls.Add(this.panel1);
            this.Controls.Add(this.panel3);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormReceivePartsByLI";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Scan Purchased Part Received by Line#";
            this.Activated += new System.EventHandler(this.FormReceiveParts_Activated);
            this.Closing += new System.ComponentModel.CancelEventHandler(this.FormReceiveParts_Closing);
            this.Deactivate += new System.EventHandler(this.FormReceiveParts_Deactivate);
            this.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.FormReceiveParts_KeyPress);
            this.panel1.ResumeLayout(false);
            this.panel2.ResumeLayout(false);
            this.panel3.ResumeLayout(false);
            this.ResumeLayout(false);
        }
        #endregion

        /// <summary>
        /// Unchecking drops the held order and disables the box, and only the New PO button enables
        /// it again; checking does nothing here. Loading a saved false also reaches this path,
        /// since the designer starts the box checked.
        /// </summary>
        private void checkContinousLine_CheckedChanged(object sender, EventArgs e)
        {
            if (checkContinousLine.Checked == false)
            {
                StartScanPO();
                checkContinousLine.Enabled = false;
            }
        }

        /// <summary>
        /// Focus entering the status control, the details control or the button panel is sent back
        /// to the status control through GrabFocus.
        /// </summary>
        private void scanStatusControl1_Enter(object sender, EventArgs e)
        {
            GrabFocus();
        }


        /// <summary>
        /// The details control first closes its current order with variance, then the held order is
        /// dropped; in continuous mode the details and history are also cleared.
        /// </summary>
        private void StartScanPO()
        {
            specialOrderPartDetails1.ClosePurchaseOrderWithVariance();
            m_PurchaseOrderInfo = null;

            if (checkContinousLine.Checked)
            {
                specialOrderPartDetails1.SetDetails(null);
                specialOrderPartDetails1.ClearHistory();
            }
            scanStatusControl1.UpdateScanStatusLabel("Reading input...");
            FormReceiveParts_Activated(this,  null);

            GrabFocus();
        }

        private void panel3_Enter(object sender, EventArgs e)
        {
            GrabFocus();
        }

        private void specialOrderPartDetails1_Enter(object sender, EventArgs e)
        {
            GrabFocus();
        }

        private void btnNewPO_Click(object sender, EventArgs e)
        {
            StartScanPO();
            checkContinousLine.Enabled = true;
        }



        private void SavePreferences()
        {
            // One preference is saved under the ReceivePartsByLI group, keyed by the checkbox
            // caption, with the value True or False from Convert.ToString.
            ScanPreferencesList prefs = new ScanPreferencesList();
  
            prefs.ScanPreferencesEnum = ScanPreferencesEnum.ReceivePartsByLI;

            ScanPreferences pref = new ScanPreferences();
            pref.Name = checkContinousLine.Text;
            pref.Value = Convert.ToString(checkContinousLine.Checked);
      
            prefs.Add(pref);
            m_oDA.SavePreferencesScanning(prefs);
        }

        private void LoadPreference() 
        {
            // The lookup uses the checkbox caption as the key, so changing that caption means
            // earlier saved values no longer match.
            ScanPreferencesList prefs = m_oDA.LoadPreferencesScanning(ScanPreferencesEnum.ReceivePartsByLI);
            try
            {
                if (prefs != null && prefs.Count > 0)
                {
                    ScanPreferences pref = null;
                    pref = prefs[checkContinousLine.Text];
                    if (pref != null)
                    {
                        // Convert.ToBoolean accepts True or False in any letter case; any
                        // exception from the lookup or conversion is swallowed by the empty catch,
                        // leaving the box unchanged.
                        checkContinousLine.Checked = Convert.ToBoolean(pref.Value);
                    }
                }
            }
            catch { }
            prefs = null;
        }
    }
}
