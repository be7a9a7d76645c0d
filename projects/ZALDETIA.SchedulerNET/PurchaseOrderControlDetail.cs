/*
 * A Windows Forms user control that lists the purchase orders for one work order and part sequence
 * and lets the user print or fax their reports. Initialize must be called first. It stores the
 * data access object and configuration and fills the status, FOB and ship-method combos. It then
 * loads the purchased parts, fills the header labels and PO fields, and binds the parts to the
 * grid. Selecting a grid row reloads the PO fields for that row's order, double-clicking raises
 * OnPurchaseOrderShow, and the Print and Fax buttons open a report chooser holding the reports the
 * current user may see.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Data;
using System.Windows.Forms;

using ZALDETIA.ApplicationObject;
using TormeVex.Scheduling;
using ZALDETIA.SchedulerNET;

namespace ZALDETIA.SchedulerNET
{
	/// <summary>
	/// Signature of OnPurchaseOrderShow; it receives the PO number of the double-clicked grid row.
	/// </summary>
	public delegate void OnPurchaseOrderShowEventHandler(int PurchaseOrderNumber);
	public class PurchaseOrderControlDetail : System.Windows.Forms.UserControl
	{
		/// <summary>
		/// Values passed to PrintFaxPurchaseOrder to choose whether the report chooser opens in
		/// print mode or fax mode.
		/// </summary>
		private const int PRINT	= 0;
		private const int FAX	= 1;

		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.Button btnCancel;
		private System.Windows.Forms.Panel panel2;
		private System.Windows.Forms.Panel panel3;

		private ZALDETIA.InventoryManager.ApplicationObject m_oAppObj;

		/// <summary>
		/// Purchased parts returned for the work order and part sequence; the selection handlers
		/// use grid row indices as indices into this list.
		/// </summary>
		private System.Collections.ArrayList m_aPurchasedParts;
		/// <summary>
		/// Loaded in Initialize only when a work order id is given; while it is null, print and fax
		/// return without doing anything.
		/// </summary>
		private PurchaseOrder m_oPurchaseOrder;
		private BaseDataAccess m_oDA;
		/// <summary>
		/// Folder of this assembly, handed to the reporting logic.
		/// </summary>
		private string sAppPath;
		private bool bEdit;
		private SchedulerConfiguration m_oSchedulerConfiguration;
		private System.Windows.Forms.GroupBox groupBox2;
		private bool m_bIsStock;
		/// <summary>
		/// Status of the PO currently shown, set on load and again on each row selection.
		/// </summary>
		private TormeVex.Scheduling.PurchasedPartStatusEnum m_PurchaseOrderOriginalStatus;
		private Infragistics.Win.UltraWinGrid.UltraGrid ultraGridParts;

		public event OnPurchaseOrderShowEventHandler OnPurchaseOrderShow;

		/// <summary>
		/// Table bound to the grid; it is built once, then cleared and refilled on each population.
		/// </summary>
		private System.Data.DataTable m_DT;
		private System.Windows.Forms.Button btnClose;
		private System.Windows.Forms.Label lblDescription;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.GroupBox groupBox1;
		private System.Windows.Forms.Label lblMessage;
		private System.Windows.Forms.ComboBox comboStatus;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.DateTimePicker dtpExpectedDate;
		private System.Windows.Forms.TextBox txtShippingCost;
		private System.Windows.Forms.Label label6;
		private System.Windows.Forms.Label label5;
		private System.Windows.Forms.Label label4;
		private System.Windows.Forms.Label label3;
		private System.Windows.Forms.Label label7;
		private System.Windows.Forms.Label label11;
		private System.Windows.Forms.Label lblSONumber;
		private System.Windows.Forms.Label lblPartNumber;
		private System.Windows.Forms.Label lblPartSeqNumber;
		private System.Windows.Forms.ComboBox comboFOB;
		private System.Windows.Forms.ComboBox comboPOShipMethod;
		private System.Windows.Forms.Label label8;
		private System.Windows.Forms.Button btnPrint;
		private System.Windows.Forms.Button btnFax;
		/// <summary>
		/// Initialize sets this to false when no purchased parts are found; it stays true when the
		/// work order id is the empty Guid.
		/// </summary>
		public bool m_StatusPurchasedParts = true;
		public bool StatusPurchasedParts
		{
			get{return m_StatusPurchasedParts;}
			set{m_StatusPurchasedParts = value;}
		}

		System.Drawing.Icon m_icon;
		private ZALDETIA.ApplicationObject.clsApplicationObject m_appObject;
		/// <summary>
		/// Fax/email method of the PO last loaded or double-clicked, passed to the reporting logic.
		/// </summary>
		private int m_iPOFaxEmailMethod;
		private System.ComponentModel.Container components = null;
		public string Message
		{
			set{lblMessage.Text = value;}
		}

		public bool isStock
		{
			get {return m_bIsStock;}
			set {m_bIsStock = value;}
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="PurchaseOrderControlDetail"/> class.
		/// </summary>
		public PurchaseOrderControlDetail(System.Drawing.Icon icon, ZALDETIA.ApplicationObject.clsApplicationObject clsAppObject)
		{
			// Kept only to be handed to the reporting logic when printing or faxing.
			m_icon = icon;
			m_appObject = clsAppObject;

			InitializeComponent();
			// Created after the designer controls; Initialize configures it later with the
			// scheduler configuration.
			m_oAppObj = new ZALDETIA.InventoryManager.ApplicationObject();
		}

		protected override void Dispose( bool disposing )
		{
			m_oAppObj = null;

			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			this.panel1 = new System.Windows.Forms.Panel();
			this.btnPrint = new System.Windows.Forms.Button();
			this.btnClose = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.btnFax = new System.Windows.Forms.Button();
			this.panel2 = new System.Windows.Forms.Panel();
			this.lblPartSeqNumber = new System.Windows.Forms.Label();
			this.lblPartNumber = new System.Windows.Forms.Label();
			this.lblSONumber = new System.Windows.Forms.Label();
			this.label7 = new System.Windows.Forms.Label();
			this.label3 = new System.Windows.Forms.Label();
			this.label1 = new System.Windows.Forms.Label();
			this.lblDescription = new System.Windows.Forms.Label();
			this.label11 = new System.Windows.Forms.Label();
			this.panel3 = new System.Windows.Forms.Panel();
			this.groupBox1 = new System.Windows.Forms.GroupBox();
			this.label8 = new System.Windows.Forms.Label();
			this.comboFOB = new System.Windows.Forms.ComboBox();
			this.comboPOShipMethod = new System.Windows.Forms.ComboBox();
			this.lblMessage = new System.Windows.Forms.Label();
			this.comboStatus = new System.Windows.Forms.ComboBox();
			this.label2 = new System.Windows.Forms.Label();
			this.dtpExpectedDate = new System.Windows.Forms.DateTimePicker();
			this.txtShippingCost = new System.Windows.Forms.TextBox();
			this.label6 = new System.Windows.Forms.Label();
			this.label5 = new System.Windows.Forms.Label();
			this.label4 = new System.Windows.Forms.Label();
			this.groupBox2 = new System.Windows.Forms.GroupBox();
			this.ultraGridParts = new Infragistics.Win.UltraWinGrid.UltraGrid();
			this.panel1.SuspendLayout();
			this.panel2.SuspendLayout();
			this.panel3.SuspendLayout();
			this.groupBox1.SuspendLayout();
			this.groupBox2.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.ultraGridParts)).BeginInit();
			this.SuspendLayout();
			// 
			// panel1
			// 
			this.panel1.Controls.AddRange(new System.Windows.Forms.Control[] {this.btnPrint,
																				 this.btnClose,
																				 this.btnCancel,
																				 this.btnFax});
			this.panel1.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.panel1.Location = new System.Drawing.Point(0, 408);
			this.panel1.Name = "panel1";
			this.panel1.Size = new System.Drawing.Size(512, 40);
			this.panel1.TabIndex = 1;
			// 
			// btnPrint
			// 
			this.btnPrint.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.btnPrint.Location = new System.Drawing.Point(268, 8);
			this.btnPrint.Name = "btnPrint";
			this.btnPrint.TabIndex = 0;
			this.btnPrint.Text = "Print";
			this.btnPrint.Click += new System.EventHandler(this.btnPrint_Click);
			// 
			// btnClose
			// 
			this.btnClose.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnClose.Location = new System.Drawing.Point(428, 8);
			this.btnClose.Name = "btnClose";
			this.btnClose.TabIndex = 2;
			this.btnClose.Text = "Close";
			// 
			// btnCancel
			// 
			this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(428, 8);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.TabIndex = 1;
			this.btnCancel.Text = "Cancel";
			// 
			// btnFax
			// 
			this.btnFax.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.btnFax.Location = new System.Drawing.Point(348, 8);
			this.btnFax.Name = "btnFax";
			this.btnFax.TabIndex = 1;
			this.btnFax.Text = "Fax";
			this.btnFax.Click += new System.EventHandler(this.btnFax_Click);
			// 
			// panel2
			// 
			this.panel2.Controls.AddRange(new System.Windows.Forms.Control[] {this.lblPartSeqNumber,
																				 this.lblPartNumber,
																				 this.lblSONumber,
																				 this.label7,
																				 this.label3,
																				 this.label1,
																				 this.lblDescription,
																				 this.label11});
			this.panel2.Dock = System.Windows.Forms.DockStyle.Top;
			this.panel2.Name = "panel2";
			this.panel2.Size = new System.Drawing.Size(512, 80);
			this.panel2.TabIndex = 3;
			// 
			// lblPartSeqNumber
			// 
			this.lblPartSeqNumber.Location = new System.Drawing.Point(112, 56);
			this.lblPartSeqNumber.Name = "lblPartSeqNumber";
			this.lblPartSeqNumber.Size = new System.Drawing.Size(88, 16);
			this.lblPartSeqNumber.TabIndex = 9;
			this.lblPartSeqNumber.TextAlign=System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lblPartNumber
			// 
			this.lblPartNumber.Location = new System.Drawing.Point(112, 32);
			this.lblPartNumber.Name = "lblPartNumber";
			this.lblPartNumber.Size = new System.Drawing.Size(88, 16);
			this.lblPartNumber.TabIndex = 8;
			this.lblPartNumber.TextAlign=System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lblSONumber
			// 
			this.lblSONumber.Location = new System.Drawing.Point(112, 8);
			this.lblSONumber.Name = "lblSONumber";
			this.lblSONumber.Size = new System.Drawing.Size(88, 16);
			this.lblSONumber.TabIndex = 7;
			this.lblSONumber.TextAlign=System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// label7
			// 
			this.label7.Location = new System.Drawing.Point(8, 56);
			this.label7.Name = "label7";
			this.label7.Size = new System.Drawing.Size(96, 16);
			this.label7.TabIndex = 6;
			this.label7.Text = "Part Sequence# :";
			this.label7.TextAlign=System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// label3
			// 
			this.label3.Location = new System.Drawing.Point(8, 32);
			this.label3.Name = "label3";
			this.label3.Size = new System.Drawing.Size(96, 16);
			this.label3.TabIndex = 5;
			this.label3.Text = "Part# :";
			this.label3.TextAlign=System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// label1
			// 
			this.label1.Location = new System.Drawing.Point(216, 8);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(72, 16);
			this.label1.TabIndex = 4;
			this.label1.Text = "Description :";
			// 
			// lblDescription
			// 
			this.lblDescription.Location = new System.Drawing.Point(216, 32);
			this.lblDescription.Name = "lblDescription";
			this.lblDescription.Size = new System.Drawing.Size(288, 40);
			this.lblDescription.TabIndex = 3;
			// 
			// label11
			// 
			this.label11.Location = new System.Drawing.Point(8, 8);
			this.label11.Name = "label11";
			this.label11.Size = new System.Drawing.Size(96, 16);
			this.label11.TabIndex = 2;
			this.label11.Text = "SO# :";
			this.label11.TextAlign=System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// panel3
			// 
			this.panel3.Controls.AddRange(new System.Windows.Forms.Control[] {this.groupBox1});
			this.panel3.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.panel3.Location = new System.Drawing.Point(0, 248);
			this.panel3.Name = "panel3";
			this.panel3.Size = new System.Drawing.Size(512, 160);
			this.panel3.TabIndex = 3;
			// 
			// groupBox1
			// 
			this.groupBox1.Controls.AddRange(new System.Windows.Forms.Control[] {this.label8,
																					this.comboFOB,
																					this.comboPOShipMethod,
																					this.lblMessage,
																					this.comboStatus,
																					this.label2,
																					this.dtpExpectedDate,
																					this.txtShippingCost,
																					this.label6,
																					this.label5,
																					this.label4});
			this.groupBox1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.groupBox1.Name = "groupBox1";
			this.groupBox1.Size = new System.Drawing.Size(512, 160);
			this.groupBox1.TabIndex = 0;
			this.groupBox1.TabStop = false;
			// 
			// label8
			// 
			this.label8.Location = new System.Drawing.Point(16, 94);
			this.label8.Name = "label8";
			this.label8.Size = new System.Drawing.Size(100, 16);
			this.label8.TabIndex = 20;
			this.label8.Text = "Free On Board";
			this.label8.TextAlign=System.Drawing.ContentAlignment.MiddleRight;
			// 
			// comboFOB
			// 
			this.comboFOB.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.comboFOB.Enabled = false;
			this.comboFOB.Location = new System.Drawing.Point(124, 92);
			this.comboFOB.Name = "comboFOB";
			this.comboFOB.Size = new System.Drawing.Size(200, 21);
			this.comboFOB.TabIndex = 3;
			// 
			// comboPOShipMethod
			// 
			this.comboPOShipMethod.Enabled = false;
			this.comboPOShipMethod.Location = new System.Drawing.Point(123, 20);
			this.comboPOShipMethod.Name = "comboPOShipMethod";
			this.comboPOShipMethod.Size = new System.Drawing.Size(200, 21);
			this.comboPOShipMethod.TabIndex = 0;
			// 
			// lblMessage
			// 
			this.lblMessage.Location = new System.Drawing.Point(332, 29);
			this.lblMessage.Name = "lblMessage";
			this.lblMessage.Size = new System.Drawing.Size(168, 107);
			this.lblMessage.TabIndex = 17;
			// 
			// comboStatus
			// 
			this.comboStatus.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.comboStatus.Enabled = false;
			this.comboStatus.Location = new System.Drawing.Point(124, 116);
			this.comboStatus.Name = "comboStatus";
			this.comboStatus.Size = new System.Drawing.Size(200, 21);
			this.comboStatus.TabIndex = 4;
			// 
			// label2
			// 
			this.label2.Location = new System.Drawing.Point(12, 115);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(100, 16);
			this.label2.TabIndex = 16;
			this.label2.Text = "Status";
			this.label2.TextAlign=System.Drawing.ContentAlignment.MiddleRight;
			// 
			// dtpExpectedDate
			// 
			this.dtpExpectedDate.Enabled = false;
			this.dtpExpectedDate.Location = new System.Drawing.Point(124, 45);
			this.dtpExpectedDate.Name = "dtpExpectedDate";
			this.dtpExpectedDate.TabIndex = 1;
			// 
			// txtShippingCost
			// 
			this.txtShippingCost.Enabled = false;
			this.txtShippingCost.Location = new System.Drawing.Point(124, 69);
			this.txtShippingCost.Name = "txtShippingCost";
			this.txtShippingCost.Size = new System.Drawing.Size(200, 20);
			this.txtShippingCost.TabIndex = 2;
			this.txtShippingCost.Text = "";
			// 
			// label6
			// 
			this.label6.Location = new System.Drawing.Point(12, 69);
			this.label6.Name = "label6";
			this.label6.Size = new System.Drawing.Size(100, 16);
			this.label6.TabIndex = 15;
			this.label6.Text = "Shipping Cost";
			this.label6.TextAlign=System.Drawing.ContentAlignment.MiddleRight;
			// 
			// label5
			// 
			this.label5.Location = new System.Drawing.Point(12, 45);
			this.label5.Name = "label5";
			this.label5.Size = new System.Drawing.Size(100, 16);
			this.label5.TabIndex = 14;
			this.label5.Text = "Expected Date";
			this.label5.TextAlign=System.Drawing.ContentAlignment.MiddleRight;
			// 
			// label4
			// 
			this.label4.Location = new System.Drawing.Point(12, 21);
			this.label4.Name = "label4";
			this.label4.Size = new System.Drawing.Size(100, 16);
			this.label4.TabIndex = 13;
			this.label4.Text = "Shipping Method";
			this.label4.TextAlign=System.Drawing.ContentAlignment.MiddleRight;
			// 
			// groupBox2
			// 
			this.groupBox2.Controls.AddRange(new System.Windows.Forms.Control[] {this.ultraGridParts});
			this.groupBox2.Dock = System.Windows.Forms.DockStyle.Fill;
			this.groupBox2.Location = new System.Drawing.Point(0, 80);
			this.groupBox2.Name = "groupBox2";
			this.groupBox2.Size = new System.Drawing.Size(512, 168);
			this.groupBox2.TabIndex = 3;
			this.groupBox2.TabStop = false;
			this.groupBox2.Text = "Purchase Order(s)";
			// 
			// ultraGridParts
			// 
			this.ultraGridParts.DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No;
			this.ultraGridParts.DisplayLayout.Override.AllowColMoving = Infragistics.Win.UltraWinGrid.AllowColMoving.NotAllowed;
			this.ultraGridParts.DisplayLayout.Override.AllowColSwapping = Infragistics.Win.UltraWinGrid.AllowColSwapping.NotAllowed;
			this.ultraGridParts.DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False;
			this.ultraGridParts.DisplayLayout.Override.AllowGroupBy = Infragistics.Win.DefaultableBoolean.False;
			this.ultraGridParts.DisplayLayout.Override.AllowGroupMoving = Infragistics.Win.UltraWinGrid.AllowGroupMoving.NotAllowed;
			this.ultraGridParts.DisplayLayout.Override.AllowGroupSwapping = Infragistics.Win.UltraWinGrid.AllowGroupSwapping.NotAllowed;
			this.ultraGridParts.DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.False;
			this.ultraGridParts.DisplayLayout.Override.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.RowSelect;
			this.ultraGridParts.DisplayLayout.Override.CellMultiLine = Infragistics.Win.DefaultableBoolean.True;
			this.ultraGridParts.DisplayLayout.Override.DefaultRowHeight = 50;
			this.ultraGridParts.DisplayLayout.Override.SelectTypeCell = Infragistics.Win.UltraWinGrid.SelectType.Single;
			this.ultraGridParts.DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.Single;
			this.ultraGridParts.DisplayLayout.Override.SelectTypeGroupByRow = Infragistics.Win.UltraWinGrid.SelectType.Single;
			this.ultraGridParts.DisplayLayout.Override.SelectTypeRow = Infragistics.Win.UltraWinGrid.SelectType.Single;
			this.ultraGridParts.Dock = System.Windows.Forms.DockStyle.Fill;
			this.ultraGridParts.Location = new System.Drawing.Point(3, 16);
			this.ultraGridParts.Name = "ultraGridParts";
			this.ultraGridParts.Size = new System.Drawing.Size(506, 149);
			this.ultraGridParts.TabIndex = 6;
			this.ultraGridParts.AfterSelectChange += new Infragistics.Win.UltraWinGrid.AfterSelectChangeEventHandler(this.ultraGridParts_AfterSelectChange);
			this.ultraGridParts.DoubleClick += new System.EventHandler(this.ultraGridParts_DoubleClick);
			// 
			// PurchaseOrderControlDetail
			// 
			this.Controls.AddRange(new System.Windows.Forms.Control[] {this.groupBox2,
																		  this.panel3,
																		  this.panel2,
																		  this.panel1});
			this.Name = "PurchaseOrderControlDetail";
			this.Size = new System.Drawing.Size(512, 448);
			this.panel1.ResumeLayout(false);
			this.panel2.ResumeLayout(false);
			this.panel3.ResumeLayout(false);
			this.groupBox1.ResumeLayout(false);
			this.groupBox2.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.ultraGridParts)).EndInit();
			this.ResumeLayout(false);

		}

		/// <summary>
		/// Must run before any button or grid event, since those handlers use the data access
		/// object set here.
		/// </summary>
		public void Initialize(BaseDataAccess da, string WorkOrderID, string PartSequenceID, SchedulerConfiguration oSchedulerConfiguration)
		{
			sAppPath = typeof(PurchaseOrderControlDetail).Assembly.Location;
			// Drops the file name, so C:\App\Sched.dll becomes C:\App.
			sAppPath = sAppPath.Substring(0, sAppPath.LastIndexOf("\\"));

			m_oSchedulerConfiguration = oSchedulerConfiguration;

			m_oAppObj.Initialize(m_oSchedulerConfiguration);

			m_oDA = da;
			// The combos are filled before any values are assigned, so SelectedValue and
			// SelectedItem below have items to match.
			this.PopulateStatusCombo();
			this.PopulateFreeOnBoard();
			this.PopulatePOShipMethod();

			// An empty Guid string means there is no work order: print stays disabled, nothing is
			// loaded and m_oPurchaseOrder stays null.
			btnPrint.Enabled = WorkOrderID != System.Guid.Empty.ToString();
			if (WorkOrderID != System.Guid.Empty.ToString())
			{
				bEdit = true;

				m_oPurchaseOrder = new PurchaseOrder();
				m_oPurchaseOrder.Initialize(m_oDA);

				m_aPurchasedParts = m_oPurchaseOrder.GetPurchasedParts(WorkOrderID, PartSequenceID);

				if(m_aPurchasedParts.Count == 0)
				{
					StatusPurchasedParts = false;						
				}

				if(m_aPurchasedParts.Count > 0)
				{
					// The header labels come from the first purchased part only.
					lblSONumber.Text = ((PurchasedPart) m_aPurchasedParts[0]).SONumber.ToString();
					lblPartNumber.Text = ((PurchasedPart) m_aPurchasedParts[0]).PartNumber.ToString();
					lblPartSeqNumber.Text = ((PurchasedPart) m_aPurchasedParts[0]).PartSequenceNumber.ToString();
					lblDescription.Text = ((PurchasedPart) m_aPurchasedParts[0]).Description.ToString();
				}

				groupBox1.Text = "Purchase Order Information (PO# : " + m_oPurchaseOrder.PurchaseOrderNumber + ")";

				isStock = m_oPurchaseOrder.IsStock;

				if (!m_oPurchaseOrder.ShippingCostISNull)
				{
					txtShippingCost.Text = m_oPurchaseOrder.ShippingCost.ToString();
				}

				comboPOShipMethod.Text = m_oPurchaseOrder.ShippingMethod;

				// Matched against the FOBID ValueMember set in PopulateFreeOnBoard.
				comboFOB.SelectedValue = m_oPurchaseOrder.FOBID;

				// DateTime.MinValue marks a missing expected date; in that case the picker keeps
				// its current value.
				if (m_oPurchaseOrder.ExpectedDate != DateTime.MinValue)
				{
					dtpExpectedDate.Value = m_oPurchaseOrder.ExpectedDate;
				}

				m_PurchaseOrderOriginalStatus = m_oPurchaseOrder.PurchasedPartStatusEnum;
				
				// This works because the combo holds the enum values themselves, not strings.
				comboStatus.SelectedItem = m_oPurchaseOrder.PurchasedPartStatusEnum;

				if (m_aPurchasedParts != null)
				{
					PopulatePartsListToUltraWinGrid();
				}
			}
		}

		/// <summary>
		/// Rebuilds the grid from m_aPurchasedParts and refreshes the fax/email method from the PO
		/// of the last row added.
		/// </summary>
		private void PopulatePartsListToUltraWinGrid()
		{
			if (m_DT == null)
			{
				m_DT = new System.Data.DataTable();
				System.Data.DataColumn dc;

				dc = new System.Data.DataColumn();
				dc.Caption = "POID";
				dc.ColumnName = "POID";
				m_DT.Columns.Add(dc);
				
				dc = new System.Data.DataColumn();
				dc.Caption = "PO#";
				dc.ColumnName = "PO#";
				m_DT.Columns.Add(dc);

				dc = new System.Data.DataColumn();
				dc.Caption = "Quantity";
				dc.ColumnName = "Quantity";
				m_DT.Columns.Add(dc);

				dc = new System.Data.DataColumn();
				dc.Caption = "Received Qty";
				dc.ColumnName = "Received Qty";
				m_DT.Columns.Add(dc);

				dc = new System.Data.DataColumn();
				dc.Caption = "Purchased Part Status";
				dc.ColumnName = "Purchased Part Status";
				m_DT.Columns.Add(dc);

				dc.Dispose();
				dc = null;
			}

				// Clear removes the rows but keeps the columns built above.
				m_DT.Clear();
			
			// Holds the PO id of the last part added. If every part is flagged for deletion, or
			// the list is empty, it stays the empty Guid and the fax/email method is not
			// refreshed.
			string POID = System.Guid.Empty.ToString();

                foreach(PurchasedPart p in m_aPurchasedParts)
				{
					// Parts flagged for deletion get no grid row.
					if(!p.isFlaggedForDeletion)
					{
						System.Data.DataRow dr = m_DT.NewRow();
						dr["POID"] = p.PurchaseOrderID;
						POID = p.PurchaseOrderID;
						dr["PO#"] = p.PONumber;
						dr["Quantity"] = p.Quantity;
						dr["Received Qty"] = p.QuantityReceived;
						dr["Purchased Part Status"] = p.Status;
						m_DT.Rows.Add(dr);
                    
						dr = null;
					}
				}
			
			if (POID != System.Guid.Empty.ToString())
			{
				m_iPOFaxEmailMethod = m_oDA.GetPOFaxEmailMethod(POID);
			}
			ultraGridParts.DataSource = m_DT;
			// Hides the POID column; the guard skips this when binding produced no band or
			// columns.
			if (ultraGridParts.DisplayLayout.Bands.Count > 0 && ultraGridParts.DisplayLayout.Bands[0].Columns.Count > 0)
            {
				ultraGridParts.DisplayLayout.Bands[0].Columns[0].Hidden = true;
			}
		}

		private void PopulateStatusCombo()
		{
			// Adds one item for each value of the enum, so comboStatus.SelectedItem can take an
			// enum value directly.
			comboStatus.Items.Clear();

			foreach (PurchasedPartStatusEnum p in Enum.GetValues(typeof(PurchasedPartStatusEnum)))
			{
				comboStatus.Items.Add(p);
			}

			
		}

		/// <summary>
		/// Returns the index of the first selected row, or -1 when none is selected; the grid
		/// allows only single row selection.
		/// </summary>
		private int GetSelectedPart()
		{
			for (int i = 0; i < ultraGridParts.Rows.Count; i++)
			{
				if (ultraGridParts.Rows[i].Selected)
				{
					return i;
				}
			}
			return -1;
		}

		/// <summary>
		/// Prints the/or fax purchase order.
		/// </summary>
		private void PrintFaxPurchaseOrder(int printFax)
		{
			if (m_oPurchaseOrder == null)
			{
				return;
			}

			if(m_oPurchaseOrder.IsStock)
			{
				return;
			}

			ArrayList aPOCIDReports;

			{
				ArrayList aAllReport = new ArrayList();

				aAllReport = m_oDA.GetReports(SchedulerActiveReportTypes.PurchaseOrder);

				ArrayList aReports = new ArrayList();

				// The two listed user ids see every purchase order report; any other user gets the
				// filtered list built below.
				if((SchedulerUserIDs.POC_I_ID.ToString() == m_oDA.GetUserID().ToString())
					|| (SchedulerUserIDs.POC_O_ID.ToString() == m_oDA.GetUserID().ToString()))
				{
					aReports = aAllReport;
				}
				else
				{
					ApplicationUser oBaseUser = m_oDA.GetApplicationUser(m_oDA.GetUserID());	
								
					// EmailType is a comma-separated list of Guids, and each entry selects one
					// mail type row; an entry that is not a Guid makes new Guid throw.
					string[] types = oBaseUser.EmailType.Split(",".ToCharArray()[0]);
				
					DataRow dr;
					for(int index=0; index < types.Length; index++)
					{
						dr = m_oDA.GetReportMailTypeNames(new Guid(types[index]));

						// A report is kept when it is linked to this PO and its department equals
						// the mail type's report type name. One mail type id admits only Issuer
						// links, another admits only Receiver links, and any other admits every
						// link.
						foreach(ActiveReport aReport in aAllReport)
						{
							aPOCIDReports = m_oDA.GetPOCIDReports(m_oPurchaseOrder.PurchaseOrderID);

							foreach(POCIDReport oPOCIDReport in aPOCIDReports)
							{
								if(oPOCIDReport.ActiveReportID.ToLower().Trim() == aReport.ActiveReportID.ToString().ToLower().Trim())
								{
									if(aReport.DepartmentName == Convert.ToString(dr["ReportTypeName"]))
									{
										if(dr["ReportMailTypesID"].ToString() == "64df8cd0-69cc-493d-ba8f-dae3c0844036")
										{
											if(oPOCIDReport.POCReportTypes == POCReportType.Issuer)
											{
												aReports.Add(aReport);
											}
										}
										else if(dr["ReportMailTypesID"].ToString() == "b5d3b599-d8c3-420a-82f7-f924e197f68d")
										{
											if(oPOCIDReport.POCReportTypes == POCReportType.Receiver)
											{
												aReports.Add(aReport);
											}
										}
										else
										{
											aReports.Add(aReport);
										}
									}
								}
							}
						}
					}
				}

				// Gets everything needed to print, view or fax the reports of this PO.
				PurchasingReportingLogic oReporting = new PurchasingReportingLogic(m_oDA, m_oPurchaseOrder, sAppPath, m_oSchedulerConfiguration, m_icon, m_appObject, m_iPOFaxEmailMethod);

				ReportChooser oReportChooser;
				// The two flags switch the chooser between print mode and fax mode.
				if(printFax == PRINT)
				{
					oReportChooser = new ReportChooser(aReports, true, false);
				}
				else
				{
					oReportChooser = new ReportChooser(aReports, false, true);
				}
				// The handlers are wired before ShowDialog, which blocks until the chooser closes;
				// the chooser is disposed afterwards.
				oReportChooser.PrintReports += new ReportChooser.OnPrintReportsHandler(oReporting.PrintReports);
				oReportChooser.ViewReport += new ReportChooser.OnViewReportHandler(oReporting.ViewReport);
				oReportChooser.FaxReports += new ReportChooser.OnFaxReportsHandler(oReporting.FaxReports);


				oReportChooser.ShowDialog(this);

				oReportChooser.Dispose();
			}
		}

		#region Date Format Check
		/// <summary>
		/// Determines whether the specified dt is date.
		/// </summary>
		/// <param name="dt">The dt.</param>
		/// <returns>
		/// 	<c>true</c> if the specified dt is date; otherwise, <c>false</c>.
		/// </returns>
		public static bool IsDate(object dt)
		{
			// True when DateTime.Parse accepts the value's text under the current culture. A null
			// value throws inside the try and so returns false.
			try
			{
				DateTime.Parse(dt.ToString());
				return true;
			}
			catch
			{
				return false;
			}
		}

		/// <summary>
		/// Determines whether the specified dt is numeric.
		/// </summary>
		/// <param name="dt">The dt.</param>
		/// <returns>
		/// 	<c>true</c> if the specified dt is numeric; otherwise, <c>false</c>.
		/// </returns>
		public static bool IsNumeric(object dt)
		{
			try
			{
				// Same pattern with decimal.Parse, e.g. "12.5" gives true and "abc" gives false;
				// null also gives false.
				decimal.Parse(dt.ToString());
				return true;
			}
			catch
			{
				return false;
			}
		}

		#endregion

		private void btnPrint_Click(object sender, System.EventArgs e)
		{
			PrintFaxPurchaseOrder(PRINT);
		}

		private void btnFax_Click(object sender, System.EventArgs e)
		{
			PrintFaxPurchaseOrder(FAX);
		}

		private void ultraGridParts_AfterSelectChange(object sender, Infragistics.Win.UltraWinGrid.AfterSelectChangeEventArgs e)
		{
			// Reloads the PO of the selected row by its id and copies its fields into the
			// controls. A null shipping cost or a MinValue date leaves the previous values on
			// screen.
			int i = GetSelectedPart();
			if (i != -1)
			{
				PurchasedPart po = (PurchasedPart)m_aPurchasedParts[i];
	
				PurchaseOrder om = m_oPurchaseOrder.LoadPurchaseOrder(m_oDA, po.PurchaseOrderID, 0);
				
				groupBox1.Text = "Purchase Order Information (PO# : " + om.PurchaseOrderNumber + ")";
				if (!om.ShippingCostISNull)
				{
					txtShippingCost.Text = om.ShippingCost.ToString();
				}

				comboPOShipMethod.Text = om.ShippingMethod;

				comboFOB.SelectedValue = om.FOBID;

				if (om.ExpectedDate != DateTime.MinValue)
				{
					dtpExpectedDate.Value = om.ExpectedDate;
				}

				m_PurchaseOrderOriginalStatus = om.PurchasedPartStatusEnum;
				
				comboStatus.SelectedItem = om.PurchasedPartStatusEnum;

				om = null;
			}
		}

		private void UnSelectedPart()
		{
			for (int i = 0; i < ultraGridParts.Rows.Count; i++)
			{
				ultraGridParts.Rows[i].Selected = false;
			}
		}

		private void PopulatePOShipMethod()
		{
			ZALDETIA.InventoryManager.POShipMethodList oPOShipMethodList = m_oDA.GetAllPOShipMethod();

			for (int iCount = 0; iCount < oPOShipMethodList.Count; iCount++)
			{
				ZALDETIA.InventoryManager.POShipMethod oPOShipMethod = oPOShipMethodList[iCount];

				comboPOShipMethod.Items.Add(oPOShipMethod.Name);
			}
		}

		private void PopulateFreeOnBoard()
		{
			ZALDETIA.InventoryManager.FreeOnBoardList oFreeOnBoardList = m_oDA.GetAllFreeOnBoard(true);

			comboFOB.DataSource = oFreeOnBoardList;
			comboFOB.DisplayMember = "Name";
			comboFOB.ValueMember = "FOBID";
		}

		/// <summary>
		/// Raises OnPurchaseOrderShow for the clicked row's PO number and refreshes the fax/email
		/// method from that PO.
		/// </summary>
		private void ultraGridParts_DoubleClick(object sender, System.EventArgs e)
		{
			int i = GetSelectedPart();

			if (i != -1)
			{
				TormeVex.Scheduling.PurchasedPart po = (TormeVex.Scheduling.PurchasedPart)m_aPurchasedParts[i];
				if (OnPurchaseOrderShow != null)
				{
					OnPurchaseOrderShow(po.PONumber);
				}

				m_iPOFaxEmailMethod = m_oDA.GetPOFaxEmailMethod(po.PurchaseOrderID);
			
			}
			// Clears the selection even when nothing was selected.
			UnSelectedPart();
		}
	}
}
