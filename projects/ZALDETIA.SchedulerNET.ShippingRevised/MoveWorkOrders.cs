/*
 * Shows a modal confirmation dialog listing work orders that are about to be added to a shipment
 * or moved from one shipment to another. The caller constructs the form, calls one of the two
 * Initialize overloads with a non-null data access object, then shows it. Each overload builds the
 * question and warning text, collects the work orders, gives each client a drop number and calls
 * PopulateData to fill the grid and the back-order reason choices. On Yes, btnYes_Click copies the
 * back-order values from checked rows onto their work orders and flags them with
 * RemoveFromShipment. The caller then reads DialogResult and the public properties.
 */
using System;
using System.Drawing;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using System.Data;
using System.Text;
using TenTec.Windows.iGridLib;
using TormeVex.Scheduling;

namespace ZALDETIA.SchedulerNET.ShippingRevised
{
	/// <summary>
	/// Confirms adding work orders to a shipment or moving them between shipments.
	/// </summary>
	public class MoveWorkOrders : System.Windows.Forms.Form
	{
		/// <summary>
		/// Created in the constructor and tied to the form, so the help button and F1 open the
		/// topic below.
		/// </summary>
		private HelpProvider hpHelpProvider;

		//Help File Constants
		private const string HELP_FILE_NAME				=	"CalnoVio.chm";
		/// <summary>
		/// Topic path inside the compiled help file named above.
		/// </summary>
		private const string HELP_FILE_TOPIC			=	"CalnoVio/Shipping_Module/Moving_Work_Orders_Form.htm";

		/// <summary>
		/// Work orders listed in the grid. Rows are matched back to these by WorkOrderID when Yes
		/// is pressed.
		/// </summary>
		WorkOrderList m_alWorkOrders;
		/// <summary>
		/// Highest drop number handed out so far. Initialize seeds it from the existing groups and
		/// adds one each time a client needs a new drop.
		/// </summary>
		int m_DropNumber;
        /// <summary>
        /// Tooltip text for the status icon that PopulateData puts on rows that are already
        /// shipped, cancelled or complete.
        /// </summary>
        string m_AllWarning = "This workorder will not be added to this shipment, because the workorder has already been shipped";
        
        /// <summary>
        /// Set by Initialize and used directly afterwards, both for the row color and for loading
        /// back-order reasons, so it must not be null.
        /// </summary>
        private BaseDataAccess m_oDataAccess;
		bool m_IsInternalShipment = false;
        private Button btnYes;
        private Button btnNo;
        private Label lblStatus;
        private ImageList imageList1;
        private ToolTip toolTip1;
        private DataGridView dgvWO;
        private DataGridViewImageColumn Status;
        private DataGridViewCheckBoxColumn colAdd;
        private DataGridViewTextBoxColumn ColumnWorkOrderID;
        private DataGridViewTextBoxColumn WO;
        private DataGridViewTextBoxColumn SO;
        private DataGridViewTextBoxColumn LIQty;
        private DataGridViewTextBoxColumn WOQty;
        private DataGridViewComboBoxColumn colBackOrderReason;
        private DataGridViewTextBoxColumn colBackOrderComment;
        private DataGridViewTextBoxColumn IsLoaded;
        private DataGridViewTextBoxColumn Customer;
        private DataGridViewTextBoxColumn Address1;
        private DataGridViewTextBoxColumn Address2;
        private DataGridViewTextBoxColumn Address3;
        private DataGridViewTextBoxColumn City;
        private DataGridViewTextBoxColumn State;
        private DataGridViewTextBoxColumn ShipZone;
        private DataGridViewTextBoxColumn ShipMethod;
        private DataGridViewTextBoxColumn DropNumber;
        private BackOrderReasonControl backOrderReasonControl1;
        private GroupBox gbBackOrder;
        private Label lblMainMessage;
        private PictureBox pictureBox1;
        private CheckBox chkCancelConfirmation;
        private Panel pnlBottom;
        private CheckBox checkBoxUncheckAll;
        private Panel panelTop;
        private Panel panelGridTop;
        private Panel panelBackOrders;
        private System.ComponentModel.IContainer components;

		/// <summary>
		/// Builds the designer controls, attaches the help topic and starts with an empty work
		/// order list and the information icon. It subscribes to the back-order control so later
		/// reason or comment edits spread to the checked grid rows.
		/// </summary>
		public MoveWorkOrders()
		{
            
            //
			// Required for Windows Form Designer support
			//
			InitializeComponent();
            
			//
			// Help Provider and set some keyword and navigator.
			//
			hpHelpProvider = new HelpProvider();

			this.HelpButton = true;			
			hpHelpProvider.HelpNamespace  = HELP_FILE_NAME;
			hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC );
			hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
			hpHelpProvider.SetShowHelp(this, true);


			m_alWorkOrders = new WorkOrderList();

            pictureBox1.Image = System.Drawing.SystemIcons.Information.ToBitmap();
			backOrderReasonControl1.ReasonChanged += new EventHandler(backOrderReasonControl1_ReasonChanged);
            backOrderReasonControl1.CommentChanged +=new EventHandler(backOrderReasonControl1_CommentChanged);
		}

		/// <summary>
		/// Finds the largest DropNumber across every work order in every group and stores one more
		/// than that. Example: drops 1, 3 and 2 with the field at 0 give 4. A larger starting value
		/// is kept, and a null list leaves the field unchanged with no increment.
		/// </summary>
		private void FindDropNumber(WorkOrderGroupList oWorkOrderGroupList)
		{
			if (oWorkOrderGroupList != null)
			{
				for (int i = 0; i < oWorkOrderGroupList.Count; i++)
				{
					WorkOrderGroup oWorkOrderGroup = oWorkOrderGroupList[i];

					for (int j = 0; j < oWorkOrderGroup.WorkOrders.Count; j++)
					{
						WorkOrder oWorkOrder = oWorkOrderGroup.WorkOrders[j];

						if (oWorkOrder.DropNumber > m_DropNumber)
						{
							m_DropNumber = oWorkOrder.DropNumber;
						}
					}
				}
				m_DropNumber += 1;
			}
		}

		/// <summary>
		/// Add mode. It hides the back-order panel, the reason and comment columns, the Add
		/// checkbox column and Uncheck all. Because PopulateData checks every row, every listed
		/// work order is confirmed together.
		/// </summary>
		public void Initialize(WorkOrderList alWOs, int shippmentNumber, ShipmentStatus status, bool warning, 
			bool warningOverLoad, bool warningOverArea, string warningInvalidLocation, bool internalShipment, WorkOrderGroupList oWorkOrderGroupList, BaseDataAccess oDA)
		{
			this.m_oDataAccess = oDA;
			this.panelBackOrders.Visible = false;
			#region Only add the changing workorders
			// Shows the list's own warning in the red status label. Warning must not be null.
			if (alWOs.Warning.Length > 0)
			{
				lblStatus.Text = alWOs.Warning;
			}
			#endregion

			// Seeds the counter that new drop numbers count up from.
			m_DropNumber = AdvancedShippingControl.FindGlobalDropNumber(oWorkOrderGroupList);

			this.Text = "Add Work Orders to Shipment";
			colBackOrderComment.Visible = false;
			this.colBackOrderReason.Visible = false;
            this.colAdd.Visible = false;
            this.checkBoxUncheckAll.Visible = false;
			StringBuilder strWarning = new StringBuilder();
			// A shipped shipment gets extra wording, because adding to it changes the work orders'
			// status.
			if (status == ShipmentStatus.Shipped)
			{
				strWarning.AppendLine("Do you want to add these work orders onto this completed shipment # " + shippmentNumber.ToString() + "? Note: This will change the work order's status to Shipped.");
			}
			else
			{
				strWarning.AppendLine("Do you want to add these work orders onto shipment # " + shippmentNumber.ToString() + "?");
			}
			strWarning.AppendLine();
			if (warning)
			{
				pictureBox1.Image = System.Drawing.SystemIcons.Warning.ToBitmap();
				strWarning.AppendLine();
				strWarning.AppendLine("Warning: At least one work order's shipping zone or shipping method does not match the shipment's shipping zone or shipping method.");
			}
			// Trailer warnings are built from three cases: both flags give "capacity and area
			// are", otherwise only the flag that is set is named.
			if (warningOverLoad | warningOverArea)
			{
				pictureBox1.Image = System.Drawing.SystemIcons.Warning.ToBitmap();
				strWarning.AppendLine();
				strWarning.Append("Warning: Trailer ");
				if (warningOverLoad & warningOverArea)
				{
					strWarning.Append("capacity and area are ");
				}
				else if (warningOverLoad)
				{
					strWarning.Append("capacity is ");
				}
				else
				{
					strWarning.Append("area is ");
				}
				strWarning.AppendLine("over load.");
			}
			// An empty string adds nothing. A non-null string is required.
			if (warningInvalidLocation.Length > 0)
			{
				pictureBox1.Image = System.Drawing.SystemIcons.Warning.ToBitmap();
				strWarning.AppendLine();
				strWarning.AppendLine(warningInvalidLocation);
			}
			lblMainMessage.Text = strWarning.ToString();
			m_IsInternalShipment = internalShipment;

			if (alWOs.Count > 0)
			{
				for (int i = 0; i < alWOs.Count; i++)
				{
					// Clearing every drop number forces each work order through the assignment
					// loop below.
					alWOs[i].DropNumber = 0;
				}

				m_alWorkOrders.AddRange(alWOs);

				for (int i = 0; i < m_alWorkOrders.Count; i++)
				{
					WorkOrder oWO = m_alWorkOrders[i];
					// Skips work orders that already got a number from an earlier client and quote
					// match in this loop.
					if (oWO.DropNumber == 0)
					{
						// Lookup order: first an existing group on the shipment for this client,
						// then the database by quote and client, and only then a new number.
						// Example: with the counter at 3 and both lookups returning -1, the client
						// gets drop 4.
						int dropNumber = AdvancedShippingControl.GetDropNumberByClient(oWorkOrderGroupList, oWO.ClientID);
						if (dropNumber == -1 && m_oDataAccess != null)
						{
							dropNumber = GetDropNumberForClient(oWO);
						}
                        if (dropNumber == -1)
                        {
                            m_DropNumber += 1;
                            dropNumber = m_DropNumber;
                        }

						//there wasn't a drop number get a new one and cretae a new client group.
						//assign the new drop number to all the rest of the workorders with the
						//same client

						m_alWorkOrders[i].DropNumber = dropNumber;

						
						// Copies the number to every work order with the same client and quote, so
						// they skip the lookup later. The same client with another quote goes
						// through the lookup again and, if nothing is found, receives a different
						// new number.
						for (int j = 0; j < m_alWorkOrders.Count; j++)
						{
							WorkOrder oWOCompareWO = m_alWorkOrders[j];

							//We only want to match up the Clients with the same quote
							if (oWOCompareWO.ClientID == oWO.ClientID && oWOCompareWO.QuoteID == oWO.QuoteID)
							{
								m_alWorkOrders[j].DropNumber = oWO.DropNumber;
							}
						}
					}
				}

				// Runs only when there are work orders. With an empty list the grid and the reason
				// combo stay unloaded.
				PopulateData(m_alWorkOrders);
			}
			DataGridViewCellStyle dgvAlternate = new DataGridViewCellStyle();
			// Dereferences the data access object even though the loop above allows it to be null.
			dgvAlternate.BackColor = m_oDataAccess.SchedulerConfiguration.AlternateRowColor;
            dgvWO.AlternatingRowsDefaultCellStyle = dgvAlternate;

			// The cancel-confirmation option is never offered when adding.
			this.chkCancelConfirmation.Visible = false;
		}

		/// <summary>
		/// The callers treat -1 from this lookup as "no drop for this client".
		/// </summary>
		private int GetDropNumberForClient(WorkOrder oWorkOrder)
		{
			return m_oDataAccess.GetClientDropNumber(oWorkOrder.QuoteID, oWorkOrder.ClientID);
		}

		/// <summary>
		/// Move mode. The title, the question and the back-order control appear only for a
		/// transfer. Work orders are collected only when transferShipment is true, otherwise the
		/// grid is filled from an empty list. Back-order panel visibility is left as the designer
		/// set it.
		/// </summary>
		public void Initialize(WorkOrderGroupList alWOGs, bool transferShipment, 
			Shipment previousShipment, Shipment newShipment, bool warning, bool warningOverLoad, 
			bool warningOverArea, string warningInvalidLocation, bool internalShipment,
			bool allowCancellingConfirmation, WorkOrderGroupList oWorkOrderGroupList, BaseDataAccess oDA)
		{
			this.m_oDataAccess = oDA;

			m_DropNumber = AdvancedShippingControl.FindGlobalDropNumber(oWorkOrderGroupList);

			StringBuilder strWarning = new StringBuilder();
			// Without a transfer the message holds only a blank line plus any warnings.
			if (transferShipment)
			{
				this.Text = "Move Work Orders";
				strWarning.AppendLine("Do you want to move these work orders from shipment # " + previousShipment.ShipmentNumber.ToString() + " to shipment # " + newShipment.ShipmentNumber.ToString() + "?");
				this.backOrderReasonControl1.Visible = true;
			}
			else
			{
				this.backOrderReasonControl1.Visible = false;
			}
			strWarning.AppendLine();
			if (warning)
			{
				pictureBox1.Image = System.Drawing.SystemIcons.Warning.ToBitmap();
				strWarning.AppendLine();
				strWarning.AppendLine("Warning: At least one work order's shipping zone or shipping method does not match the shipment's shipping zone or shipping method.");
			}
			if (warningOverLoad | warningOverArea)
			{
				pictureBox1.Image = System.Drawing.SystemIcons.Warning.ToBitmap();
				strWarning.AppendLine();
				strWarning.Append("Warning: Trailer ");
				if (warningOverLoad & warningOverArea)
				{
					strWarning.Append("capacity and area are ");
				}
				else if (warningOverLoad)
				{
					strWarning.Append("capacity is ");
				}
				else
				{
					strWarning.Append("area is ");
				}
				strWarning.AppendLine("over load.");
			}
			if (warningInvalidLocation.Length > 0)
			{
				pictureBox1.Image = System.Drawing.SystemIcons.Warning.ToBitmap();
				strWarning.AppendLine();
				strWarning.AppendLine(warningInvalidLocation);
			}

			lblMainMessage.Text = strWarning.ToString();
			m_IsInternalShipment = internalShipment;
			
			// Same three-step drop number lookup as in the add overload, run over the work orders
			// of every group.
			if (transferShipment && alWOGs.Count > 0)
			{
				for (int i = 0; i < alWOGs.Count; i++)
				{
					WorkOrderGroup wog = alWOGs[i];

					for (int j = 0; j < wog.WorkOrders.Count; j++)
					{
						// Resets the drop number on the work orders of the groups that were passed
						// in.
						wog.WorkOrders[j].DropNumber = 0;
					}

					m_alWorkOrders.AddRange(wog.WorkOrders);
				}

				for (int i = 0; i < m_alWorkOrders.Count; i++)
				{
					WorkOrder oWO = m_alWorkOrders[i];
				
					if (oWO.DropNumber == 0)
					{
						int dropNumber = AdvancedShippingControl.GetDropNumberByClient(oWorkOrderGroupList, oWO.ClientID);
						if (dropNumber == -1 && m_oDataAccess != null)
						{
							dropNumber = GetDropNumberForClient(oWO);
						}
                        if (dropNumber == -1)
                        {
                            m_DropNumber += 1;
                            dropNumber = m_DropNumber;
                        }

						//there wasn't a drop number get a new one and cretae a new client group.
						//assign the new drop number to all the rest of the workorders with the
						//same client

						m_alWorkOrders[i].DropNumber = dropNumber;


						for (int j = 0; j < m_alWorkOrders.Count; j++)
						{
							// Matches on ClientID alone, unlike the add overload, which also
							// requires the same QuoteID. Every work order of a client shares one
							// drop here.
							if (m_alWorkOrders[j].ClientID == oWO.ClientID)
							{
								m_alWorkOrders[j].DropNumber = oWO.DropNumber;
							}
						}
					}
				}
			}
			
			// Always runs, so the reason combo is loaded even when no work orders were collected.
			PopulateData(m_alWorkOrders);
			DataGridViewCellStyle dgvAlternate = new DataGridViewCellStyle();
			dgvAlternate.BackColor = m_oDataAccess.SchedulerConfiguration.AlternateRowColor;
            dgvWO.AlternatingRowsDefaultCellStyle = dgvAlternate;

			// Offered only when the configuration enables the confirmation process and the caller
			// allows cancelling.
			this.chkCancelConfirmation.Visible = m_oDataAccess.SchedulerConfiguration.ConfirmationProcess & allowCancellingConfirmation;
		}

		/// <summary>
		/// Refills the grid with one row per work order. Row i is addressed right after being
		/// appended, so grid row order matches list order. Each row's Tag holds its work order.
		/// </summary>
		private void PopulateData(WorkOrderList oWorkOrderList)
		{
			bool hasData = false;

			//empty the list of all stuff
			dgvWO.Rows.Clear();
			
			for (int i = 0; i < oWorkOrderList.Count; i++)
			{
				WorkOrder oWorkOrder = oWorkOrderList[i];

				dgvWO.Rows.Add();
				// && binds tighter than ||. A row is flagged when it is shipped with a shipment
				// number, cancelled with a shipment number, or complete whatever its shipment
				// number.
				if ((oWorkOrder.CurrentScheduledStatus == ScheduledStatus.Shipped && oWorkOrder.ShipmentNumber != 0) ||
					oWorkOrder.CurrentScheduledStatus == ScheduledStatus.Cancelled && oWorkOrder.ShipmentNumber != 0 ||
					oWorkOrder.CurrentScheduledStatus == ScheduledStatus.Complete)
				{
					dgvWO.Rows[i].Cells[Status.Index].Value = imageList1.Images[0];
					dgvWO.Rows[i].Cells[Status.Index].ToolTipText = m_AllWarning;
					hasData = true;
				}
				else
				{
                    // Unflagged rows get a blank bitmap the size of the cell rather than a null
                    // value, so the image column shows nothing.
                    dgvWO.Rows[i].Cells[Status.Index].Value = new Bitmap(dgvWO.Columns[Status.Index].Width, dgvWO.Rows[i].Height);
                }				

                // Every row starts checked. Setting Add raises CellValueChanged, which writes the
                // form-level reason and comment into the row.
                dgvWO.Rows[i].Cells[colAdd.Index].Value = true;
                // Addressed by column name because btnYes_Click reads it the same way to match
                // rows to work orders.
                dgvWO.Rows[i].Cells[ColumnWorkOrderID.Name].Value = oWorkOrder.WorkOrderID;
                dgvWO.Rows[i].Cells[WO.Index].Value = oWorkOrder.WorkOrderNumber;
                dgvWO.Rows[i].Cells[SO.Index].Value = oWorkOrder.SalesOrderNumber;
                dgvWO.Rows[i].Cells[LIQty.Index].Value = oWorkOrder.Quantity.ToString();
                dgvWO.Rows[i].Cells[WOQty.Index].Value = oWorkOrder.WorkOrderQty.ToString();
                dgvWO.Rows[i].Cells[IsLoaded.Index].Value = oWorkOrder.IsLoaded.ToString();
                dgvWO.Rows[i].Cells[Customer.Index].Value = oWorkOrder.ShippingName;
                dgvWO.Rows[i].Cells[Address1.Index].Value = oWorkOrder.ShipAddress1;
                dgvWO.Rows[i].Cells[Address2.Index].Value = oWorkOrder.ShipAddress2;
                dgvWO.Rows[i].Cells[Address3.Index].Value = oWorkOrder.ShipAddress3;
                dgvWO.Rows[i].Cells[City.Index].Value = oWorkOrder.ShipCity;
                dgvWO.Rows[i].Cells[State.Index].Value = oWorkOrder.ShipState;
                dgvWO.Rows[i].Cells[ShipZone.Index].Value = oWorkOrder.ShippingZone;
                dgvWO.Rows[i].Cells[ShipMethod.Index].Value = oWorkOrder.ShippingMethod;
                dgvWO.Rows[i].Cells[DropNumber.Index].Value = oWorkOrder.DropNumber;
                // Written after the Add cell, so the work order's own reason and comment replace
                // the values the change handler just copied in.
                dgvWO.Rows[i].Cells[colBackOrderReason.Index].Value = oWorkOrder.BackOrderReasonID;
                dgvWO.Rows[i].Cells[colBackOrderComment.Index].Value = oWorkOrder.BackOrderComment;
                dgvWO.Rows[i].Tag = oWorkOrder;
			}

            // Hides the status column when no row was flagged.
            if (!hasData)
			{
                dgvWO.Columns[Status.Index].Visible = false;
			}

			//do the combo box
			backOrderReasonControl1.Initialize(m_oDataAccess);
			DataSet ds = null;

			List<BackOrderReason> alReasons = new List<BackOrderReason>();

			// Reads the "BackOrderReasons" table, using its BackOrderReasonID and Reason columns.
			// The control receives the list only when that table exists.
			ds = m_oDataAccess.LoadAllBackOrderReasons();
			if (ds != null)
			{
				if (ds.Tables["BackOrderReasons"] != null)
				{
					foreach (DataRow dr in ds.Tables["BackOrderReasons"].Rows)
					{
						BackOrderReason oReason = new BackOrderReason();
						oReason.BackOrderReasonID = Convert.ToInt32(dr["BackOrderReasonID"]);
						oReason.Reason = dr["Reason"].ToString();
						alReasons.Add(oReason);
					}
					backOrderReasonControl1.SetReasons(alReasons);
				}
			}
			// A blank entry with ID -1 goes first, so rows without a reason, and unchecked rows
			// set to -1 in dgvWO_CellValueChanged, display empty.
			List<BackOrderReason> alComboReasons = backOrderReasonControl1.GetReasons();
			BackOrderReason oBlankReason = new BackOrderReason();
			oBlankReason.BackOrderReasonID = -1;
			oBlankReason.Reason = " ";
			if (alComboReasons.Count > 0)
				alComboReasons.Insert(0, oBlankReason);
			else							
				alComboReasons.Add(oBlankReason);
			// Binds the combo column to the reason list. A cell value that matches no
			// BackOrderReasonID in the list cannot be shown by the combo cell.
			this.colBackOrderReason.DataPropertyName = "BackOrderReasonID";
			this.colBackOrderReason.DataSource = alComboReasons;
			this.colBackOrderReason.ValueMember = "BackOrderReasonID";
			this.colBackOrderReason.DisplayMember = "Reason";
		}

        /// <summary>
        /// For each work order it finds the checked grid row with its WorkOrderID. It copies the
        /// row's reason only when it is positive and the column is visible, and the comment only
        /// when it is present and visible. Then it sets RemoveFromShipment. Work orders in
        /// unchecked rows keep their flag as it was.
        /// </summary>
        private void btnYes_Click(object sender, EventArgs e)
        {
			for (int i = 0; i < m_alWorkOrders.Count; i++)
			{
				WorkOrder oWorkOrder = m_alWorkOrders[i];

                foreach (DataGridViewRow dgvRow in dgvWO.Rows)
                {
                    // The (bool) cast relies on PopulateData having given every Add cell a value.
                    if (((bool)dgvRow.Cells[colAdd.Index].Value) && (Convert.ToInt32(dgvRow.Cells[ColumnWorkOrderID.Name].Value) == oWorkOrder.WorkOrderID))
                    {
                        if (this.colBackOrderReason.Visible && (int)dgvRow.Cells[colBackOrderReason.Name].Value > 0)
                        {
                            oWorkOrder.BackOrderReasonID = (int)dgvRow.Cells[colBackOrderReason.Name].Value;                                                      
                        }
                        if (this.colBackOrderComment.Visible && dgvRow.Cells[colBackOrderComment.Name].Value != null && dgvRow.Cells[colBackOrderComment.Name].Value != DBNull.Value)
						{
                            oWorkOrder.BackOrderComment = (string)dgvRow.Cells[colBackOrderComment.Name].Value;
						}
						oWorkOrder.RemoveFromShipment = true;
						// Only one row is expected per work order ID.
						break;
					}
				}
			}
			// Setting DialogResult closes the modal dialog with Yes.
			this.DialogResult = DialogResult.Yes;
        }

        /// <summary>
        /// The button's own DialogResult of Cancel is applied before this handler runs. Setting No
        /// here makes No the final result.
        /// </summary>
        private void btnNo_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.No;
        }

        /// <summary>
        /// Pushes the control's comment into every checked row. Rows whose Add value is null are
        /// skipped.
        /// </summary>
        private void backOrderReasonControl1_CommentChanged(object sender, EventArgs e)
        {
            foreach (DataGridViewRow dgvRow in dgvWO.Rows)
            {
                if ((dgvRow.Cells[colAdd.Index].Value != null) && ((bool)dgvRow.Cells[colAdd.Index].Value))
                {
                    dgvRow.Cells[colBackOrderComment.Name].Value = backOrderReasonControl1.BackOrderComment;
                }
            }
        }

        /// <summary>
        /// Same as the comment handler, but for the selected reason ID.
        /// </summary>
        private void backOrderReasonControl1_ReasonChanged(object sender, EventArgs e)
        {
            foreach (DataGridViewRow dgvRow in dgvWO.Rows)
            {
                if ((dgvRow.Cells[colAdd.Index].Value != null) && ((bool)dgvRow.Cells[colAdd.Index].Value))
                {
                    dgvRow.Cells[colBackOrderReason.Name].Value = backOrderReasonControl1.BackOrderReasonID;
                }
            }
        }

		/// <summary>
		/// Form-level values from the back-order control, for callers that need one reason for the
		/// whole move.
		/// </summary>
		public int BackOrderReasonID
		{
			get { return this.backOrderReasonControl1.BackOrderReasonID; }
		}

		/// <summary>
		/// Returns an empty string instead of null.
		/// </summary>
		public string BackOrderComment
		{
			get { return this.backOrderReasonControl1.BackOrderComment == null ? "" : this.backOrderReasonControl1.BackOrderComment; }
		}

		public bool CancelConfirmation
		{
			get { return this.chkCancelConfirmation.Checked; }
		}

        /// <summary>
        /// Any change to this box, checking or unchecking, clears every Add cell and never sets
        /// them again. Each cleared cell raises CellValueChanged, which resets that row's reason
        /// and comment.
        /// </summary>
        private void checkBoxUncheckAll_CheckedChanged(object sender, EventArgs e)
        {
            foreach (DataGridViewRow dgvRow in dgvWO.Rows)
            {
                dgvRow.Cells[colAdd.Index].Value = false;
            }
        }

        /// <summary>
        /// Commits checkbox edits at once, so CellValueChanged fires on the click instead of when
        /// the cell loses focus.
        /// </summary>
        private void dgvWO_CurrentCellDirtyStateChanged(object sender, EventArgs e)
        {
            if (dgvWO.IsCurrentCellDirty)
            {
                dgvWO.CommitEdit(DataGridViewDataErrorContexts.Commit);
            }
        }

        /// <summary>
        /// Ignores header cells (row -1). Checking Add copies the form-level comment and any
        /// positive reason into the row. Unchecking resets the reason to the blank -1 entry and the
        /// comment to empty.
        /// </summary>
        private void dgvWO_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            if (e.RowIndex >= 0)
            {
                if (e.ColumnIndex == colAdd.Index)
                {
                    if ((bool)dgvWO.Rows[e.RowIndex].Cells[e.ColumnIndex].Value)
                    {
                        if (backOrderReasonControl1.BackOrderReasonID > 0)
                        {
                            dgvWO.Rows[e.RowIndex].Cells[colBackOrderReason.Index].Value = backOrderReasonControl1.BackOrderReasonID;
                        }
                        dgvWO.Rows[e.RowIndex].Cells[colBackOrderComment.Index].Value = backOrderReasonControl1.BackOrderComment;
                    }
                    else
                    {
                        dgvWO.Rows[e.RowIndex].Cells[colBackOrderReason.Index].Value = -1;
                        dgvWO.Rows[e.RowIndex].Cells[colBackOrderComment.Index].Value = string.Empty;
                    }
                }
            }
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            // Frees the designer components only on an explicit dispose, not during finalization.
            if( disposing )
            {
                if( components != null )
                    components.Dispose();
            }
            base.Dispose( disposing );
        }

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(MoveWorkOrders));
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle1 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle2 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle3 = new System.Windows.Forms.DataGridViewCellStyle();
            this.btnYes = new System.Windows.Forms.Button();
            this.btnNo = new System.Windows.Forms.Button();
            this.lblStatus = new System.Windows.Forms.Label();
            this.imageList1 = new System.Windows.Forms.ImageList(this.components);
            this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
            this.dgvWO = new System.Windows.Forms.DataGridView();
            this.Status = new System.Windows.Forms.DataGridViewImageColumn();
            this.colAdd = new System.Windows.Forms.DataGridViewCheckBoxColumn();
            this.ColumnWorkOrderID = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.WO = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.SO = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.LIQty = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.WOQty = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colBackOrderReason = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.colBackOrderComment = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.IsLoaded = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.Customer = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.Address1 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.Address2 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.Address3 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.City = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.State = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.ShipZone = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.ShipMethod = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.DropNumber = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.gbBackOrder = new System.Windows.Forms.GroupBox();
            this.backOrderReasonControl1 = new ZALDETIA.SchedulerNET.BackOrderReasonControl();
            this.lblMainMessage = new System.Windows.Forms.Label();
            this.pictureBox1 = new System.Windows.Forms.PictureBox();
            this.chkCancelConfirmation = new System.Windows.Forms.CheckBox();
            this.pnlBottom = new System.Windows.Forms.Panel();
            this.checkBoxUncheckAll = new System.Windows.Forms.CheckBox();
            this.panelTop = new System.Windows.Forms.Panel();
            this.panelGridTop = new System.Windows.Forms.Panel();
            this.panelBackOrders = new System.Windows.Forms.Panel();
            ((System.ComponentModel.ISupportInitialize)(this.dgvWO)).BeginInit();
            this.gbBackOrder.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).BeginInit();
            this.pnlBottom.SuspendLayout();
            this.panelTop.SuspendLayout();
            this.panelGridTop.SuspendLayout();
            this.panelBackOrders.SuspendLayout();
            this.SuspendLayout();
            // 
            // btnYes
            // 
            this.btnYes.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnYes.Location = new System.Drawing.Point(751, 7);
            this.btnYes.Name = "btnYes";
            this.btnYes.Size = new System.Drawing.Size(75, 23);
            this.btnYes.TabIndex = 3;
            this.btnYes.Text = "&Yes";
            this.btnYes.Click += new System.EventHandler(this.btnYes_Click);
            // 
            // btnNo
            // 
            this.btnNo.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnNo.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnNo.Location = new System.Drawing.Point(832, 7);
            this.btnNo.Name = "btnNo";
            this.btnNo.Size = new System.Drawing.Size(75, 23);
            this.btnNo.TabIndex = 4;
            this.btnNo.Text = "&No";
            this.btnNo.Click += new System.EventHandler(this.btnNo_Click);
            // 
            // lblStatus
            // 
            this.lblStatus.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.lblStatus.ForeColor = System.Drawing.Color.Red;
            this.lblStatus.Location = new System.Drawing.Point(528, 2);
            this.lblStatus.Name = "lblStatus";
            this.lblStatus.Size = new System.Drawing.Size(180, 28);
            this.lblStatus.TabIndex = 20;
            // 
            // imageList1
            // 
            this.imageList1.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList1.ImageStream")));
            this.imageList1.TransparentColor = System.Drawing.Color.Transparent;
            this.imageList1.Images.SetKeyName(0, "");
            // 
            // dgvWO
            // 
            this.dgvWO.AllowUserToAddRows = false;
            this.dgvWO.AllowUserToDeleteRows = false;
            this.dgvWO.AllowUserToResizeRows = false;
            this.dgvWO.BackgroundColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgvWO.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle1;
            this.dgvWO.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing;
            this.dgvWO.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.Status,
            this.colAdd,
            this.ColumnWorkOrderID,
            this.WO,
            this.SO,
            this.LIQty,
            this.WOQty,
            this.colBackOrderReason,
            this.colBackOrderComment,
            this.IsLoaded,
            this.Customer,
            this.Address1,
            this.Address2,
            this.Address3,
            this.City,
            this.State,
            this.ShipZone,
            this.ShipMethod,
            this.DropNumber});
            dataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle2.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
            this.dgvWO.DefaultCellStyle = dataGridViewCellStyle2;
            this.dgvWO.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dgvWO.Location = new System.Drawing.Point(0, 237);
            this.dgvWO.Name = "dgvWO";
            dataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle3.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgvWO.RowHeadersDefaultCellStyle = dataGridViewCellStyle3;
            this.dgvWO.RowHeadersVisible = false;
            this.dgvWO.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect;
            this.dgvWO.Size = new System.Drawing.Size(912, 348);
            this.dgvWO.TabIndex = 1;
            this.dgvWO.CellValueChanged += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvWO_CellValueChanged);
            this.dgvWO.CurrentCellDirtyStateChanged += new System.EventHandler(this.dgvWO_CurrentCellDirtyStateChanged);
            // 
            // Status
            // 
            this.Status.HeaderText = "";
            this.Status.Name = "Status";
            this.Status.ReadOnly = true;
            this.Status.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            this.Status.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            this.Status.Width = 30;
            // 
            // colAdd
            // 
            this.colAdd.HeaderText = "Add";
            this.colAdd.Name = "colAdd";
            // 
            // ColumnWorkOrderID
            // 
            this.ColumnWorkOrderID.HeaderText = "WorkOrderID";
            this.ColumnWorkOrderID.Name = "ColumnWorkOrderID";
            this.ColumnWorkOrderID.ReadOnly = true;
            this.ColumnWorkOrderID.Visible = false;
            // 
            // WO
            // 
            this.WO.HeaderText = "WO #";
            this.WO.Name = "WO";
            this.WO.ReadOnly = true;
            // 
            // SO
            // 
            this.SO.HeaderText = "SO #";
            this.SO.Name = "SO";
            this.SO.ReadOnly = true;
            // 
            // LIQty
            // 
            this.LIQty.HeaderText = "LIQty";
            this.LIQty.Name = "LIQty";
            this.LIQty.ReadOnly = true;
            // 
            // WOQty
            // 
            this.WOQty.HeaderText = "WO Qty";
            this.WOQty.Name = "WOQty";
            this.WOQty.ReadOnly = true;
            // 
            // colBackOrderReason
            // 
            this.colBackOrderReason.HeaderText = "Back Order Reason";
            this.colBackOrderReason.Name = "colBackOrderReason";
            this.colBackOrderReason.Width = 120;
            // 
            // colBackOrderComment
            // 
            this.colBackOrderComment.HeaderText = "Back Order Comment";
            this.colBackOrderComment.Name = "colBackOrderComment";
            this.colBackOrderComment.Width = 120;
            // 
            // IsLoaded
            // 
            this.IsLoaded.HeaderText = "Is Loaded";
            this.IsLoaded.Name = "IsLoaded";
            this.IsLoaded.ReadOnly = true;
            // 
            // Customer
            // 
            this.Customer.HeaderText = "Customer";
            this.Customer.Name = "Customer";
            this.Customer.ReadOnly = true;
            // 
            // Address1
            // 
            this.Address1.HeaderText = "Address1";
            this.Address1.Name = "Address1";
            this.Address1.ReadOnly = true;
            // 
            // Address2
            // 
            this.Address2.HeaderText = "Address2";
            this.Address2.Name = "Address2";
            this.Address2.ReadOnly = true;
            // 
            // Address3
            // 
            this.Address3.HeaderText = "Address3";
            this.Address3.Name = "Address3";
            this.Address3.ReadOnly = true;
            // 
            // City
            // 
            this.City.HeaderText = "City";
            this.City.Name = "City";
            this.City.ReadOnly = true;
            // 
            // State
            // 
            this.State.HeaderText = "State";
            this.State.Name = "State";
            this.State.ReadOnly = true;
            // 
            // ShipZone
            // 
            this.ShipZone.HeaderText = "Ship Zone";
            this.ShipZone.Name = "ShipZone";
            this.ShipZone.ReadOnly = true;
            // 
            // ShipMethod
            // 
            this.ShipMethod.HeaderText = "Ship Method";
            this.ShipMethod.Name = "ShipMethod";
            this.ShipMethod.ReadOnly = true;
            // 
            // DropNumber
            // 
            this.DropNumber.HeaderText = "Drop Number";
            this.DropNumber.Name = "DropNumber";
            this.DropNumber.ReadOnly = true;
            // 
            // gbBackOrder
            // 
            this.gbBackOrder.Controls.Add(this.backOrderReasonControl1);
            this.gbBackOrder.Dock = System.Windows.Forms.DockStyle.Fill;
            this.gbBackOrder.Location = new System.Drawing.Point(0, 0);
            this.gbBackOrder.Name = "gbBackOrder";
            this.gbBackOrder.Size = new System.Drawing.Size(912, 112);
            this.gbBackOrder.TabIndex = 0;
            this.gbBackOrder.TabStop = false;
            this.gbBackOrder.Text = "Back Order";
            // 
            // backOrderReasonControl1
            // 
            this.backOrderReasonControl1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.backOrderReasonControl1.Location = new System.Drawing.Point(3, 16);
            this.backOrderReasonControl1.Name = "backOrderReasonControl1";
            this.backOrderReasonControl1.Size = new System.Drawing.Size(906, 93);
            this.backOrderReasonControl1.TabIndex = 24;
            // 
            // lblMainMessage
            // 
            this.lblMainMessage.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lblMainMessage.AutoSize = true;
            this.lblMainMessage.Location = new System.Drawing.Point(93, 12);
            this.lblMainMessage.Name = "lblMainMessage";
            this.lblMainMessage.Size = new System.Drawing.Size(35, 13);
            this.lblMainMessage.TabIndex = 0;
            this.lblMainMessage.Text = "label1";
            // 
            // pictureBox1
            // 
            this.pictureBox1.Location = new System.Drawing.Point(12, 12);
            this.pictureBox1.Name = "pictureBox1";
            this.pictureBox1.Size = new System.Drawing.Size(75, 75);
            this.pictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage;
            this.pictureBox1.TabIndex = 28;
            this.pictureBox1.TabStop = false;
            // 
            // chkCancelConfirmation
            // 
            this.chkCancelConfirmation.AutoSize = true;
            this.chkCancelConfirmation.Location = new System.Drawing.Point(0, 11);
            this.chkCancelConfirmation.Name = "chkCancelConfirmation";
            this.chkCancelConfirmation.Size = new System.Drawing.Size(177, 17);
            this.chkCancelConfirmation.TabIndex = 2;
            this.chkCancelConfirmation.Text = "Cancel work order confirmations";
            this.chkCancelConfirmation.UseVisualStyleBackColor = true;
            // 
            // pnlBottom
            // 
            this.pnlBottom.Controls.Add(this.chkCancelConfirmation);
            this.pnlBottom.Controls.Add(this.lblStatus);
            this.pnlBottom.Controls.Add(this.btnYes);
            this.pnlBottom.Controls.Add(this.btnNo);
            this.pnlBottom.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.pnlBottom.Location = new System.Drawing.Point(0, 585);
            this.pnlBottom.Name = "pnlBottom";
            this.pnlBottom.Size = new System.Drawing.Size(912, 35);
            this.pnlBottom.TabIndex = 33;
            // 
            // checkBoxUncheckAll
            // 
            this.checkBoxUncheckAll.AutoSize = true;
            this.checkBoxUncheckAll.Location = new System.Drawing.Point(12, 3);
            this.checkBoxUncheckAll.Name = "checkBoxUncheckAll";
            this.checkBoxUncheckAll.Size = new System.Drawing.Size(83, 17);
            this.checkBoxUncheckAll.TabIndex = 34;
            this.checkBoxUncheckAll.Text = "Uncheck all";
            this.checkBoxUncheckAll.UseVisualStyleBackColor = true;
            this.checkBoxUncheckAll.CheckedChanged += new System.EventHandler(this.checkBoxUncheckAll_CheckedChanged);
            // 
            // panelTop
            // 
            this.panelTop.Controls.Add(this.lblMainMessage);
            this.panelTop.Controls.Add(this.pictureBox1);
            this.panelTop.Dock = System.Windows.Forms.DockStyle.Top;
            this.panelTop.Location = new System.Drawing.Point(0, 0);
            this.panelTop.Name = "panelTop";
            this.panelTop.Size = new System.Drawing.Size(912, 99);
            this.panelTop.TabIndex = 35;
            // 
            // panelGridTop
            // 
            this.panelGridTop.Controls.Add(this.checkBoxUncheckAll);
            this.panelGridTop.Dock = System.Windows.Forms.DockStyle.Top;
            this.panelGridTop.Location = new System.Drawing.Point(0, 211);
            this.panelGridTop.Name = "panelGridTop";
            this.panelGridTop.Size = new System.Drawing.Size(912, 26);
            this.panelGridTop.TabIndex = 36;
            // 
            // panelBackOrders
            // 
            this.panelBackOrders.Controls.Add(this.gbBackOrder);
            this.panelBackOrders.Dock = System.Windows.Forms.DockStyle.Top;
            this.panelBackOrders.Location = new System.Drawing.Point(0, 99);
            this.panelBackOrders.Name = "panelBackOrders";
            this.panelBackOrders.Size = new System.Drawing.Size(912, 112);
            this.panelBackOrders.TabIndex = 29;
            // 
            // MoveWorkOrders
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(912, 620);
            this.Controls.Add(this.dgvWO);
            this.Controls.Add(this.pnlBottom);
            this.Controls.Add(this.panelGridTop);
            this.Controls.Add(this.panelBackOrders);
            this.Controls.Add(this.panelTop);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "MoveWorkOrders";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Move WorkOrders";
            ((System.ComponentModel.ISupportInitialize)(this.dgvWO)).EndInit();
            this.gbBackOrder.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).EndInit();
            this.pnlBottom.ResumeLayout(false);
            this.pnlBottom.PerformLayout();
            this.panelTop.ResumeLayout(false);
            this.panelTop.PerformLayout();
            this.panelGridTop.ResumeLayout(false);
            this.panelGridTop.PerformLayout();
            this.panelBackOrders.ResumeLayout(false);
            this.ResumeLayout(false);

        }
    }
}
