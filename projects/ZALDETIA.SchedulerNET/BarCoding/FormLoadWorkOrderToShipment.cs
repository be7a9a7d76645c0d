/*
 * Implements a WinForms scanning screen that marks work orders, containers or assembly sequences
 * as loaded onto a chosen shipment. Two combo boxes hold the same shipment objects in the same
 * order and are kept in step. Choosing a shipment loads its work-order rows into a DataTable,
 * which a BindingSource feeds to the details grid. Keystrokes build up in m_sInput until Enter;
 * the input is then classified, turned into a LIKE row filter and passed to ScanningProcess, which
 * updates load status over one SqlConnection and then reloads and reselects the rows. Initialize
 * must run before scanning; closing the form saves the chosen shipment and raises UpdateShipping.
 */
using System;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;

using ZALDETIA.ApplicationObject;
using System.Data.SqlClient;
using ZALDETIA.InventoryManager;
using TormeVex;
namespace ZALDETIA.SchedulerNET.BarCoding
{
	/// <summary>
	/// Summary description for FormLoadWorkOrderToShipment.
	/// </summary>
	public class FormLoadWorkOrderToShipment : System.Windows.Forms.Form
		{
				/// <summary>
				/// Created in the constructor rather than in InitializeComponent; it ties the
				/// form's help button to one topic in the help file.
				/// </summary>
				private System.Windows.Forms.HelpProvider hpHelpProvider;                
		private const	string					HELP_FILE_NAME		                                = "CalnoVio.chm";

		 private const	string					HELP_FILE_TOPIC		                                = "CalnoVio/Barcoding_Module/Scan_Work_Order_Container_to_Shipment_Form.htm";



		/// <summary>
		/// Scan buffer built one keystroke at a time and emptied after each Enter.
		/// </summary>
		private string m_sInput = String.Empty;
		/// <summary>
		/// "1=0" matches no rows, so while the grid is filtered it shows nothing until a scan
		/// matches.
		/// </summary>
		private string m_sScannedFilter = "1=0";
		/// <summary>
		/// Input as typed, before any " %" suffix is added, used in status messages.
		/// </summary>
		private	string					m_sInputNoPercent = "";
		//containers or work orders - keep track of the input type to display when updating information 
		private byte							m_Status; //0-container/1-workorder
		/// <summary>
		/// True only while cbShipmentsName's handler sets cbShipments' index, so that cbShipments'
		/// handler does not reload the shipment a second time.
		/// </summary>
		private	bool					m_SelectedName;
        private ShipmentList shipments;
        private Shipment m_oShipment;
		private BaseDataAccess m_oDA;
		private	SchedulerConfiguration	m_oConfig;
		private	clsApplicationObject	m_clsAppObject;
		/// <summary>
		/// Read from user security in Initialize; when true, the form offers to mark the shipment
		/// complete once every order is loaded.
		/// </summary>
		private	bool					m_CanCloseShipment;
		/// <summary>
		/// Rows of the selected shipment; LoadShipmentWorkOrders replaces the whole table on each
		/// reload.
		/// </summary>
		private	System.Data.DataTable	m_dtShipmentWorkOrders;
		private	System.Windows.Forms.BindingSource				m_bsShipmentWorkOrders;
		/// <summary>
		/// Set by GetScannedWorkOrders: true only when the filter matches at least one row and no
		/// credit hold applies.
		/// </summary>
		private	bool					m_IsValidInput;
		/// <summary>
		/// Set by IsClientCreditHold and read when choosing the failure message.
		/// </summary>
		private	bool					m_bIsClientCreditHold;
		/// <summary>
		/// Raised from FormClosed so a listener can refresh shipping data.
		/// </summary>
		public event EventHandler UpdateShipping; 
        private System.Windows.Forms.Panel panelScanStatus;
		
		private ScanStatusControl scanStatusControl1;
		private System.Windows.Forms.Panel panel_lower;
		private System.Windows.Forms.Panel panelChooseShipment;
		private System.Windows.Forms.ComboBox cbShipments;
		private System.Windows.Forms.ImageList imageList1;
		private System.Windows.Forms.Label label3;
		private System.Windows.Forms.Label lblShipmentStatus;
		private System.Windows.Forms.ComboBox cbShipmentsName;
		private System.Windows.Forms.Label lblShipmentNumber;
		private System.Windows.Forms.Label lblShipmentName;
		private System.Windows.Forms.Label lblScanOption;
		private System.Windows.Forms.ComboBox cboScanOption;
		private ShipmentDetails shipmentDetails1;
		private System.Windows.Forms.CheckBox cbLoadChildAssemblies;
		private System.ComponentModel.IContainer components;

		/// <summary>
		/// Builds the designer layout, then points the help button at the scan-to-shipment topic.
		/// </summary>
		public FormLoadWorkOrderToShipment()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			this.hpHelpProvider = new System.Windows.Forms.HelpProvider();
			this.HelpButton = true;
			this.hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
            this.hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
            this.hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
            this.hpHelpProvider.SetShowHelp(this, true);


		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			
			if( disposing )
			{
				if(components != null)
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormLoadWorkOrderToShipment));
            this.panelScanStatus = new System.Windows.Forms.Panel();
            this.scanStatusControl1 = new ZALDETIA.SchedulerNET.BarCoding.ScanStatusControl();
            this.panel_lower = new System.Windows.Forms.Panel();
            this.shipmentDetails1 = new ZALDETIA.SchedulerNET.BarCoding.ShipmentDetails();
            this.panelChooseShipment = new System.Windows.Forms.Panel();
            this.cbLoadChildAssemblies = new System.Windows.Forms.CheckBox();
            this.cboScanOption = new System.Windows.Forms.ComboBox();
            this.lblScanOption = new System.Windows.Forms.Label();
            this.cbShipmentsName = new System.Windows.Forms.ComboBox();
            this.lblShipmentStatus = new System.Windows.Forms.Label();
            this.label3 = new System.Windows.Forms.Label();
            this.lblShipmentName = new System.Windows.Forms.Label();
            this.lblShipmentNumber = new System.Windows.Forms.Label();
            this.cbShipments = new System.Windows.Forms.ComboBox();
            this.imageList1 = new System.Windows.Forms.ImageList(this.components);
            this.panelScanStatus.SuspendLayout();
            this.panel_lower.SuspendLayout();
            this.panelChooseShipment.SuspendLayout();
            this.SuspendLayout();
            // 
            // panelScanStatus
            // 
            this.panelScanStatus.Controls.Add(this.scanStatusControl1);
            this.panelScanStatus.Dock = System.Windows.Forms.DockStyle.Top;
            this.panelScanStatus.Location = new System.Drawing.Point(0, 0);
            this.panelScanStatus.Name = "panelScanStatus";
            this.panelScanStatus.Size = new System.Drawing.Size(1043, 80);
            this.panelScanStatus.TabIndex = 0;
            // 
            // scanStatusControl1
            // 
            this.scanStatusControl1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.scanStatusControl1.InputBoxLeft = 53;
            this.scanStatusControl1.Location = new System.Drawing.Point(0, 0);
            this.scanStatusControl1.Name = "scanStatusControl1";
            this.scanStatusControl1.Size = new System.Drawing.Size(1043, 80);
            this.scanStatusControl1.StatusInputLabelLeft = 8;
            this.scanStatusControl1.TabIndex = 0;
            this.scanStatusControl1.KeyPressEvent += new System.Windows.Forms.KeyPressEventHandler(this.FormLoadWorkOrderToShipment_KeyPress);
            this.scanStatusControl1.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.FormLoadWorkOrderToShipment_KeyPress);
            // 
            // panel_lower
            // 
            this.panel_lower.Controls.Add(this.shipmentDetails1);
            this.panel_lower.Controls.Add(this.panelChooseShipment);
            this.panel_lower.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panel_lower.Location = new System.Drawing.Point(0, 80);
            this.panel_lower.Name = "panel_lower";
            this.panel_lower.Size = new System.Drawing.Size(1043, 634);
            this.panel_lower.TabIndex = 1;
            // 
            // shipmentDetails1
            // 
            this.shipmentDetails1.BackColor = System.Drawing.SystemColors.Window;
            this.shipmentDetails1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.shipmentDetails1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.shipmentDetails1.Location = new System.Drawing.Point(0, 56);
            this.shipmentDetails1.Name = "shipmentDetails1";
            this.shipmentDetails1.Padding = new System.Windows.Forms.Padding(3);
            this.shipmentDetails1.Size = new System.Drawing.Size(1043, 578);
            this.shipmentDetails1.TabIndex = 1;
            // 
            // panelChooseShipment
            // 
            this.panelChooseShipment.Controls.Add(this.cbLoadChildAssemblies);
            this.panelChooseShipment.Controls.Add(this.cboScanOption);
            this.panelChooseShipment.Controls.Add(this.lblScanOption);
            this.panelChooseShipment.Controls.Add(this.cbShipmentsName);
            this.panelChooseShipment.Controls.Add(this.lblShipmentStatus);
            this.panelChooseShipment.Controls.Add(this.label3);
            this.panelChooseShipment.Controls.Add(this.lblShipmentName);
            this.panelChooseShipment.Controls.Add(this.lblShipmentNumber);
            this.panelChooseShipment.Controls.Add(this.cbShipments);
            this.panelChooseShipment.Dock = System.Windows.Forms.DockStyle.Top;
            this.panelChooseShipment.Location = new System.Drawing.Point(0, 0);
            this.panelChooseShipment.Name = "panelChooseShipment";
            this.panelChooseShipment.Size = new System.Drawing.Size(1043, 56);
            this.panelChooseShipment.TabIndex = 0;
            this.panelChooseShipment.Click += new System.EventHandler(this.panelChooseShipment_Click);
            // 
            // cbLoadChildAssemblies
            // 
            this.cbLoadChildAssemblies.AutoSize = true;
            this.cbLoadChildAssemblies.Location = new System.Drawing.Point(112, 26);
            this.cbLoadChildAssemblies.Name = "cbLoadChildAssemblies";
            this.cbLoadChildAssemblies.Size = new System.Drawing.Size(131, 17);
            this.cbLoadChildAssemblies.TabIndex = 9;
            this.cbLoadChildAssemblies.Text = "Load Child Assemblies";
            this.cbLoadChildAssemblies.UseVisualStyleBackColor = true;
            // 
            // cboScanOption
            // 
            this.cboScanOption.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboScanOption.Items.AddRange(new object[] {
            "WorkOrder number",
            "Container",
            "Assembly sequence number"});
            this.cboScanOption.Location = new System.Drawing.Point(112, 1);
            this.cboScanOption.Name = "cboScanOption";
            this.cboScanOption.Size = new System.Drawing.Size(176, 21);
            this.cboScanOption.TabIndex = 8;
            this.cboScanOption.TabStop = false;
            this.cboScanOption.SelectedIndexChanged += new System.EventHandler(this.cboScanOption_SelectedIndexChanged);
            // 
            // lblScanOption
            // 
            this.lblScanOption.Location = new System.Drawing.Point(8, 4);
            this.lblScanOption.Name = "lblScanOption";
            this.lblScanOption.Size = new System.Drawing.Size(100, 23);
            this.lblScanOption.TabIndex = 7;
            this.lblScanOption.Text = "Scan option:";
            // 
            // cbShipmentsName
            // 
            this.cbShipmentsName.DisplayMember = "Name";
            this.cbShipmentsName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbShipmentsName.Location = new System.Drawing.Point(398, 24);
            this.cbShipmentsName.Name = "cbShipmentsName";
            this.cbShipmentsName.Size = new System.Drawing.Size(176, 21);
            this.cbShipmentsName.TabIndex = 6;
            this.cbShipmentsName.TabStop = false;
            this.cbShipmentsName.SelectedIndexChanged += new System.EventHandler(this.cbShipmentsName_SelectedIndexChanged);
            // 
            // lblShipmentStatus
            // 
            this.lblShipmentStatus.Location = new System.Drawing.Point(686, 4);
            this.lblShipmentStatus.Name = "lblShipmentStatus";
            this.lblShipmentStatus.Size = new System.Drawing.Size(176, 23);
            this.lblShipmentStatus.TabIndex = 5;
            // 
            // label3
            // 
            this.label3.Location = new System.Drawing.Point(580, 4);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(100, 23);
            this.label3.TabIndex = 4;
            this.label3.Text = "Shipment status:";
            // 
            // lblShipmentName
            // 
            this.lblShipmentName.Location = new System.Drawing.Point(294, 27);
            this.lblShipmentName.Name = "lblShipmentName";
            this.lblShipmentName.Size = new System.Drawing.Size(100, 23);
            this.lblShipmentName.TabIndex = 2;
            this.lblShipmentName.Text = "Shipment name:";
            // 
            // lblShipmentNumber
            // 
            this.lblShipmentNumber.Location = new System.Drawing.Point(294, 4);
            this.lblShipmentNumber.Name = "lblShipmentNumber";
            this.lblShipmentNumber.Size = new System.Drawing.Size(100, 23);
            this.lblShipmentNumber.TabIndex = 1;
            this.lblShipmentNumber.Text = "Shipment number:";
            // 
            // cbShipments
            // 
            this.cbShipments.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbShipments.Location = new System.Drawing.Point(398, 1);
            this.cbShipments.Name = "cbShipments";
            this.cbShipments.Size = new System.Drawing.Size(176, 21);
            this.cbShipments.TabIndex = 0;
            this.cbShipments.TabStop = false;
            this.cbShipments.SelectedIndexChanged += new System.EventHandler(this.cbShipments_SelectedIndexChanged);
            this.cbShipments.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.FormLoadWorkOrderToShipment_KeyPress);
            // 
            // imageList1
            // 
            this.imageList1.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList1.ImageStream")));
            this.imageList1.TransparentColor = System.Drawing.Color.Transparent;
            this.imageList1.Images.SetKeyName(0, "");
            // 
            // FormLoadWorkOrderToShipment
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.SystemColors.ControlLightLight;
            this.ClientSize = new System.Drawing.Size(1043, 714);
            this.Controls.Add(this.panel_lower);
            this.Controls.Add(this.panelScanStatus);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "FormLoadWorkOrderToShipment";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Load Work Order/Container to Shipment";
            this.Activated += new System.EventHandler(this.FormLoadWorkOrderToShipment_Activated);
            this.Deactivate += new System.EventHandler(this.FormLoadWorkOrderToShipment_Deactivate);
            this.FormClosed += new System.Windows.Forms.FormClosedEventHandler(this.FormLoadWorkOrderToShipment_FormClosed);
            this.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.FormLoadWorkOrderToShipment_KeyPress);
            this.panelScanStatus.ResumeLayout(false);
            this.panel_lower.ResumeLayout(false);
            this.panelChooseShipment.ResumeLayout(false);
            this.panelChooseShipment.PerformLayout();
            this.ResumeLayout(false);

		}
		#endregion

		#region Public Methods

		/// <summary>
		/// Initializes this scanning form
		/// </summary>
		/// <param name="oDA"></param>
		/// <param name="oConfig"></param>
		public void Initialize(BaseDataAccess oDA, SchedulerConfiguration oConfig, clsApplicationObject oAppObj)
		{
			// The app object must be stored first, because the two-argument overload reads
			// m_clsAppObject.User.
			m_clsAppObject = oAppObj;
			Initialize(oDA, oConfig);
		}

		public void Initialize(BaseDataAccess oDA, SchedulerConfiguration oConfig)
		{
			m_oDA = oDA;
			m_oConfig = oConfig;
			// An empty table exists from the start, so LoadShipmentWorkOrders can call Clear
			// before any shipment is chosen.
			m_dtShipmentWorkOrders	= new System.Data.DataTable();
			m_sInput = String.Empty;
			// The combos are filled before LoadPreferences sets their Text. A DropDownList can
			// only select an existing item, and that selection raises the handlers that load the
			// shipment.
			InitializeComboBox();
			LoadPreferences();
			GrabFocus();
			// Permission key that gates the "mark shipment complete" prompt.
			m_CanCloseShipment =  BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "MPCanCloseShipmentFromScanForm");

			// A value not listed here leaves the checkbox as the designer set it.
			switch(m_oConfig.ScanAssemblyToShipmentLoadChildAssembliesVisibility)
			{
				case ScanAssemblyToShipmentLoadChildAssembliesVisibilityValues.AlwaysUncheckable:
					cbLoadChildAssemblies.Visible = true;
					cbLoadChildAssemblies.Enabled = false;
					break;
				case ScanAssemblyToShipmentLoadChildAssembliesVisibilityValues.SelectedCheckable:
					cbLoadChildAssemblies.Visible = true;
					cbLoadChildAssemblies.Enabled = true;
					break;
				case ScanAssemblyToShipmentLoadChildAssembliesVisibilityValues.AlwaysHidden:
					cbLoadChildAssemblies.Visible = false;
					break;
			}
			// Sets only the starting check state; the user may change it when the checkbox is
			// enabled.
			switch(m_oConfig.ScanAssemblyToShipmentLoadChildDefault)
			{
				case ScanAssemblyToShipmentLoadChildDefaultValues.LoadChildren:
					cbLoadChildAssemblies.CheckState = CheckState.Checked;
					break;
				case ScanAssemblyToShipmentLoadChildDefaultValues.DoNotLoadChildren:
					cbLoadChildAssemblies.CheckState = CheckState.Unchecked;
					break;
			}

			// With split assemblies off, the scan option is hidden and its index stays -1. The
			// status label moves up 24 pixels to fill the gap. The Enter path treats this case as
			// a normal work-order or container scan.
			if(!m_oConfig.AllowSplitAssemblies)
			{
				lblScanOption.Visible = false;
				cboScanOption.Visible = false;
				label3.Top -= 24;
				lblShipmentStatus.Top -= 24;
			}
			else
				cboScanOption.SelectedIndex = 0;

			shipmentDetails1.Initialize(m_clsAppObject, m_oDA, m_oConfig);
			scanStatusControl1.SetDefaultFocusControl();

		}

		#endregion

		#region PrivateMethods

		/// <summary>
		/// Initializes the shipment comboboxes with the completed, loaded and open shipments
		/// </summary>
		private void InitializeComboBox()
		{
			cbShipments.Items.Clear();
			cbShipmentsName.Items.Clear();
			// Only partially loaded, loaded and not loaded shipments can be chosen for scanning.
			ShipmentStatus [] scanShipments = {ShipmentStatus.PartiallyLoaded, ShipmentStatus.Loaded, ShipmentStatus.NotLoaded};
			// Only shipments in these three states are offered for scanning.
			shipments			= m_oDA.GetShipments(scanShipments);
			
            if (shipments != null) 
			{
				// Both combos get the same objects in the same order, so an index in one is valid
				// in the other; the selection handlers and the removal after completion rely on
				// this.
				for (int i = 0; i < shipments.Count; i++)
				{
					cbShipments.Items.Add(shipments[i]);
					cbShipmentsName.Items.Add(shipments[i]);
				}
			}
		}

		/// <summary>
		/// Sets the focus on the input text box
		/// </summary>
		private void GrabFocus()
		{
			this.scanStatusControl1.Focus();

		}

		/// <summary>
		/// Sets the error image depending on the type of input scanned
		/// </summary>
		private void SetErrorImage()
		{
			// Shows the single image in imageList1 as the error image in the details panel.
			shipmentDetails1.SetWOImage( imageList1.Images[0] );
		}

		/// <summary>
		/// Marks each matching row that is not yet loaded as loaded, logs a scanning-history entry,
		/// and reports the result. Returns true only if at least one row changed. Example: 3 rows
		/// match and 2 are already loaded, so the count is 2, not 3, and it returns true. If all 3
		/// were loaded, it shows " already loaded." and returns false; the caller then turns the
		/// panel red. If m_IsValidInput is false, nothing happens and it returns false.
		/// </summary>
		private bool UpdateLoadStatusRevised(byte Status, System.DateTime ActualCompletedDate, SqlConnection connection)
		{
			string msg = String.Empty;
			bool IsLoaded = false;
			// Status 1 is labelled a container; 0 and 2 are both labelled as work orders.
			if(Status == 1)
			{
				//container
				msg = "Container # " + m_sInputNoPercent;
			}
			else
			{
				//workorder
				msg = "Work Order # " + m_sInputNoPercent;
			}

			if( m_IsValidInput == true )
			{
				int nCountExistingRecord = 0;
				string strScanResult = String.Empty;
				// Same filter that GetScannedWorkOrders tested, so these are the rows the scan
				// matched.
				DataRow [] aryrows = m_dtShipmentWorkOrders.Select( m_sScannedFilter );
				foreach( DataRow row in aryrows )
				{
					WorkOrderInfo info = new WorkOrderInfo();
					if( row[ "WorkOrderID" ] != null && row[ "WorkOrderID" ] != DBNull.Value )
					{
						info.WorkOrderID = Convert.ToInt32(row[ "WorkOrderID" ]);
					}
					if( row[ "LineItemID" ] != null && row[ "LineItemID" ] != DBNull.Value )
					{
						info.LineItemID = new Guid(row[ "LineItemID" ].ToString());
					}
					if( row[ "ConfiguratorType" ] != null && row[ "ConfiguratorType" ] != DBNull.Value )
					{
						info.ConfiguratorType = (ConfiguratorTypes) (Convert.ToInt32(row[ "ConfiguratorType" ].ToString()));
					}
					if( row[ "IsLoaded" ] != null && row[ "IsLoaded" ] != DBNull.Value )
					{
						// int, then byte, then bool, so any nonzero value counts as loaded;
						// Convert.ToByte throws for values outside 0–255.
						info.IsLoaded = Convert.ToBoolean(Convert.ToByte(Convert.ToInt32(row[ "IsLoaded" ])));
					}
					
					if( info.IsLoaded == false )
					{
						int nWorkOrderID = Convert.ToInt32( info.WorkOrderID );
						// Each update and history entry uses the caller's connection, with the
						// server time as the completed date.
						m_oDA.UpdateWOLoadStatus(nWorkOrderID,true, info.ConfiguratorType, ActualCompletedDate,Convert.ToInt32(m_oShipment.ID), connection );
						string sActionDetail = "Old Loaded Status = "+ Convert.ToInt32(info.IsLoaded).ToString() + " New Status = 1";
						m_oDA.AddScanningHistoryUpdateLoadStatus("Update Load Status", sActionDetail, "WorkOrders", nWorkOrderID, info.IsLoaded, true, connection);
					}
					else
					{
						nCountExistingRecord ++;
					}
				}
				// Equal counts mean no row changed, including the case where every match was
				// already loaded.
				if( nCountExistingRecord == aryrows.GetLength(0) )
				{
					strScanResult = " already loaded.";
					IsLoaded = false;
				}
				else
				{
					int shipmentNum;
					strScanResult = " has been loaded to shipment " + ((shipmentNum = m_oShipment.ShipmentNumber)).ToString() + ".";
					IsLoaded = true;
				}

				scanStatusControl1.UpdateScanStatusLabel(msg + strScanResult);
				scanStatusControl1.UpdateScanStatusPanelColor(Color.LightGreen);
				// ErrorBeep also controls the success beep, not only error beeps.
				if( m_oConfig.ErrorBeep == true )
				    Scanning.MessageBeep(ZALDETIA.SchedulerNET.Properties.Resources.Ok);

				int nShipmentStatus;
				// Shipment status is recalculated in the database after loading; the returned int
				// is shown as a ShipmentStatus name.
				nShipmentStatus = m_oDA.UpdateShipmentStatus(connection, m_oShipment.ID);
				lblShipmentStatus.Text = ((ShipmentStatus)nShipmentStatus).ToString();
				// The completion prompt appears only for users with the close permission and only
				// when every order on the shipment is loaded.
				if(m_CanCloseShipment && m_oDA.IsAllOrdersLoadedToShipment(m_oShipment.ID))
				{
					FormConfirmationMarkShipment confirmation = new FormConfirmationMarkShipment("All orders have been loaded to shipment. Do you want to mark the shipment as complete?", "Mark Shipment as Complete");
					confirmation.ShowDialog();
					if(confirmation.DialogResult == DialogResult.Yes)
					{
						//Mark Shipment as complete
						if( m_oConfig.ScanWithSP )
						{
							// Passes the assembly status chosen in the dialog and
							// CompleteShipmentSelection.DONOTHING to the database call.
							m_oDA.MarkShipmentCompleted( m_clsAppObject.User.UserID,
													m_clsAppObject.User.MachineID,
													m_oShipment.ID,
													confirmation.AssembliesStatus,
													CompleteShipmentSelection.DONOTHING,
													0 );
						}
						else
						{
							MessageBox.Show("a config setting \"ScanWithSP\" needs to be set to true for this process to be executed properly" );
						}
						// The shipment is removed from both combos in both branches above. This
						// relies on the two lists sharing one order. Selecting index 0 raises the
						// handlers and loads the first remaining shipment.
						int nDeleteIndex = cbShipments.SelectedIndex;
						cbShipments.Items.RemoveAt(nDeleteIndex);
						cbShipmentsName.Items.RemoveAt(nDeleteIndex);
						if(cbShipments.Items.Count > 0)
							cbShipments.SelectedIndex = 0;
						
					}
				}
			}

			return IsLoaded;
		}

		


		/// <summary>
		/// Populates the grid with units of the selected shipment and configures the column style
		/// </summary>
		private void LoadShipmentWorkOrders()
		{
			//Specify that Wait cursor should be used
			Cursor.Current = Cursors.WaitCursor;

			//Clear the currently loaded dataset (if any)
			m_dtShipmentWorkOrders.Clear();

			//Check if there is a selected shipment
			if(m_oShipment != null)
			{
				//Retrieve workorders of selected shipment
				m_dtShipmentWorkOrders = m_oDA.GetShipmentWorkOrders(m_oShipment);
				// A fresh BindingSource has no filter, which is why PopulateWorkOrdersToGrid
				// reapplies m_sScannedFilter afterwards.
				m_bsShipmentWorkOrders = new BindingSource();
				m_bsShipmentWorkOrders.DataSource = m_dtShipmentWorkOrders;
			}

			//Clear the Wait cursor
			Cursor.Current = Cursors.Default;
			
		}

		/// <summary>
		/// Clears and de-initialize components related to a shipment
		/// </summary>
		private void InitializeShipment()
		{
			//on changing shipment refresh shipment status and clear assembly details
			shipmentDetails1.ClearAssemblyDetails();
			shipmentDetails1.ClearWODetails();
			// Requires m_oShipment to be non-null; both combo handlers set it before calling here.
			lblShipmentStatus.Text = m_oShipment.Status.ToString();
			GrabFocus();
			// Reload must come before populate, because populate binds m_bsShipmentWorkOrders,
			// which the reload replaces.
			LoadShipmentWorkOrders();
			PopulateWorkOrdersToGrid();

		}


		#endregion

		#region Events

		/// <summary>
		/// Sets the selected shipment whenever a different shipment is chosen; also controls controls that receive focus upon shipment selection
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void cbShipmentsName_SelectedIndexChanged(object sender, System.EventArgs e)
		{			
			// Mono raises this, with none selected, as the selected shipment is removed; Windows does not.
			if(shipments.Count > 0 && cbShipmentsName.SelectedIndex >= 0)
			{
				// The flag is set around the programmatic index change, which raises cbShipments'
				// handler synchronously; that handler then skips its own reload.
				m_SelectedName = true;
				m_oShipment = (Shipment)cbShipmentsName.SelectedItem;
				cbShipments.SelectedIndex = cbShipmentsName.SelectedIndex;
				m_SelectedName = false;

				//de-initialize shipment prior to changing shipment
				InitializeShipment();
			
				scanStatusControl1.SetDefaultFocusControl();
			}
			

		}


		/// <summary>
		/// Sets the selected shipment whenever a different shipment is chosen; also controls controls that receive focus upon shipment selection
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void cbShipments_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			if(shipments.Count > 0 && cbShipments.SelectedIndex >= 0)
			{
				// When this index changed on its own, the code sets the name combo. If that index
				// differs, its handler loads the same shipment before this one does.
				if(!m_SelectedName)
				{
					m_oShipment = (Shipment) cbShipments.SelectedItem;
					cbShipmentsName.SelectedIndex = cbShipments.SelectedIndex;
					InitializeShipment();
				}
				scanStatusControl1.SetDefaultFocusControl();
			}
		}

		/// <summary>
		/// Sets the text boxes upon activation of this form
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void FormLoadWorkOrderToShipment_Activated(object sender, System.EventArgs e)
		{
			scanStatusControl1.UpdateFormStatusLabel("Ready to scan");
			scanStatusControl1.UpdateInputLabel("Ready for entry");
			scanStatusControl1.UpdateFormStatusPanelColor(Color.LightGreen);
		}

		/// <summary>
		/// Sets the text boxes when the user moves away from this form
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void FormLoadWorkOrderToShipment_Deactivate(object sender, System.EventArgs e)
		{
			scanStatusControl1.UpdateFormStatusLabel("Unable to scan, click on form to activate");
			scanStatusControl1.UpdateFormStatusPanelColor(Color.Red);
		}

		private void SavePreferences()
		{
			ScanPreferencesList prefList = new ScanPreferencesList();
			prefList.ScanPreferencesEnum = ScanPreferencesEnum.LoadShipment;
			//---------------------------------
			ScanPreferences pref  = new ScanPreferences();
			// The label text is the preference key, so changing a label's text orphans previously
			// saved values.
			pref.Name = lblShipmentNumber.Text;
			pref.Value = cbShipments.Text;
			prefList.Add(pref);
			//-----------------------------------
			pref = new ScanPreferences();	
			pref.Name = lblShipmentName.Text;
			pref.Value = cbShipmentsName.Text;
			prefList.Add(pref);
			m_oDA.SavePreferencesScanning(prefList);
		}

		private void LoadPreferences()
		{
			ScanPreferencesList prefList;
			// Saved values are read back using the same label texts as keys.
			prefList = m_oDA.LoadPreferencesScanning(ScanPreferencesEnum.LoadShipment);
			try
			{
				if (prefList != null && prefList.Count > 0)
				{
					ScanPreferences pref = null;
					pref = prefList[lblShipmentNumber.Text];
					if (pref != null)
					{
						// On a DropDownList this selects a matching item if one exists, which
						// raises the selection handler and loads that shipment.
						cbShipments.Text = pref.Value;
					}
					pref = prefList[lblShipmentName.Text];
					if (pref != null)
					{
						cbShipmentsName.Text = pref.Value;
					}
				}
			}
			catch
			{
			}
			// The empty catch ignores any failure during lookup or selection, leaving the form
			// with no shipment chosen.
			prefList = null;
		}

		/// <summary>
		/// Determines if the input received is a work order or a container
		/// </summary>
		/// <param name="m_sInput">Barcode received from the (1)scanner or (2)manual entry</param>
		/// <returns>Integer value that specifies if the barcode scanned is either (1)Container or (2)Work Order</returns>
		private byte CheckInput(string m_sInput)
		{
			// Matches 1 to 5 letters or digits, a hyphen, then three digits, anywhere in the input
			// and ignoring case. Example: "AB12-345" returns 1 (container); "12345" returns 2
			// (work order).
			Regex ContainerRegex = new Regex(@"([a-z]|[0-9]){1,5}-\d{3}", RegexOptions.IgnoreCase | RegexOptions.Multiline | RegexOptions.IgnorePatternWhitespace);
            
			Match matchContainerResult = ContainerRegex.Match(m_sInput);

			if (matchContainerResult.Success)
			{
				return 1; //container has been scanned
			}
			else
			{
				return 2; //workorder has been scanned
			}
		}

		
		/// <summary>
		/// Reads input from barcode scanned or manual key entry
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void FormLoadWorkOrderToShipment_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
		{
			// Enter finishes a scan; any other key adds to or edits the buffer.
			if(e.KeyChar == (Char) 13) //The input received is 'Enter'
			{
				// With no shipments available, Enter does nothing and the buffer is kept.
				if(shipments.Count == 0)
					return;

				if(m_oShipment == null)
				{
					scanStatusControl1.UpdateScanStatusLabel("Please select a shipment first.");
					scanStatusControl1.UpdateScanStatusPanelColor(Color.Red);
					if( m_oConfig.ErrorBeep == true )
					    Scanning.MessageBeep(ZALDETIA.SchedulerNET.Properties.Resources.Warning);
					m_sInput = string.Empty;
					this.Cursor = Cursors.Default;
					return;
				}

				this.Cursor = Cursors.WaitCursor;
				// The trimmed input is passed through TormeVex's SQLHelper before it is used in a
				// row filter.
				m_sInput = TormeVex.SQLHelper.MakeSQLStatementSafeNoQuotes( m_sInput.Trim() );
				if(m_sInput.Length > 0)
				{
					//The input is not empty
					//Check the input received if its either 'container' or work order
					//Validate container or workorder exist and under the shipment
					//determine status of the workorder or container
					m_Status = 0;
					m_sInputNoPercent = m_sInput;
					// The normal path runs unless split assemblies are allowed and "Assembly
					// sequence number" is chosen.
					if( m_oConfig.AllowSplitAssemblies == false
						|| ( cboScanOption.SelectedItem != null && cboScanOption.SelectedItem.ToString() != "Assembly sequence number" ) )
					{
						m_Status = CheckInput(m_sInput);

						if(m_Status == 2)
						{
							int nInput = -1;
							// A work-order input is rejected if it contains % or *, or if it is
							// not an integer and has no "of". Examples: "1234" and "3 of 5" are
							// accepted; "12a" is rejected.
							if(m_sInput.Length > 0 && (m_sInput.IndexOf("%" ) != -1 || m_sInput.IndexOf("*" ) != -1 )
								|| ( int.TryParse( m_sInput, out nInput ) == false && m_sInput.IndexOf( "of" ) == -1 ) )
							{
								SetErrorImage();
								scanStatusControl1.UpdateScanStatusLabel("Invalid input: " + m_sInput);
								scanStatusControl1.UpdateScanStatusPanelColor(Color.Red);
								if( m_oConfig.ErrorBeep == true )
								    Scanning.MessageBeep(ZALDETIA.SchedulerNET.Properties.Resources.Warning);
								m_sInput = string.Empty;
								this.Cursor = Cursors.Default;
								return;
							}
							m_sInput = TormeVex.SQLHelper.MakeSQLStatementSafeNoQuotes( m_sInput.Trim() );
							// An input without a space gets " %" added. Example: "1234" becomes
							// the pattern "1234 %" in the LIKE filter. "3 of 5" is used unchanged.
							if(m_sInput.Length > 0 && m_sInput.IndexOf( " " ) < 0)
							{
								m_sInput += " %";
							}
						}
						else if(m_Status == 1)
						{
							// Only a known, inactive container is rejected here. An unknown code
							// continues, and ScanningProcess reports it as not planned.
							Container container = m_oDA.GetContainerByCode( m_sInput );
							if( container != null && container.IsActive == false )
							{
								SetErrorImage();
								scanStatusControl1.UpdateScanStatusLabel( "Container #" + m_sInputNoPercent + " is not active.");
								scanStatusControl1.UpdateScanStatusPanelColor(Color.Red);
								if( m_oConfig.ErrorBeep == true )
								    Scanning.MessageBeep(ZALDETIA.SchedulerNET.Properties.Resources.Warning);
								m_sInput = string.Empty;
								this.Cursor = Cursors.Default;
								return;
							}
						}
					}
					ScanningProcess();
				}
				else
				{
					//reset filter
					m_IsValidInput = false;
					m_sScannedFilter = "1=0";
					//refresh data grid - cleared selected values
					PopulateWorkOrdersToGrid();

					//clear the selected cells
					shipmentDetails1.ClearSelectedCells();
				}
				// The input label shows the processed input and is then set straight back to the
				// ready prompt.
				scanStatusControl1.UpdateInputLabel(m_sInput);
				m_sInput = string.Empty;
				scanStatusControl1.UpdateInputLabel("Ready for entry");
				scanStatusControl1.Focus();
				this.Cursor = Cursors.Default;

			}
			else
			{
				// Backspace removes the last character; other control characters are ignored.
				if(Char.IsControl(e.KeyChar))
				{
					// remove the last char if you get a backspace
					if( e.KeyChar == (Char) 8 && m_sInput.Length > 0)
						m_sInput = m_sInput.Remove(m_sInput.Length - 1, 1);
				}
				else
				{
					// read in the char - case sensitive
					m_sInput += e.KeyChar.ToString(); 
				}
				scanStatusControl1.UpdateScanStatusLabel("Reading input...");

			}
			//Grab focus for future scanning
			GrabFocus();
		}
		/// <summary>
		/// Gets the work orders or container scanned from the grid which contains the work orders of the selected shipment
		/// </summary>
		/// <param name="sInput">Bar code received from (1) scanner or (2) manual key entry</param>
		private void GetScannedWorkOrders(string sInput)
		{
			Cursor.Current = Cursors.WaitCursor;
			// Container scans filter on ContainerCode; work-order and assembly scans (status 2 or
			// 0) filter on WONumber.
			string strInOut = "WONumber";
			if(m_Status == 1)
			{
				strInOut = "ContainerCode";
			}
			// The same filter string is used by DataTable.Select and by BindingSource.Filter in
			// PopulateWorkOrdersToGrid.
			m_sScannedFilter = strInOut + " LIKE '" + sInput + "'";
			// Because of short-circuit evaluation, the credit-hold check runs only when some row
			// matches.
			if( m_dtShipmentWorkOrders.Select(m_sScannedFilter).GetLength(0) > 0 && IsClientCreditHold() == false )
			{
				m_IsValidInput = true;
			}
			else
			{
				m_IsValidInput = false;
			}
			Cursor.Current = Cursors.Default;
		}


		private bool IsClientCreditHold()
		{
			bool IsOnHold = false;
			if( m_oConfig.PreventLoadForCreditHold == true )
			{
				if( m_dtShipmentWorkOrders.Rows.Count > 0 )
				{
					// Only the first row's CreditHold is read; the string "1" means a hold, and
					// DBNull means none.
					IsOnHold = m_dtShipmentWorkOrders.Rows[0]["CreditHold"] != DBNull.Value
							&& m_dtShipmentWorkOrders.Rows[0]["CreditHold"].ToString() == "1";
				}
			}
			m_bIsClientCreditHold = IsOnHold;
			return IsOnHold;
		}

		/// <summary>
		/// Populates the work order grid with the scanned work orders or the remaining work orders and containers
		/// depending on what the (1) scanner input or (2) manual key entry was
		/// </summary>
		///<remarks>Based on Scanning Input of Work orders or Containers </remarks>
		private void PopulateWorkOrdersToGrid()
		{
			// When all work orders are shown, no filter is set, and the fresh BindingSource from
			// the last reload shows every row.
			if( m_oConfig.ScanToShipmentShowAllWorkOrders == false )
			{
				m_bsShipmentWorkOrders.Filter = m_sScannedFilter;
			}
			shipmentDetails1.ClearAssemblyDetails();
			shipmentDetails1.ClearWODetails();
			shipmentDetails1.PopulateWorkOrderGrid(m_bsShipmentWorkOrders);
		}

		/// <summary>
		/// Describes the chaining of function calls performed when the user inputs a scanned work order or container
		/// </summary>
		/// <remarks>Call Chain: performs the following function calls in this order, each relevant to the previous call
		/// 1) Get Scanned Work Orders - specifies which work orders/containers were scanned by the user
		/// 2) Update Load Status - assigns load status for specified work orders
		/// 3) Populate Work Orders to Grid - assigns to the grid what input was scanned</remarks>
		private bool ScanningProcess()
		{
			bool blnRetVal;
			// Reset here so an old hold does not choose the message for this scan.
			m_bIsClientCreditHold = false;
			// One connection serves every update in this scan and is disposed when the block ends.
			using( SqlConnection connection = m_oDA.GetFENMEROConn() )
			{
				if( m_oConfig.AllowSplitAssemblies == false
					|| ( cboScanOption.SelectedItem != null && cboScanOption.SelectedItem.ToString() != "Assembly sequence number" ) )
				{
					GetScannedWorkOrders(m_sInput);

					if( m_IsValidInput == true )
					{
						// On false, the message from UpdateLoadStatusRevised stays on screen, but
						// the panel turns red and the error image is shown.
						if(UpdateLoadStatusRevised(m_Status, m_oDA.GetServerTime(connection),connection) == false)
						{
							SetErrorImage();
							if( m_oConfig.ErrorBeep == true )
								Scanning.MessageBeep(ZALDETIA.SchedulerNET.Properties.Resources.Warning);
							scanStatusControl1.UpdateScanStatusPanelColor(Color.Red);
							blnRetVal = m_IsValidInput;
							return blnRetVal;
						}
						// The table is replaced after the update, so the filter is re-run on the
						// new rows before the grid is rebound.
						LoadShipmentWorkOrders();
						GetScannedWorkOrders(m_sInput);
						PopulateWorkOrdersToGrid();
						shipmentDetails1.ClearSelectedCells();
						bool blnScrollToFirstElement = true;
						// Every matching row is selected, but only the first one is scrolled to.
						foreach( DataRow dr in m_dtShipmentWorkOrders.Select(m_sScannedFilter) )
						{
							if(dr["WONumber"]!=null)
							{
								if(blnScrollToFirstElement)
									shipmentDetails1.ScrollToRow(dr["WONumber"].ToString());
								shipmentDetails1.SelectWorkOrder(dr["WONumber"].ToString(),connection);
								blnScrollToFirstElement=false;
							}
						}
					}
					else
					{
						PopulateWorkOrdersToGrid();
						if( m_bIsClientCreditHold )
						{
							scanStatusControl1.UpdateScanStatusLabel("Cannot load item(s) due to credit hold. Please contact finance.");
						}
						else
						{
							if( m_Status == 1 )
							{
								scanStatusControl1.UpdateScanStatusLabel("Container #" + m_sInputNoPercent + " not planned for this shipment.");			
							}
							else
							{
								scanStatusControl1.UpdateScanStatusLabel("Work Order #" + m_sInputNoPercent + " not planned for this shipment.");
							}
						}
						scanStatusControl1.UpdateScanStatusPanelColor(Color.Red);
						SetErrorImage();
						if( m_oConfig.ErrorBeep == true )
							Scanning.MessageBeep(ZALDETIA.SchedulerNET.Properties.Resources.Warning);
					}
				}
				else
				{
					int nAsmSeq = 0;
					//try to convert the input to integer. a valid integer should be accepted, otherwise, error
					if( int.TryParse( m_sInput.Trim(), out nAsmSeq ) == true )
					{
						// The shipment number comes from the combo's display text, which must
						// parse as an int or int.Parse throws.
						AssemblySequence asmSeq = m_oDA.GetAssemblySequenceBySequenceNumber( nAsmSeq, int.Parse( cbShipments.Text ) );
						if( asmSeq.IsLoaded == false )
						{
							// The assembly's work-order number is used as the pattern without "
							// %", so it matches only that exact value unless it holds wildcards.
							GetScannedWorkOrders( asmSeq.WorkOrderNumber );

							if( m_IsValidInput == true )
							{
								bool blnIsScannedItemAlreadyLoaded = false;
								string WONumber = "";
								// If any matching row is already loaded, the scan is reported as
								// already loaded; WONumber keeps the last matching row's number.
								foreach( DataRow dr in m_dtShipmentWorkOrders.Select( m_sScannedFilter ) )
								{
									if(	dr[ "IsLoaded" ] != DBNull.Value
										&& Convert.ToBoolean( Convert.ToByte( Convert.ToInt32( dr[ "IsLoaded" ] ) ) ) == true )
									{
										blnIsScannedItemAlreadyLoaded = true;
									}
									WONumber = dr["WONumber"].ToString();
								}

								// The sequence is marked loaded whether or not its work order was
								// already loaded. The checkbox decides whether child assemblies
								// are loaded too.
								m_oDA.UpdateAssemblySequenceLoadStatus( nAsmSeq, Guid.Empty, m_oShipment.ID, true, m_oDA.User.UserID, m_oDA.User.MachineID, cbLoadChildAssemblies.Checked );
								if( blnIsScannedItemAlreadyLoaded == false )
								{
									int shipmentNum;
									scanStatusControl1.UpdateScanStatusLabel( "Assembly Sequence #"
																			+ m_sInputNoPercent + " has been loaded to shipment "
																			+ ((shipmentNum = m_oShipment.ShipmentNumber)).ToString() + "." );
								}
								else
								{
									scanStatusControl1.UpdateScanStatusLabel( "Work Order #"
																			+ WONumber + " already loaded." );
								}

								int nShipmentStatus;
								nShipmentStatus = m_oDA.UpdateShipmentStatus( connection, m_oShipment.ID );
								lblShipmentStatus.Text = ( (ShipmentStatus)nShipmentStatus ).ToString();
								// Reload and re-filter so the grid shows the updated load flags
								// before the row is selected.
								LoadShipmentWorkOrders();
								GetScannedWorkOrders( asmSeq.WorkOrderNumber );
								PopulateWorkOrdersToGrid();
								shipmentDetails1.ClearSelectedCells();
								shipmentDetails1.SelectWorkOrder(WONumber,connection);
								shipmentDetails1.ScrollToRow(WONumber);
								shipmentDetails1.SetAssemblyDetails( asmSeq );

								scanStatusControl1.UpdateScanStatusPanelColor( Color.LightGreen );
								if(m_oConfig.ErrorBeep == true)
									Scanning.MessageBeep(ZALDETIA.SchedulerNET.Properties.Resources.Ok);
							}
							else
							{
								if( m_bIsClientCreditHold )
								{
									scanStatusControl1.UpdateScanStatusLabel("Cannot load item(s) due to credit hold. Please contact finance.");
								}
								else
								{
									scanStatusControl1.UpdateScanStatusLabel( "Assembly Sequence #"
																			+ m_sInputNoPercent + " not planned for this shipment." );
								}
								scanStatusControl1.UpdateScanStatusPanelColor( Color.Red );
								if(m_oConfig.ErrorBeep == true)
									Scanning.MessageBeep(ZALDETIA.SchedulerNET.Properties.Resources.Warning);
								PopulateWorkOrdersToGrid();
								SetErrorImage();
							}
						}
						else
						{
							scanStatusControl1.UpdateScanStatusLabel( "Assembly Sequence #"
																	+ m_sInputNoPercent + " already loaded for this shipment." );
							scanStatusControl1.UpdateScanStatusPanelColor( Color.Red );
							if( m_oConfig.ErrorBeep == true )
								Scanning.MessageBeep(ZALDETIA.SchedulerNET.Properties.Resources.Warning);
							PopulateWorkOrdersToGrid();
							SetErrorImage();
						}
					}
					else
					{
						scanStatusControl1.UpdateScanStatusLabel("Invalid input: " + m_sInputNoPercent);
						scanStatusControl1.UpdateScanStatusPanelColor(Color.Red);
						if( m_oConfig.ErrorBeep == true )
						    Scanning.MessageBeep(ZALDETIA.SchedulerNET.Properties.Resources.Warning);
						SetErrorImage();
					}
				}
			}

			// Reports the last value set by GetScannedWorkOrders, or the value from an earlier
			// scan when the assembly input did not parse.
			blnRetVal =  m_IsValidInput;
			return blnRetVal;
		}

	    private void panelChooseShipment_Click(object sender, System.EventArgs e)
		{
			GrabFocus();
		
		}

		private void scanError1_Click(object sender, System.EventArgs e)
		{
			GrabFocus();
		}

		private void workOrderShipmentDetails1_Click(object sender, System.EventArgs e)
		{
			GrabFocus();
		}

		private void cboScanOption_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			GrabFocus();
			// Assembly details appear only when details are enabled, split assemblies are allowed
			// and the assembly option is chosen.
			if( m_oConfig.ScanToShipmentShowDetails == true
				&& m_oConfig.AllowSplitAssemblies == true
				&& cboScanOption.SelectedItem != null
				&& cboScanOption.SelectedItem.ToString() == "Assembly sequence number" )
			{
				if( m_oConfig.ScanAssemblyToShipmentLoadChildAssembliesVisibility != ScanAssemblyToShipmentLoadChildAssembliesVisibilityValues.AlwaysHidden )
				{
					cbLoadChildAssemblies.Visible = true;
				}
				shipmentDetails1.ShowAssemblyDetails(true);
			}
			else
			{
				// In every other case the checkbox is hidden, whatever Initialize set for its
				// visibility.
				cbLoadChildAssemblies.Visible = false;
				shipmentDetails1.ShowAssemblyDetails(false);
			}
			scanStatusControl1.SetDefaultFocusControl();
		}
		#endregion

		private void FormLoadWorkOrderToShipment_FormClosed(object sender, FormClosedEventArgs e)
		{
			// Saves the chosen shipment before notifying listeners, so the next LoadPreferences
			// can select it again.
			SavePreferences();
			if (this.UpdateShipping != null)
			{
				UpdateShipping(this, new EventArgs());
			}
		}
	}
}
