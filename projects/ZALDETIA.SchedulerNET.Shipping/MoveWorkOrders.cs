/*
 * A modal confirmation dialog that lists the work orders about to be added to or moved between
 * shipments, gives each one a drop number, and shows them in a read-only grid. The caller
 * constructs it, calls one Initialize overload, then shows it; Yes and No set the DialogResult
 * that the caller reads. Initialize sets the prompt and warning labels, zeroes the incoming drop
 * numbers, then assigns them client by client. PopulateData then builds and binds a DataTable.
 * Rows whose work order is already built, loaded or shipped get an icon and a hover tooltip.
 */
using System;
using System.Drawing;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using System.Data;
using TormeVex.Scheduling;
using Infragistics.Win.UltraWinGrid;


namespace ZALDETIA.SchedulerNET.Shipping
{
	/// <summary>
	/// Summary description for MoveWorkOrders.
	/// </summary>
	public class MoveWorkOrders : System.Windows.Forms.Form
	{
		private const string HELP_FILE_NAME = "CalnoVio.chm";
		private const string HELP_FILE_TOPIC = "CalnoVio/Intro_to_CalnoVio/Introduction_to_CalnoVio.htm";
		private HelpProvider hpHelpProvider;
		/// <summary>
		/// Tooltip text shown when hovering a row whose hidden StatusShipment cell is True.
		/// </summary>
		private string m_AllWarning = "This workorder will not add to this shipment, because this workorder already shipped !";

		/// <summary>
		/// Starts empty in the constructor; each Initialize call appends to it, so rows from an
		/// earlier call stay in the grid.
		/// </summary>
		private WorkOrderList m_alWorkOrders;
		private WorkOrderGroupList m_alWOGs;
		/// <summary>
		/// Last drop number handed out. It is seeded from the global lookup and incremented before
		/// each new allocation, so new numbers start one above it.
		/// </summary>
		int m_DropNumber;

		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Button btnYes;
		private System.Windows.Forms.Button btnNo;
		private System.Windows.Forms.PictureBox pictureBox1;
		private Infragistics.Win.UltraWinGrid.UltraGrid ultraGridWorkOrders;
		private System.Windows.Forms.Label lblStatus;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.Label label3;
		private ImageList imageList1;
		
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components = null;

		private System.Windows.Forms.ToolTip toolTip1;
		public MoveWorkOrders()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			// F1 or the caption help button opens the named topic in the help file.
			hpHelpProvider = new HelpProvider();
			this.HelpButton = true;
			this.hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
			this.hpHelpProvider.SetHelpKeyword(this,HELP_FILE_TOPIC);
			this.hpHelpProvider.SetHelpNavigator(this,HelpNavigator.Topic);
			this.hpHelpProvider.SetShowHelp(this, true);

			m_alWorkOrders = new WorkOrderList();
			// Default icon; Initialize swaps it for the warning icon when either warning flag is
			// set.
			pictureBox1.Image = System.Drawing.SystemIcons.Information.ToBitmap();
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

		/// <summary>
		/// Scans every work order in every group and raises m_DropNumber to the largest DropNumber
		/// found, then adds one. For example, drops 1, 3 and 2 with m_DropNumber at 0 give 4. A
		/// null list leaves it unchanged.
		/// </summary>
		private void FindDropNumber(WorkOrderGroupList oWorkOrderGroupList)
		{
			if(oWorkOrderGroupList != null)
			{
				for(int j = 0; j < oWorkOrderGroupList.Count; j++)
				{
					WorkOrderGroup wog = oWorkOrderGroupList[j];
					for(int z = 0; z<wog.WorkOrders.Count;z++)
					{
						WorkOrder wo = wog.WorkOrders[z];
						if(wo.DropNumber > m_DropNumber)
						{
							m_DropNumber =wo.DropNumber;
						}
					}
				}
				m_DropNumber = m_DropNumber + 1;
			}	
		}

		public void Initialize(WorkOrderList alWOs, 
			int shippmentNumber,
			ZALDETIA.SchedulerNET.ShipmentStatus status,
			bool warning,
			bool warningOverLoad,
			WorkOrderGroupList oWorkOrderGroupList)
		{
			// Any warning text carried by the incoming list is shown in red under the grid.
			if(alWOs.Warning.Length>0)
			{
				lblStatus.Text = alWOs.Warning;
			}
			// Overload for adding loose work orders to a shipment.
			m_DropNumber = ZALDETIA.SchedulerNET.Shipping.AdvancedShippingControl.FindGlobalDropNumber(oWorkOrderGroupList);
			this.Text = "Add WorkOrders into a shipment";
			// Only a completed, loaded shipment gets the note that the orders will become Shipped.
			if (status == SchedulerNET.ShipmentStatus.COMPLETED_LOADED)
			{
				label1.Text = "Do you want to add these WorkOrders into this completed Shipment #" + 
					shippmentNumber.ToString() +
					" ?\nNote: This will change the WorkOrders' status to Shipped.";
			}
			else
				label1.Text = "Do you want to add these WorkOrders into Shipment #" + 
					shippmentNumber.ToString() +
					" ?";
			if(warning)
			{
				pictureBox1.Image = SystemIcons.Warning.ToBitmap();
				label2.Visible = true;
				label2.Text = "Warning: The WorkOrders' ShipZone/ShipMethod do NOT match the Shipment's !";
			}
			if(warningOverLoad)
			{
				// Keeps the icon already set by the zone/method warning; both branches use the
				// same icon.
				if(!warning)
				{
					pictureBox1.Image = SystemIcons.Warning.ToBitmap();
				}
				label3.Visible = true;
				label3.Text = "Warning: Trailer Capacity is over load !";
			}
			if(alWOs.Count >0)
			{
				for(int i=0;i<alWOs.Count;i++)
				{
					WorkOrder tmpWorkOrder = alWOs[i];
					// Zeroing marks every incoming order as unassigned for the loop below. This
					// writes to the caller's WorkOrder objects, not copies.
					tmpWorkOrder.DropNumber = 0;
				}
				this.m_alWorkOrders.AddRange(alWOs);
				for(int k=0; k<m_alWorkOrders.Count;k++)
				{
					WorkOrder wo = m_alWorkOrders[k];
					// Zero means not yet assigned. Once an order is assigned, every other order
					// with the same client gets the same number, so later ones skip this branch.
					// Example: with m_DropNumber 4 and the lookup returning -1, orders for clients
					// 7, 9, 7 get 5, 6, 5.
					if(wo.DropNumber == 0)
					{
						int clientDropNo = AdvancedShippingControl.GetDropNumberByClient(oWorkOrderGroupList,wo.ClientID.ToString());
						// A result of -1 means no existing drop for this client, so the next
						// unused number is taken.
						if(clientDropNo == -1)
						{  
							m_DropNumber = m_DropNumber + 1;
							clientDropNo = m_DropNumber;
						}
						m_alWorkOrders[k].DropNumber = clientDropNo;
						// Spreads the number to the other orders of the same client, including
						// ones already processed.
						for(int q = 0 ;q<m_alWorkOrders.Count;q++)
						{
							WorkOrder woCheck = m_alWorkOrders[q];
							if(woCheck.ClientID == wo.ClientID)
							{
								m_alWorkOrders[q].DropNumber = wo.DropNumber;
							}
						}   
					}
				}
				PopulateData(m_alWorkOrders);
			}
		}

		/// <summary>
		/// Overload for moving grouped work orders from one shipment to another. Rows and the move
		/// prompt appear only when transferShipment is true. Otherwise the title and label1 keep
		/// their designer text.
		/// </summary>
		public void Initialize(WorkOrderGroupList alWOGs,
			bool transferShipment,
			int shippmentNumber,
			int newShippmentNumber,
			bool warning,
			bool warningOverLoad,
			WorkOrderGroupList oWorkOrderGroupList)
		{
			m_DropNumber = ZALDETIA.SchedulerNET.Shipping.AdvancedShippingControl.FindGlobalDropNumber(oWorkOrderGroupList);

			if(transferShipment)
			{
				this.Text = "Move WorkOrders into a different shipment";

				label1.Text = "Do you want to move these WorkOrders from Shipment #" + 
					shippmentNumber.ToString() +
					" to Shipment #" +
					newShippmentNumber.ToString() +
					" ?";
			}

			if(warning)
			{
				pictureBox1.Image = SystemIcons.Warning.ToBitmap();
				label2.Visible = true;
				label2.Text = "Warning: The WorkOrders' ShipZone/ShipMethod do NOT match the Shipment's !";
			}
			if(warningOverLoad)
			{
				if(!warning)
				{
					pictureBox1.Image = SystemIcons.Warning.ToBitmap();
				}
				label3.Visible = true;
				label3.Text = "Warning: Trailer Capacity is over load !";
			}

			if(transferShipment && alWOGs.Count > 0)
			{
				for(int i=0;i< alWOGs.Count;i++)
				{
					WorkOrderGroup wog = alWOGs[i];
					for(int z = 0; z<wog.WorkOrders.Count; z++)
					{
						WorkOrder tmpWorkOrder = (WorkOrder)wog.WorkOrders[z];
						// Reset for the same reason as in the other overload, so orders keep no
						// drop number from their old shipment.
						tmpWorkOrder.DropNumber = 0;
					}
					this.m_alWorkOrders.AddRange(wog.WorkOrders);
				}
				for(int k=0; k<m_alWorkOrders.Count;k++)
				{
					WorkOrder wo = m_alWorkOrders[k];
					if(wo.DropNumber == 0)
					{
						int clientDropNo = AdvancedShippingControl.GetDropNumberByClient(oWorkOrderGroupList,wo.ClientID.ToString());
						if(clientDropNo == -1)
						{ 
							m_DropNumber = m_DropNumber + 1;
							clientDropNo = m_DropNumber;
						}
						m_alWorkOrders[k].DropNumber = clientDropNo;
						for(int q = 0 ;q<m_alWorkOrders.Count;q++)
						{
							WorkOrder woCheck = m_alWorkOrders[q];
							if(woCheck.ClientID == wo.ClientID)
							{
								m_alWorkOrders[q].DropNumber = wo.DropNumber;
							}
						}   
					}
				}
			}
			// Runs even when nothing was added, binding an empty table so the grid still shows its
			// columns.
			PopulateData(m_alWorkOrders);
		}

		/// <summary>
		/// Builds a new table on every call. Column 0, StatusShipment, holds the text True or
		/// False. It is hidden and read back per row to drive the icon and tooltip. All columns are
		/// untyped strings.
		/// </summary>
		private void PopulateData (WorkOrderList oWorkOrderList)
		{
			DataTable data = null;
			if (data == null)
			{
				data = new DataTable();
				DataColumn oColumn = new DataColumn();
				oColumn.Caption ="StatusShipment";
				oColumn.ColumnName = "StatusShipment";
				data.Columns.Add(oColumn);
				
				oColumn = new DataColumn();
				oColumn.Caption ="WO #";
				oColumn.ColumnName = "WO #";
				data.Columns.Add(oColumn);

				oColumn = new DataColumn();
				oColumn.Caption ="SO #";
				oColumn.ColumnName = "SO #";
				data.Columns.Add(oColumn);

				oColumn = new DataColumn();
				oColumn.Caption ="LI Qty";
				oColumn.ColumnName = "LI Qty";
				data.Columns.Add(oColumn);

				oColumn = new DataColumn();
				oColumn.Caption ="WO Qty";
				oColumn.ColumnName = "WO Qty";
				data.Columns.Add(oColumn);

				oColumn = new DataColumn();
				oColumn.Caption ="Is Loaded";
				oColumn.ColumnName = "Is Loaded";
				data.Columns.Add(oColumn);

				oColumn = new DataColumn();
				oColumn.Caption ="Customer";
				oColumn.ColumnName = "Customer";
				data.Columns.Add(oColumn);

				oColumn = new DataColumn();
				oColumn.Caption ="Address1";
				oColumn.ColumnName = "Address1";
				data.Columns.Add(oColumn);

				oColumn = new DataColumn();
				oColumn.Caption ="Address2";
				oColumn.ColumnName = "Address2";
				data.Columns.Add(oColumn);

				oColumn = new DataColumn();
				oColumn.Caption ="Address3";
				oColumn.ColumnName = "Address3";
				data.Columns.Add(oColumn);

				oColumn = new DataColumn();
				oColumn.Caption ="City";
				oColumn.ColumnName = "City";
				data.Columns.Add(oColumn);

				oColumn = new DataColumn();
				oColumn.Caption ="State";
				oColumn.ColumnName = "State";
				data.Columns.Add(oColumn);

				oColumn = new DataColumn();
				oColumn.Caption ="Ship Zone";
				oColumn.ColumnName = "Ship Zone";
				data.Columns.Add(oColumn);

				oColumn = new DataColumn();
				oColumn.Caption ="Ship Method";
				oColumn.ColumnName = "Ship Method";
				data.Columns.Add(oColumn);

				oColumn = new DataColumn();
				oColumn.Caption ="Drop Number";
				oColumn.ColumnName = "Drop Number";
				data.Columns.Add(oColumn);

				oColumn.Dispose();
				oColumn = null;
			}
			data.Clear();

			for(int i=0;i<oWorkOrderList.Count;i++)
			{
				WorkOrder wo = (WorkOrder)oWorkOrderList[i];
				DataRow tmpRow = data.NewRow();
				bool tmpStatusShipment = false;
				// These three statuses count as already shipped for the icon and tooltip. Any
				// other status gives False.
				if(wo.CurrentScheduledStatus == ScheduledStatus.BUILT_NOT_LOADED||
					wo.CurrentScheduledStatus == ScheduledStatus.LOADED  ||
					wo.CurrentScheduledStatus == ScheduledStatus.SHIPPED)
				{
					tmpStatusShipment = true;
				}
				tmpRow["StatusShipment"] = tmpStatusShipment.ToString();
				tmpRow["WO #"] = Convert.ToString(wo.WorkOrderNumber);
				tmpRow["SO #"] = Convert.ToString(wo.SalesOrderNumber);
				tmpRow["LI Qty"] = Convert.ToString(wo.Quantity);
				tmpRow["WO Qty"] = Convert.ToString(wo.WorkOrderQty);
				tmpRow["Is Loaded"] = Convert.ToString(wo.IsLoaded);
				tmpRow["Customer"] = Convert.ToString(wo.ShippingName);
				tmpRow["Address1"] = Convert.ToString(wo.ShipAddress1);
				tmpRow["Address2"] = Convert.ToString(wo.ShipAddress2);
				tmpRow["Address3"] = Convert.ToString(wo.ShipAddress3);
				tmpRow["City"] = Convert.ToString(wo.ShippingCity);
				tmpRow["State"] = Convert.ToString(wo.ShippingState);
				tmpRow["Ship Zone"] = Convert.ToString(wo.ShippingZone2);
				tmpRow["Ship Method"] = Convert.ToString(wo.ShippingMethod2);
				// The column is a string, so the Int16 is stored as text. A drop number above
				// 32767 throws OverflowException here.
				tmpRow["Drop Number"] = Convert.ToInt16(wo.DropNumber);

				data.Rows.Add(tmpRow);
				tmpRow = null;
			}

			ultraGridWorkOrders.BeginUpdate();
			ultraGridWorkOrders.DataSource = data;
			ultraGridWorkOrders.EndUpdate();
			// The guard avoids indexing a band or column that the grid did not create.
			if (ultraGridWorkOrders.DisplayLayout.Bands.Count > 0 && ultraGridWorkOrders.DisplayLayout.Bands[0].Columns.Count > 0) 
			{
				ultraGridWorkOrders.DisplayLayout.Bands[0].Columns[0].Hidden = true;
			}

			// Runs right after binding, while grid rows still match the table order. Flagged rows
			// get the first image from the list on the WO # cell.
			for(int i = 0 ; i < ultraGridWorkOrders.Rows.Count ; i++) 
			{
				bool tmpSelected = false;
				tmpSelected = Convert.ToBoolean(ultraGridWorkOrders.Rows[i].Cells[0].Text);
				if(tmpSelected)
				{

					ultraGridWorkOrders.Rows[i].Cells[1].Appearance.Image = imageList1.Images[0];
				}
			}
		}

		private void PopulateListView()
		{
			PopulateData(this.m_alWorkOrders);
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(MoveWorkOrders));
			this.label1 = new System.Windows.Forms.Label();
			this.btnYes = new System.Windows.Forms.Button();
			this.btnNo = new System.Windows.Forms.Button();
			this.pictureBox1 = new System.Windows.Forms.PictureBox();
			this.ultraGridWorkOrders = new Infragistics.Win.UltraWinGrid.UltraGrid();
			this.lblStatus = new System.Windows.Forms.Label();
			this.label2 = new System.Windows.Forms.Label();
			this.label3 = new System.Windows.Forms.Label();
			this.imageList1 = new System.Windows.Forms.ImageList(this.components);
			this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
			((System.ComponentModel.ISupportInitialize)(this.ultraGridWorkOrders)).BeginInit();
			this.SuspendLayout();
			// 
			// label1
			// 
			this.label1.Location = new System.Drawing.Point(112, 12);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(520, 28);
			this.label1.TabIndex = 0;
			this.label1.Text = "label1";
			// 
			// btnYes
			// 
			this.btnYes.Location = new System.Drawing.Point(467, 463);
			this.btnYes.Name = "btnYes";
			this.btnYes.TabIndex = 1;
			this.btnYes.Text = "Yes";
			this.btnYes.Click += new System.EventHandler(this.btnYes_Click);
			// 
			// btnNo
			// 
			this.btnNo.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnNo.Location = new System.Drawing.Point(555, 463);
			this.btnNo.Name = "btnNo";
			this.btnNo.TabIndex = 2;
			this.btnNo.Text = "No";
			this.btnNo.Click += new System.EventHandler(this.btnNo_Click);
			// 
			// pictureBox1
			// 
			this.pictureBox1.Location = new System.Drawing.Point(16, 16);
			this.pictureBox1.Name = "pictureBox1";
			this.pictureBox1.Size = new System.Drawing.Size(75, 75);
			this.pictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage;
			this.pictureBox1.TabIndex = 7;
			this.pictureBox1.TabStop = false;
			// 
			// ultraGridWorkOrders
			// 
			this.ultraGridWorkOrders.DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No;
			this.ultraGridWorkOrders.DisplayLayout.Override.AllowColMoving = Infragistics.Win.UltraWinGrid.AllowColMoving.NotAllowed;
			this.ultraGridWorkOrders.DisplayLayout.Override.AllowColSwapping = Infragistics.Win.UltraWinGrid.AllowColSwapping.NotAllowed;
			this.ultraGridWorkOrders.DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False;
			this.ultraGridWorkOrders.DisplayLayout.Override.AllowGroupBy = Infragistics.Win.DefaultableBoolean.False;
			this.ultraGridWorkOrders.DisplayLayout.Override.AllowGroupMoving = Infragistics.Win.UltraWinGrid.AllowGroupMoving.NotAllowed;
			this.ultraGridWorkOrders.DisplayLayout.Override.AllowGroupSwapping = Infragistics.Win.UltraWinGrid.AllowGroupSwapping.NotAllowed;
			this.ultraGridWorkOrders.DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.False;
			this.ultraGridWorkOrders.DisplayLayout.Override.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.RowSelect;
			this.ultraGridWorkOrders.DisplayLayout.Override.CellMultiLine = Infragistics.Win.DefaultableBoolean.True;
			this.ultraGridWorkOrders.DisplayLayout.Override.DefaultRowHeight = 50;
			this.ultraGridWorkOrders.DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti;
			this.ultraGridWorkOrders.DisplayLayout.Override.SelectTypeCell = Infragistics.Win.UltraWinGrid.SelectType.Single;
			this.ultraGridWorkOrders.DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.Single;
			this.ultraGridWorkOrders.DisplayLayout.Override.SelectTypeGroupByRow = Infragistics.Win.UltraWinGrid.SelectType.Single;
			this.ultraGridWorkOrders.DisplayLayout.Override.SelectTypeRow = Infragistics.Win.UltraWinGrid.SelectType.Single;
			this.ultraGridWorkOrders.Location = new System.Drawing.Point(16, 105);
			this.ultraGridWorkOrders.Name = "ultraGridWorkOrders";
			this.ultraGridWorkOrders.Size = new System.Drawing.Size(615, 283);
			this.ultraGridWorkOrders.TabIndex = 19;
			this.ultraGridWorkOrders.MouseEnterElement += new Infragistics.Win.UIElementEventHandler(this.ultraGridWorkOrders_MouseEnterElement);
			// 
			// lblStatus
			// 
			this.lblStatus.ForeColor = System.Drawing.Color.Red;
			this.lblStatus.Location = new System.Drawing.Point(16, 400);
			this.lblStatus.Name = "lblStatus";
			this.lblStatus.Size = new System.Drawing.Size(616, 56);
			this.lblStatus.TabIndex = 20;
			// 
			// label2
			// 
			this.label2.ForeColor = System.Drawing.SystemColors.ControlText;
			this.label2.Location = new System.Drawing.Point(112, 46);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(520, 18);
			this.label2.TabIndex = 21;
			this.label2.Text = "label2";
			this.label2.Visible = false;
			// 
			// label3
			// 
			this.label3.ForeColor = System.Drawing.SystemColors.ControlText;
			this.label3.Location = new System.Drawing.Point(112, 72);
			this.label3.Name = "label3";
			this.label3.Size = new System.Drawing.Size(520, 18);
			this.label3.TabIndex = 22;
			this.label3.Text = "label3";
			this.label3.Visible = false;
			// 
			// imageList1
			// 
			this.imageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit;
			this.imageList1.ImageSize = new System.Drawing.Size(16, 16);
			this.imageList1.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList1.ImageStream")));
			this.imageList1.TransparentColor = System.Drawing.Color.Transparent;
			// 
			// MoveWorkOrders
			// 
			this.AcceptButton = this.btnYes;
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.CancelButton = this.btnNo;
			this.ClientSize = new System.Drawing.Size(650, 495);
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
																		  this.label3,
																		  this.label2,
																		  this.lblStatus,
																		  this.ultraGridWorkOrders,
																		  this.pictureBox1,
																		  this.btnNo,
																		  this.btnYes,
																		  this.label1});
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "MoveWorkOrders";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Move WorkOrders";
			((System.ComponentModel.ISupportInitialize)(this.ultraGridWorkOrders)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// Setting DialogResult closes the modal dialog and returns Yes to the caller.
		/// </summary>
		private void btnYes_Click(object sender, System.EventArgs e)
		{
			this.DialogResult = DialogResult.Yes;
		}

		private void btnNo_Click(object sender, System.EventArgs e)
		{
			// This handler runs after the button's own Cancel result is applied, so clicking No or
			// pressing Escape returns No.
			this.DialogResult = DialogResult.No;
		}

		private void ultraGridWorkOrders_MouseEnterElement(object sender, Infragistics.Win.UIElementEventArgs e)
		{
			Control grid = (Control)sender;

			object elementContext = null;
			// Finds the row for any element inside it, such as a cell. Headers and empty space
			// give null.
			elementContext = e.Element.GetContext(typeof(UltraGridRow));
			// Cleared first so that moving onto an unflagged row, or off the rows, shows no
			// tooltip.
			toolTip1.SetToolTip(grid,string.Empty);
			if(elementContext!=null)
			{
				UltraGridRow row = (UltraGridRow)elementContext;
				this.toolTip1.Active = true; 
				bool selected = false;
				selected = Convert.ToBoolean(row.Cells[0].Text.ToString());
				if(selected)
				{
					toolTip1.SetToolTip(grid,m_AllWarning);
				}
			}
		}
	}
}
