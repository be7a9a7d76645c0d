/*
 * Shows one shipment's number, name, zone, ship method, status, load date and actual ship date as
 * read-only labels, and offers a button that asks the host to print an exception report. The host
 * passes the shipment in through Initialize or RefreshControl, which store it in m_oShipment.
 * LoadInput then copies that shipment's fields into the labels, first switching to the UI thread
 * when called from another thread. Clicking the button only raises PrintExceptionReport, so the
 * host's handler does the printing.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using ZALDETIA.SchedulerNET;
using TormeVex;

namespace ZALDETIA.SchedulerNET.Shipping
{
	/// <summary>
	/// Summary description for ShipmentSummary.
	/// </summary>
	public class ShipmentSummary : UserControl
	{
		/// <summary>
		/// Matches LoadInput's parameterless signature so LoadInput can be handed to
		/// Control.Invoke.
		/// </summary>
		public delegate void LoadInputDelegate();

		#region Class Level Member Variables

		/// <summary>Shipment object being displayed.</summary>
		private Shipment m_oShipment;

		/// <summary>Indicates whether we are editing or not.</summary>
		private bool m_bIsEdit;

		/// <summary>PrintExceptionReport event.</summary>
		public event ShippingEventHandler PrintExceptionReport;

		#endregion

		/// <summary>
		/// The numbered labels are fixed captions; the lbl-prefixed labels receive the shipment's
		/// values in LoadInput.
		/// </summary>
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
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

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
			// Designer components are released only on an explicit Dispose, not when the finalizer
			// calls this with disposing false.
			if( disposing )
			{
				if( components != null )
					components.Dispose();
			}
			base.Dispose( disposing );
		}

		#region Web Form Designer generated code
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
			this.SuspendLayout();
			// 
			// label1
			// 
			this.label1.Location = new System.Drawing.Point(16, 8);
			this.label1.Name = "label1";
			this.label1.TabIndex = 0;
			this.label1.Text = "Shipment #: ";
			// 
			// label2
			// 
			this.label2.Location = new System.Drawing.Point(16, 32);
			this.label2.Name = "label2";
			this.label2.TabIndex = 2;
			this.label2.Text = "Shipment Name:";
			// 
			// label3
			// 
			this.label3.Location = new System.Drawing.Point(296, 32);
			this.label3.Name = "label3";
			this.label3.TabIndex = 4;
			this.label3.Text = "Load Date: ";
			// 
			// label4
			// 
			this.label4.Location = new System.Drawing.Point(296, 56);
			this.label4.Name = "label4";
			this.label4.TabIndex = 6;
			this.label4.Text = "Actual Ship Date:";
			// 
			// label5
			// 
			this.label5.Location = new System.Drawing.Point(296, 8);
			this.label5.Name = "label5";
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
			this.label8.TabIndex = 13;
			this.label8.Text = "Ship Method:";
			// 
			// label9
			// 
			this.label9.Location = new System.Drawing.Point(16, 56);
			this.label9.Name = "label9";
			this.label9.TabIndex = 11;
			this.label9.Text = "Ship Zone:";
			// 
			// ShipmentSummary
			// 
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

		#region Class Public Methods

		/// <summary>
		/// Initializes this control.
		/// </summary>
		public void Initialize(Shipment shipment, bool isEdit)
		{
			m_oShipment = shipment;
			m_bIsEdit = isEdit;
			// In non-edit mode the labels keep the designer's "N/A" until RefreshControl is
			// called.
			if(m_bIsEdit)
				this.LoadInput();
		}
        
		/// <summary>
		/// Refreshes the control's info.
		/// </summary>
		/// <param name="shipment"></param>
		public void RefreshControl(Shipment shipment)
		{
			m_oShipment = shipment;
			// Unlike Initialize, this always reloads, so passing null resets every value label to
			// "N/A".
			this.LoadInput();
		}

		#endregion

		#region Class Private Methods

		/// <summary>
		/// Loads the current values into the screen.
		/// </summary>
		private void LoadInput()
		{
			//Check to see if this is being executed from a different thread...
			if(this.InvokeRequired)
			{
				// Invoke blocks until LoadInput has run again on the UI thread, and the return
				// keeps this worker thread from touching the labels.
				LoadInputDelegate d = new LoadInputDelegate(LoadInput);
				this.Invoke(d);
				return;
			}

			//If we don't have a shipment to display, just display n/a all over the place...
			if(m_oShipment == null)
			{
				// Covers all seven value labels, so a shipment that was shown earlier leaves
				// nothing stale behind.
				this.lblShipmentNumber.Text = "N/A";
				this.lblShipmentName.Text = "N/A";
				this.lblShipDate.Text = "N/A";
				this.lblLoadDate.Text = "N/A";
				this.lblStatus.Text = "N/A";
				this.lblShipMethod.Text = "N/A";
				this.lblShipZone.Text = "N/A";									
				return;
			}

			//Else, show the data...
			this.lblShipmentNumber.Text = m_oShipment.ShipmentNumber.ToString();
			this.lblShipmentName.Text = m_oShipment.Name;
			// ToLongDateString formats with the current culture's long date pattern.
			this.lblShipDate.Text = m_oShipment.ShipDate.ToLongDateString();
			this.lblLoadDate.Text = m_oShipment.LoadDate.ToLongDateString();
			this.lblStatus.Text = m_oShipment.Status.ToString();
			this.lblShipMethod.Text = m_oShipment.ShippingMethod;
			this.lblShipZone.Text = m_oShipment.ShippingZone;
		}
		#endregion

		#region Event Handlers

		/// <summary>
		/// Fires the PrintExceptionReport Event.
		/// </summary>
		private void btnExceptionReport_Click(object sender, System.EventArgs e)
		{
			// With no subscriber, a click does nothing.
			if(PrintExceptionReport != null)
				PrintExceptionReport();
		}

		#endregion
	}
}
