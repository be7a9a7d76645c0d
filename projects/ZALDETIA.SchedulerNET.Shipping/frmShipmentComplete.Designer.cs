using System;
using System.Collections.Generic;
using TormeVex.Scheduling;

namespace ZALDETIA.SchedulerNET.Shipping
{
	public class frmShipmentComplete : System.Windows.Forms.Form
	{
		#region Private Members

		private const string HELP_FILE_NAME = "CalnoVio.chm";
		private const string HELP_FILE_TOPIC = "CalnoVio/Shipping_Module/Complete_Shipment_Form.htm";
		private System.Windows.Forms.HelpProvider hpHelpProvider;

		private System.Windows.Forms.PictureBox pictureBox1;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.RadioButton rbtnMove;
		private System.Windows.Forms.RadioButton rbtnRemove;
		private System.Windows.Forms.Button btnCancel;
		private System.Windows.Forms.Button btnOK;
		private WorkOrderGroupList m_WorkOrderGroupList;
		private byte m_StatusWorkOrders;
		private Infragistics.Win.UltraWinGrid.UltraGrid ultraGridWorkOrders;
		private System.Windows.Forms.ComboBox cbxMove;
		private System.Windows.Forms.RadioButton rbtnMoveWO;
		private BaseDataAccess m_DataAccess;
		private ShipmentList m_ShipmentList;
		private string m_ShipmentID;
		private System.Windows.Forms.CheckBox cbxAssembliesStatus;
		private System.ComponentModel.Container components;

		#endregion

		#region public properties

		/// <summary>
		/// indicating, if assembly are completed too.
		/// </summary>
		public bool AssembliesStatus
		{
			get
			{
				return cbxAssembliesStatus.Checked;
			}
		}

		#endregion

		#region Constructor

		public frmShipmentComplete(Shipment oShipment, BaseDataAccess DataAccess)
		{
			InitializeComponent();

			hpHelpProvider = new System.Windows.Forms.HelpProvider();

			HelpButton = true;
			hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
			hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
			hpHelpProvider.SetHelpNavigator(this, System.Windows.Forms.HelpNavigator.Topic);
			hpHelpProvider.SetShowHelp(this, true);

			m_DataAccess = DataAccess;

			m_ShipmentID = oShipment.ID;

			rbtnMove.Text = "Remove the unloaded WorkOrders from this Shipment  \"" + oShipment.ShipmentNumber + " - " + oShipment.Name + "\"";

			pictureBox1.Image = System.Drawing.SystemIcons.Information.ToBitmap();

			m_WorkOrderGroupList = oShipment.WorkOrderGroups;

			PopulateData(m_WorkOrderGroupList);

			LoadData();
		}

		//Necessary to satisfy Visual Studio.NET re-load
		public frmShipmentComplete()
		{
			InitializeComponent();

			hpHelpProvider = new System.Windows.Forms.HelpProvider();

			HelpButton = true;
			hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
			hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
			hpHelpProvider.SetHelpNavigator(this, System.Windows.Forms.HelpNavigator.Topic);
			hpHelpProvider.SetShowHelp(this, true);
		}

		#endregion

		#region Regular Functions

		protected override void Dispose(bool disposing)
		{
			if (disposing)
				if (components != null)
					components.Dispose();
			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			this.pictureBox1 = new System.Windows.Forms.PictureBox();
			this.label1 = new System.Windows.Forms.Label();
			this.rbtnMove = new System.Windows.Forms.RadioButton();
			this.rbtnRemove = new System.Windows.Forms.RadioButton();
			this.btnCancel = new System.Windows.Forms.Button();
			this.btnOK = new System.Windows.Forms.Button();
			this.ultraGridWorkOrders = new Infragistics.Win.UltraWinGrid.UltraGrid();
			this.cbxMove = new System.Windows.Forms.ComboBox();
			this.rbtnMoveWO = new System.Windows.Forms.RadioButton();
			this.cbxAssembliesStatus = new System.Windows.Forms.CheckBox();
			((System.ComponentModel.ISupportInitialize)(this.ultraGridWorkOrders)).BeginInit();
			this.SuspendLayout();
			// 
			// pictureBox1
			// 
			this.pictureBox1.Location = new System.Drawing.Point(8, 8);
			this.pictureBox1.Name = "pictureBox1";
			this.pictureBox1.Size = new System.Drawing.Size(75, 52);
			this.pictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage;
			this.pictureBox1.TabIndex = 14;
			this.pictureBox1.TabStop = false;
			// 
			// label1
			// 
			this.label1.AutoSize = true;
			this.label1.Location = new System.Drawing.Point(88, 24);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(179, 13);
			this.label1.TabIndex = 13;
			this.label1.Text = "Select an action below to continue:";
			// 
			// rbtnMove
			// 
			this.rbtnMove.Location = new System.Drawing.Point(13, 96);
			this.rbtnMove.Name = "rbtnMove";
			this.rbtnMove.Size = new System.Drawing.Size(600, 17);
			this.rbtnMove.TabIndex = 12;
			this.rbtnMove.Text = "Remove unloaded work orders from this shipment ";
			this.rbtnMove.Click += new System.EventHandler(this.rbtnMove_CheckedChanged);
			// 
			// rbtnRemove
			// 
			this.rbtnRemove.Checked = true;
			this.rbtnRemove.Location = new System.Drawing.Point(13, 72);
			this.rbtnRemove.Name = "rbtnRemove";
			this.rbtnRemove.Size = new System.Drawing.Size(606, 17);
			this.rbtnRemove.TabIndex = 11;
			this.rbtnRemove.TabStop = true;
			this.rbtnRemove.Text = "Mark all work orders as loaded";
			this.rbtnRemove.Click += new System.EventHandler(this.rbtnRemove_CheckedChanged);
			// 
			// btnCancel
			// 
			this.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(608, 352);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.TabIndex = 16;
			this.btnCancel.Text = "Cancel";
			this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
			// 
			// btnOK
			// 
			this.btnOK.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
			this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.btnOK.Location = new System.Drawing.Point(520, 352);
			this.btnOK.Name = "btnOK";
			this.btnOK.TabIndex = 15;
			this.btnOK.Text = "OK";
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// ultraGridWorkOrders
			// 
			this.ultraGridWorkOrders.DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No;
			this.ultraGridWorkOrders.DisplayLayout.Override.AllowColMoving = Infragistics.Win.UltraWinGrid.AllowColMoving.WithinGroup;
			this.ultraGridWorkOrders.DisplayLayout.Override.AllowColSwapping = Infragistics.Win.UltraWinGrid.AllowColSwapping.WithinBand;
			this.ultraGridWorkOrders.DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False;
			this.ultraGridWorkOrders.DisplayLayout.Override.AllowGroupBy = Infragistics.Win.DefaultableBoolean.False;
			this.ultraGridWorkOrders.DisplayLayout.Override.AllowGroupMoving = Infragistics.Win.UltraWinGrid.AllowGroupMoving.WithinGroup;
			this.ultraGridWorkOrders.DisplayLayout.Override.AllowGroupSwapping = Infragistics.Win.UltraWinGrid.AllowGroupSwapping.WithinBand;
			this.ultraGridWorkOrders.DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.False;
			this.ultraGridWorkOrders.DisplayLayout.Override.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.RowSelect;
			this.ultraGridWorkOrders.DisplayLayout.Override.CellMultiLine = Infragistics.Win.DefaultableBoolean.True;
			this.ultraGridWorkOrders.DisplayLayout.Override.DefaultRowHeight = 50;
			this.ultraGridWorkOrders.DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti;
			this.ultraGridWorkOrders.DisplayLayout.Override.SelectTypeCell = Infragistics.Win.UltraWinGrid.SelectType.Single;
			this.ultraGridWorkOrders.DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.Single;
			this.ultraGridWorkOrders.DisplayLayout.Override.SelectTypeGroupByRow = Infragistics.Win.UltraWinGrid.SelectType.Single;
			this.ultraGridWorkOrders.DisplayLayout.Override.SelectTypeRow = Infragistics.Win.UltraWinGrid.SelectType.Single;
			this.ultraGridWorkOrders.Location = new System.Drawing.Point(16, 154);
			this.ultraGridWorkOrders.Name = "ultraGridWorkOrders";
			this.ultraGridWorkOrders.Size = new System.Drawing.Size(665, 144);
			this.ultraGridWorkOrders.TabIndex = 17;
			// 
			// cbxMove
			// 
			this.cbxMove.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cbxMove.Enabled = false;
			this.cbxMove.Location = new System.Drawing.Point(293, 117);
			this.cbxMove.Name = "cbxMove";
			this.cbxMove.Size = new System.Drawing.Size(232, 21);
			this.cbxMove.TabIndex = 19;
			// 
			// rbtnMoveWO
			// 
			this.rbtnMoveWO.Location = new System.Drawing.Point(14, 120);
			this.rbtnMoveWO.Name = "rbtnMoveWO";
			this.rbtnMoveWO.Size = new System.Drawing.Size(282, 17);
			this.rbtnMoveWO.TabIndex = 18;
			this.rbtnMoveWO.Text = "Move unloaded work orders into shipment:";
			this.rbtnMoveWO.Click += new System.EventHandler(this.rbtnMoveWO_CheckedChanged);
			// 
			// cbxAssembliesStatus
			// 
			this.cbxAssembliesStatus.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.cbxAssembliesStatus.Location = new System.Drawing.Point(348, 312);
			this.cbxAssembliesStatus.Name = "cbxAssembliesStatus";
			this.cbxAssembliesStatus.Size = new System.Drawing.Size(332, 24);
			this.cbxAssembliesStatus.TabIndex = 20;
			this.cbxAssembliesStatus.Text = "Mark all work orders as complete (may take a while)";
			// 
			// frmShipmentComplete
			// 
			this.AcceptButton = this.btnOK;
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(694, 387);
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
																		  this.cbxAssembliesStatus,
																		  this.cbxMove,
																		  this.rbtnMoveWO,
																		  this.ultraGridWorkOrders,
																		  this.btnCancel,
																		  this.btnOK,
																		  this.pictureBox1,
																		  this.label1,
																		  this.rbtnMove,
																		  this.rbtnRemove});
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "frmShipmentComplete";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Complete Shipment ";
			((System.ComponentModel.ISupportInitialize)(this.ultraGridWorkOrders)).EndInit();
			this.ResumeLayout(false);
		}

		public string ShipmentID
		{
			get { return m_ShipmentID; }
			set { m_ShipmentID = value; }
		}

		public byte StatusWorkOrders
		{
			get { return m_StatusWorkOrders; }
			set { m_StatusWorkOrders = value; }
		}

		private void PopulateData(WorkOrderGroupList oWorkOrderGroupList)
		{
			System.Data.DataTable tempwodt = null;

			if (tempwodt == null)
			{
				tempwodt = new System.Data.DataTable();
				System.Data.DataColumn tempcol = new System.Data.DataColumn();

				tempcol.Caption = "Order #";
				tempcol.ColumnName = "Order #";
				tempwodt.Columns.Add(tempcol);

				tempcol = new System.Data.DataColumn();
				tempcol.Caption = "WO #";
				tempcol.ColumnName = "WO #";
				tempwodt.Columns.Add(tempcol);

				tempcol = new System.Data.DataColumn();
				tempcol.Caption = "Customer";
				tempcol.ColumnName = "Customer";
				tempwodt.Columns.Add(tempcol);

				tempcol = new System.Data.DataColumn();
				tempcol.Caption = "PO #";
				tempcol.ColumnName = "PO #";
				tempwodt.Columns.Add(tempcol);

				tempcol = new System.Data.DataColumn();
				tempcol.Caption = "Ship Qty";
				tempcol.ColumnName = "Ship Qty";
				tempwodt.Columns.Add(tempcol);

				tempcol = new System.Data.DataColumn();
				tempcol.Caption = "Load Qty";
				tempcol.ColumnName = "Load Qty";
				tempwodt.Columns.Add(tempcol);

				tempcol.Dispose();
				tempcol = null;
			}

			tempwodt.Clear();

			for (int i = 0; i < oWorkOrderGroupList.Count; i++)
			{
				WorkOrderGroup woGroup = oWorkOrderGroupList[i];

				if (woGroup.WorkOrders.Count > 0 && woGroup.QuantityLoaded != woGroup.Quantity)
				{
					WorkOrder wo = woGroup.WorkOrders[0];

					System.Data.DataRow temprow = tempwodt.NewRow();

					string strWorkOrdderId = wo.WorkOrderNumber.Trim();

					int position = strWorkOrdderId.IndexOf(" ");

					if (position > 0)
					{
						strWorkOrdderId = strWorkOrdderId.Substring(0, position);
						strWorkOrdderId = strWorkOrdderId.Trim();
					}

					temprow["Order #"] = wo.QuoteNumber;
					temprow["WO #"] = strWorkOrdderId;
					temprow["Customer"] = wo.BillName;
					temprow["PO #"] = wo.PONumber;
					temprow["Ship Qty"] = woGroup.Quantity;
					temprow["Load Qty"] = woGroup.QuantityLoaded;

					tempwodt.Rows.Add(temprow);

					temprow = null;
				}
			}

			ultraGridWorkOrders.BeginUpdate();
			ultraGridWorkOrders.DataSource = tempwodt;
			ultraGridWorkOrders.EndUpdate();

			if (tempwodt.Rows.Count == 0)
			{
				rbtnMove.Enabled = false;
				ultraGridWorkOrders.Enabled = false;
				rbtnMoveWO.Enabled = false;
			}
		}

		private void btnCancel_Click(object sender, System.EventArgs e)
		{
			this.DialogResult = System.Windows.Forms.DialogResult.Cancel;
		}

		private void btnOK_Click(object sender, System.EventArgs e)
		{
			if (rbtnRemove.Checked)
			{
				m_StatusWorkOrders = 1;
			}
			else if (rbtnMove.Checked)
			{
				m_StatusWorkOrders = 2;
			}
			else if (rbtnMoveWO.Checked)
			{
				m_StatusWorkOrders = 3;
				if (cbxMove.SelectedIndex != -1)
				{
					string strShipmentId = cbxMove.SelectedValue.ToString();
					ShipmentID = strShipmentId;
				}
			}

			this.DialogResult = System.Windows.Forms.DialogResult.Yes;
		}

		private void rbtnRemove_CheckedChanged(object sender, System.EventArgs e)
		{
			this.rbtnMove.Checked = false;
			this.rbtnRemove.Checked = true;
			ultraGridWorkOrders.Enabled = true;
			rbtnMoveWO.Checked = false;
			cbxMove.Enabled = false;
		}

		private void rbtnMove_CheckedChanged(object sender, System.EventArgs e)
		{
			this.rbtnMove.Checked = true;
			this.rbtnRemove.Checked = false;
			ultraGridWorkOrders.Enabled = true;
			rbtnMoveWO.Checked = false;
			cbxMove.Enabled = false;
		}

		private void rbtnMoveWO_CheckedChanged(object sender, System.EventArgs e)
		{
			this.rbtnMove.Checked = false;
			this.rbtnRemove.Checked = false;
			ultraGridWorkOrders.Enabled = true;
			rbtnMoveWO.Checked = true;
			cbxMove.Enabled = true;
		}

		private void LoadData()
		{
			ShipmentStatus[] ShipmentStats = new ShipmentStatus[] { ShipmentStatus.Incomplete, ShipmentStatus.Complete, ShipmentStatus.Closed };
			m_ShipmentList = m_DataAccess.GetShipments(ShipmentStats);

			System.Data.DataTable temptbl = null;

			if (temptbl == null)
			{
				temptbl = new System.Data.DataTable();
				System.Data.DataColumn tempcol = new System.Data.DataColumn();

				tempcol.Caption = "ID";
				tempcol.ColumnName = "ID";
				temptbl.Columns.Add(tempcol);

				tempcol = new System.Data.DataColumn();
				tempcol.Caption = "Description";
				tempcol.ColumnName = "Description";
				temptbl.Columns.Add(tempcol);

				tempcol.Dispose();
				tempcol = null;
			}

			temptbl.Clear();

			foreach (Shipment oShipment in m_ShipmentList)
			{
				if (oShipment.ID != m_ShipmentID)
				{
					System.Data.DataRow temprow = temptbl.NewRow();
					temprow["Description"] = oShipment.ShipmentNumber + " - " + oShipment.Name;
					temprow["ID"] = oShipment.ID;

					temptbl.Rows.Add(temprow);
					temprow = null;
				}
			}

			cbxMove.BeginUpdate();
			cbxMove.ValueMember = "ID";
			cbxMove.DisplayMember = "Description";
			cbxMove.DataSource = temptbl;
			cbxMove.EndUpdate();

			if (cbxMove.Items.Count > 0)
			{
				cbxMove.SelectedIndex = 0;
			}
			else
			{
				rbtnMoveWO.Enabled = false;
				cbxMove.Enabled = false;
			}
		}

		#endregion
	}
}
