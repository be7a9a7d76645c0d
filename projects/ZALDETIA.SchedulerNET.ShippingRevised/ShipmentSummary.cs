/*
 * A read-only summary panel for one shipment, showing its number, name, status, load and ship
 * dates, ship method and zone. Initialize stores the shipment, the edit flag and the data access
 * object, and fills the labels only when editing. RefreshControl swaps in a new shipment and
 * always refills them through LoadInput, which moves itself onto the control's thread when called
 * from another thread. The Exception Report button raises PrintExceptionReport for the host to
 * handle. The photos button opens a modal dialog for the current shipment's ID.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;


namespace ZALDETIA.SchedulerNET.ShippingRevised
{
    /// <summary>
    /// Summary description for ShipmentSummary.
    /// </summary>
    public class ShipmentSummary : System.Windows.Forms.UserControl
    {
        /// <summary>
        /// Shipment being displayed; when null, LoadInput shows "N/A" everywhere and the photos
        /// button refuses to open its dialog.
        /// </summary>
        private Shipment m_oShipment;
        private bool m_bIsEdit;
        /// <summary>
        /// Kept only to hand on to the photos and signed documents dialog.
        /// </summary>
        private BaseDataAccess m_oDataAccess;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.Label label5;
        private System.Windows.Forms.Label lblShipmentNumber;
        private System.Windows.Forms.Label lblShipmentName;
        private System.Windows.Forms.Label lblLoadDate;
        private System.Windows.Forms.Label lblShipDate;
        private System.Windows.Forms.Label lblStatus;
        private System.Windows.Forms.Button btnExceptionReport;
        private System.Windows.Forms.Label lblShipMethod;
        private System.Windows.Forms.Label lblShipZone;
        private System.Windows.Forms.Label label8;
        private System.Windows.Forms.Label label9;
        private System.Windows.Forms.Button btnPhotosAndSignedDocs;
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.Container components = null;

        /// <summary>
        /// Fires when a user selects the button to bring up the Exception report
        /// </summary>
        public event ShippingEventHandler PrintExceptionReport;

        public ShipmentSummary()
        {
            // This call is required by the Windows.Forms Designer.
            InitializeComponent();
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            if( disposing )
            {
                if (components != null) 
                {
                    components.Dispose();
                }
            }
            base.Dispose( disposing );
        }

        #region Component Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.label1 = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.label3 = new System.Windows.Forms.Label();
            this.label4 = new System.Windows.Forms.Label();
            this.label5 = new System.Windows.Forms.Label();
            this.lblShipmentNumber = new System.Windows.Forms.Label();
            this.lblShipmentName = new System.Windows.Forms.Label();
            this.lblLoadDate = new System.Windows.Forms.Label();
            this.lblShipDate = new System.Windows.Forms.Label();
            this.lblStatus = new System.Windows.Forms.Label();
            this.btnExceptionReport = new System.Windows.Forms.Button();
            this.lblShipMethod = new System.Windows.Forms.Label();
            this.lblShipZone = new System.Windows.Forms.Label();
            this.label8 = new System.Windows.Forms.Label();
            this.label9 = new System.Windows.Forms.Label();
            this.btnPhotosAndSignedDocs = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // label1
            // 
            this.label1.Location = new System.Drawing.Point(16, 8);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(100, 23);
            this.label1.TabIndex = 0;
            this.label1.Text = "Shipment #: ";
            // 
            // label2
            // 
            this.label2.Location = new System.Drawing.Point(16, 32);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(100, 23);
            this.label2.TabIndex = 2;
            this.label2.Text = "Shipment Name:";
            // 
            // label3
            // 
            this.label3.Location = new System.Drawing.Point(296, 32);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(100, 23);
            this.label3.TabIndex = 4;
            this.label3.Text = "Load Date: ";
            // 
            // label4
            // 
            this.label4.Location = new System.Drawing.Point(296, 56);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(100, 23);
            this.label4.TabIndex = 6;
            this.label4.Text = "Actual Ship Date:";
            // 
            // label5
            // 
            this.label5.Location = new System.Drawing.Point(296, 8);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(100, 23);
            this.label5.TabIndex = 8;
            this.label5.Text = "Status: ";
            // 
            // lblShipmentNumber
            // 
            this.lblShipmentNumber.Location = new System.Drawing.Point(120, 8);
            this.lblShipmentNumber.Name = "lblShipmentNumber";
            this.lblShipmentNumber.Size = new System.Drawing.Size(160, 23);
            this.lblShipmentNumber.TabIndex = 1;
            this.lblShipmentNumber.Text = "N/A";
            // 
            // lblShipmentName
            // 
            this.lblShipmentName.Location = new System.Drawing.Point(120, 32);
            this.lblShipmentName.Name = "lblShipmentName";
            this.lblShipmentName.Size = new System.Drawing.Size(160, 23);
            this.lblShipmentName.TabIndex = 3;
            this.lblShipmentName.Text = "N/A";
            // 
            // lblLoadDate
            // 
            this.lblLoadDate.Location = new System.Drawing.Point(400, 32);
            this.lblLoadDate.Name = "lblLoadDate";
            this.lblLoadDate.Size = new System.Drawing.Size(176, 23);
            this.lblLoadDate.TabIndex = 5;
            this.lblLoadDate.Text = "N/A";
            // 
            // lblShipDate
            // 
            this.lblShipDate.Location = new System.Drawing.Point(400, 56);
            this.lblShipDate.Name = "lblShipDate";
            this.lblShipDate.Size = new System.Drawing.Size(176, 23);
            this.lblShipDate.TabIndex = 7;
            this.lblShipDate.Text = "N/A";
            // 
            // lblStatus
            // 
            this.lblStatus.Location = new System.Drawing.Point(400, 8);
            this.lblStatus.Name = "lblStatus";
            this.lblStatus.Size = new System.Drawing.Size(176, 23);
            this.lblStatus.TabIndex = 9;
            this.lblStatus.Text = "N/A";
            // 
            // btnExceptionReport
            // 
            this.btnExceptionReport.Location = new System.Drawing.Point(296, 80);
            this.btnExceptionReport.Name = "btnExceptionReport";
            this.btnExceptionReport.Size = new System.Drawing.Size(104, 23);
            this.btnExceptionReport.TabIndex = 10;
            this.btnExceptionReport.Text = "Exception Report";
            this.btnExceptionReport.Click += new System.EventHandler(this.btnExceptionReport_Click);
            // 
            // lblShipMethod
            // 
            this.lblShipMethod.Location = new System.Drawing.Point(120, 80);
            this.lblShipMethod.Name = "lblShipMethod";
            this.lblShipMethod.Size = new System.Drawing.Size(160, 23);
            this.lblShipMethod.TabIndex = 14;
            this.lblShipMethod.Text = "N/A";
            // 
            // lblShipZone
            // 
            this.lblShipZone.Location = new System.Drawing.Point(120, 56);
            this.lblShipZone.Name = "lblShipZone";
            this.lblShipZone.Size = new System.Drawing.Size(160, 23);
            this.lblShipZone.TabIndex = 12;
            this.lblShipZone.Text = "N/A";
            // 
            // label8
            // 
            this.label8.Location = new System.Drawing.Point(16, 80);
            this.label8.Name = "label8";
            this.label8.Size = new System.Drawing.Size(100, 23);
            this.label8.TabIndex = 13;
            this.label8.Text = "Ship Method:";
            // 
            // label9
            // 
            this.label9.Location = new System.Drawing.Point(16, 56);
            this.label9.Name = "label9";
            this.label9.Size = new System.Drawing.Size(100, 23);
            this.label9.TabIndex = 11;
            this.label9.Text = "Ship Zone:";
            // 
            // btnPhotosAndSignedDocs
            // 
            this.btnPhotosAndSignedDocs.Location = new System.Drawing.Point(403, 80);
            this.btnPhotosAndSignedDocs.Name = "btnPhotosAndSignedDocs";
            this.btnPhotosAndSignedDocs.Size = new System.Drawing.Size(122, 23);
            this.btnPhotosAndSignedDocs.TabIndex = 15;
            this.btnPhotosAndSignedDocs.Text = "Photos, Signed Docs";
            this.btnPhotosAndSignedDocs.Click += new System.EventHandler(this.btnPhotosAndSignedDocs_Click);
            // 
            // ShipmentSummary
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.btnPhotosAndSignedDocs);
            this.Controls.Add(this.lblShipMethod);
            this.Controls.Add(this.lblShipZone);
            this.Controls.Add(this.label8);
            this.Controls.Add(this.label9);
            this.Controls.Add(this.btnExceptionReport);
            this.Controls.Add(this.lblStatus);
            this.Controls.Add(this.lblShipDate);
            this.Controls.Add(this.lblLoadDate);
            this.Controls.Add(this.lblShipmentName);
            this.Controls.Add(this.lblShipmentNumber);
            this.Controls.Add(this.label5);
            this.Controls.Add(this.label4);
            this.Controls.Add(this.label3);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.label1);
            this.Name = "ShipmentSummary";
            this.Size = new System.Drawing.Size(584, 112);
            this.ResumeLayout(false);
        }
        #endregion

        /// <summary>
        /// Prepares the summary control with any pertinent information 
        /// </summary>
        /// <param name="shipment">shipment to display</param>
        /// <param name="isEdit">if the shipment has already been created</param>
        /// <param name="dataAccess">data access object</param>
        public void Initialize(Shipment shipment, bool isEdit, BaseDataAccess dataAccess)
        {
            m_oShipment = shipment;
            m_bIsEdit = isEdit;
            m_oDataAccess = dataAccess;
            // For a new shipment the labels keep their designer "N/A" text until RefreshControl
            // supplies a shipment.
            if (m_bIsEdit)
            {
                LoadInput();
            }
        }

        public void RefreshControl(Shipment shipment)
        {
            m_oShipment = shipment;
            LoadInput();
        }

        /// <summary>
        /// Loads the current shipment information
        /// </summary>
        private void LoadInput()
        {
            // RefreshControl may be called off the UI thread; Invoke reruns LoadInput
            // synchronously on the control's thread, and the return stops the labels from also
            // being written from the calling thread.
            if (this.InvokeRequired)
            {
                //declare delegate
                LoadInputDelegate load = new LoadInputDelegate(LoadInput);
                //invoke delegate
                this.Invoke(load);
                return;
            }
            
            if (m_oShipment == null)
            {
                lblShipmentNumber.Text = "N/A";
                lblShipmentName.Text = "N/A";
                lblShipDate.Text = "N/A";
                lblLoadDate.Text = "N/A";
                lblStatus.Text = "N/A";
                lblShipMethod.Text = "N/A";
                lblShipZone.Text = "N/A";
            }
            else
            {
                lblShipmentNumber.Text = m_oShipment.ShipmentNumber.ToString();
                lblShipmentName.Text = m_oShipment.Name;
                // DateTime.MinValue stands for "no date", so it shows "NOT FOUND" instead of a
                // long date string.
                if (m_oShipment.ShipDate != DateTime.MinValue)
                {
                    lblShipDate.Text = m_oShipment.ShipDate.ToLongDateString();
                }
                else
                {
                    lblShipDate.Text = "NOT FOUND";
                }
                if (m_oShipment.LoadDate != DateTime.MinValue)
                {
                    lblLoadDate.Text = m_oShipment.LoadDate.ToLongDateString();
                }
                else
                {
                    lblLoadDate.Text = "NOT FOUND";
                }
                lblStatus.Text = m_oShipment.Status.ToString();
                lblShipMethod.Text = m_oShipment.ShippingMethod;
                lblShipZone.Text = m_oShipment.ShippingZone;
            }
        }
        /// <summary>
        /// Invokes the PrintExceptionReport event when using clicks the btnExceptionReport button
        /// </summary>
        private void btnExceptionReport_Click(object sender, System.EventArgs e)
        {
            // With no subscriber the click does nothing.
            if (PrintExceptionReport != null)
            {
                PrintExceptionReport();
            }
        }
        /// <summary>
        /// Parameterless delegate matching LoadInput's signature so LoadInput can be passed to
        /// Invoke.
        /// </summary>
        public delegate void LoadInputDelegate();

        private void btnPhotosAndSignedDocs_Click(object sender, System.EventArgs e)
        {
            ShowPhotosAndSignDocs();
        }

        /// <summary>
        /// this will bring up the trailer photos & signed docs form
        /// </summary>
        private void ShowPhotosAndSignDocs()
        {
            // Without a shipment there is no ID to pass, so the user is told and no dialog opens.
            if (m_oShipment == null)
            {
                MessageBox.Show("A shipment must first be selected to use this feature.", "Error");
                return;
            }
           
            // The dialog receives the data access object and the shipment ID. ShowDialog blocks
            // until it closes, and a form shown modally is hidden rather than disposed on close,
            // so it is disposed here.
            ZALDETIA.SchedulerNET.ShippingRevised.frmShowPhotosAndSignedDocs Form1 = new ZALDETIA.SchedulerNET.ShippingRevised.frmShowPhotosAndSignedDocs(m_oDataAccess, m_oShipment.ID);
            Form1.ShowDialog();
            Form1.Dispose();
        }
    }
}
