/*
 * Fills a grid with one row per work order from the passed groups and a drop-down with the other
 * open shipments. The user can then check rows and pick either remove or move. A shared reason
 * control pushes its reason and comment into every checked row. Checking a row copies those values
 * into it, and unchecking it resets them. Accept checks for at least one checked row, enforces
 * reasons when required, writes each checked row's reason and comment onto its work order, sets
 * RemoveFromShipment, and closes with Yes.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using ZALDETIA.ApplicationObject;
using TormeVex;
using TormeVex.Inventory;
using TormeVex.Scheduling;
using ZALDETIA.User;

namespace ZALDETIA.SchedulerNET.ShippingRevised
{
	/// <summary>
	/// Modal dialog that lists the work orders of a shipment. Each row can be removed from the
	/// shipment or moved to another open shipment, with a back order reason and comment. Call
	/// Initialize before showing it. The caller reads DialogResult, StatusWorkOrders, ShipmentID
	/// and the RemoveFromShipment flags set on the passed work orders.
	/// </summary>
	public class RemoveWorkOrders : Form
	{
		private HelpProvider hpHelpProvider;

        private const string HELP_FILE_NAME = "CalnoVio.chm";
        private const string HELP_FILE_TOPIC = "CalnoVio/Shipping_Module/Unplanning_Work_Orders_for_a_Shipment.htm";

		/// <summary>
		/// The groups given to Initialize. btnAccept_Click walks them again to write results onto
		/// the work orders they hold.
		/// </summary>
		private WorkOrderGroupList m_WorkOrderGroupList;
		private ShipmentList m_ShipmentList;
		private BaseDataAccess m_DataAccess;
		private int m_ShipmentStatus;
		/// <summary>
		/// Set by PopulateData. btnAccept_Click enforces back order reasons only while it is true.
		/// </summary>
		private bool m_bIsFinishPlanning = false;
		private clsApplicationObject m_oAppObject;
		/// <summary>
		/// Stays 0 until Accept runs with at least one checked row.
		/// </summary>
		private byte m_StatusWorkOrders;
		/// <summary>
		/// Holds the current shipment from Initialize. When moving, it is replaced by the target
		/// chosen in cbxMove.
		/// </summary>
		private int m_ShipmentID;

		private System.ComponentModel.Container components = null;
		private Button btnCancel;
		private Button btnAccept;
		private RadioButton rbtnRemove;
		private RadioButton rbtnMove;
		private ComboBox cbxMove;
		private DataGridView dgvWO;
		private BackOrderReasonControl backOrderReasonControl1;
		private GroupBox gbBackOrder;
		private CheckBox chkCancelConfirmation;
		private DataGridViewCheckBoxColumn colRemove;
		private DataGridViewTextBoxColumn WO;
		private DataGridViewTextBoxColumn ColumnWorkOrderID;
		private DataGridViewTextBoxColumn SO;
		private DataGridViewTextBoxColumn LIQty;
		private DataGridViewTextBoxColumn WOQty;
		private DataGridViewComboBoxColumn colBackOrderReason;
		private DataGridViewTextBoxColumn colBackOrderComment;
		private DataGridViewTextBoxColumn IsLoaded;
		private DataGridViewTextBoxColumn Customer;
		private DataGridViewTextBoxColumn Address;
		private DataGridViewTextBoxColumn City;
		private DataGridViewTextBoxColumn State;
		private DataGridViewTextBoxColumn ShipZone;
		private DataGridViewTextBoxColumn ShipMethod;
		private PictureBox pictureBox1;
		private CheckBox checkBoxUncheckAll;

		/// <summary>
		/// Stays MinValue until Initialize sets it. It is compared with a target's ShipDate to
		/// decide whether cancelling confirmations is offered.
		/// </summary>
		private DateTime m_dtCurrentShipmentShipDate = DateTime.MinValue;

        /// <summary>
        /// Sets up F1 help to open the topic page in the help file. It also subscribes to the
        /// shared reason control so that later edits there reach the checked rows.
        /// </summary>
        public RemoveWorkOrders()
		{
			InitializeComponent();

			hpHelpProvider = new HelpProvider();
			this.HelpButton = true;
			hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
			hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
			hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
			hpHelpProvider.SetShowHelp(this, true);

            backOrderReasonControl1.ReasonChanged += new EventHandler(backOrderReasonControl1_ReasonChanged);
            backOrderReasonControl1.CommentChanged += new EventHandler(backOrderReasonControl1_CommentChanged);
		}

		/// <summary>
		/// Returns the WorkOrder held in the Tag of each checked row, in grid order, or an empty
		/// list when no row is checked.
		/// </summary>
		public WorkOrderList WorkOrdersToRemove
		{
			get
			{
				WorkOrderList oList = new WorkOrderList();
                foreach (DataGridViewRow dr in this.dgvWO.Rows)
				{
                    // The cast needs a bool in every Remove cell, which PopulateData puts there.
                    if ((bool)dr.Cells[this.colRemove.Index].Value)
					{
						oList.Add((WorkOrder)dr.Tag);
					}
				}
				return oList;				
			}
		}

        /// <summary>
        /// Refills the grid, with groups and their work orders in list order. It then loads the
        /// reasons into the shared control and binds the reason column. For example, groups holding
        /// 2, 0 and 3 work orders give 5 rows with intIndex running 0 to 4.
        /// </summary>
        private void PopulateData(WorkOrderGroupList oWorkOrderGroupList)
        {
            // Counts rows across all groups, since each Rows.Add appends the row that is then
            // filled at this index.
            int intIndex = 0;

            dgvWO.Rows.Clear();

            for (int intGroupIndex = 0; intGroupIndex < oWorkOrderGroupList.Count; intGroupIndex++)
            {
                WorkOrderGroup objWOGroup = oWorkOrderGroupList[intGroupIndex];
                // Overwritten for every group, including empty ones, so the last group in the list
                // decides whether the reason requirement applies.
                m_bIsFinishPlanning = objWOGroup.IsFinishPlanning;

                if (objWOGroup.WorkOrders.Count > 0)
                {
                    for (int intWO = 0; intWO < objWOGroup.WorkOrders.Count; intWO++)
                    {
                        // Adds a blank row, which lands at intIndex because the grid was cleared
                        // and each row is appended.
                        dgvWO.Rows.Add();
                        WorkOrder objWO = objWOGroup.WorkOrders[intWO];

                        // Every row starts checked, so the Remove cell always holds a bool and the
                        // (bool) casts elsewhere can unbox it.
                        dgvWO.Rows[intIndex].Cells[this.colRemove.Index].Value = true;
                        dgvWO.Rows[intIndex].Cells[this.ColumnWorkOrderID.Index].Value = Convert.ToString(objWO.WorkOrderID);
                        dgvWO.Rows[intIndex].Cells[this.WO.Index].Value = Convert.ToString(objWO.WorkOrderNumber);
                        dgvWO.Rows[intIndex].Cells[this.SO.Index].Value = Convert.ToString(objWO.SalesOrderNumber);
                        dgvWO.Rows[intIndex].Cells[this.LIQty.Index].Value = Convert.ToString(objWO.Quantity);
                        dgvWO.Rows[intIndex].Cells[this.WOQty.Index].Value = Convert.ToString(objWO.WorkOrderQty);
                        dgvWO.Rows[intIndex].Cells[this.IsLoaded.Index].Value = Convert.ToString(objWO.IsLoaded);
                        dgvWO.Rows[intIndex].Cells[this.Customer.Index].Value = Convert.ToString(objWO.ShippingName);
                        dgvWO.Rows[intIndex].Cells[this.Address.Index].Value = Convert.ToString(objWO.ShipAddress1);
                        dgvWO.Rows[intIndex].Cells[this.City.Index].Value = Convert.ToString(objWO.ShippingCity);
                        dgvWO.Rows[intIndex].Cells[this.State.Index].Value = Convert.ToString(objWO.ShippingState);
                        dgvWO.Rows[intIndex].Cells[this.ShipZone.Index].Value = Convert.ToString(objWO.ShippingZone2);
                        dgvWO.Rows[intIndex].Cells[this.ShipMethod.Index].Value = Convert.ToString(objWO.ShippingMethod2);
                        // Reason and comment are written after the Remove cell. Setting Remove
                        // raises dgvWO_CellValueChanged, which fills both from the shared control,
                        // and these lines then replace that with the work order's own values.
                        dgvWO.Rows[intIndex].Cells[this.colBackOrderReason.Index].Value = objWO.BackOrderReasonID;
                        dgvWO.Rows[intIndex].Cells[this.colBackOrderComment.Index].Value = objWO.BackOrderComment;

                        // The row keeps its WorkOrder so WorkOrdersToRemove can return the
                        // original objects rather than rebuilding them.
                        dgvWO.Rows[intIndex].Tag = objWO;
                        intIndex++;
                    }
                }
            }

            // The shared control gets its reason list only when the data set has a
            // BackOrderReasons table. Otherwise it keeps whatever it already holds.
            backOrderReasonControl1.Initialize(m_DataAccess);
            DataSet ds = null;
            List<BackOrderReason> list = new List<BackOrderReason>();
            ds = m_DataAccess.LoadAllBackOrderReasons();
            if (ds != null && ds.Tables["BackOrderReasons"] != null)
            {
                foreach (DataRow dr in ds.Tables["BackOrderReasons"].Rows)
                {
                    BackOrderReason backOrderReason = new BackOrderReason();
                    backOrderReason.BackOrderReasonID = Convert.ToInt32(dr["BackOrderReasonID"]);
                    backOrderReason.Reason = dr["Reason"].ToString();
                    list.Add(backOrderReason);
                }

                backOrderReasonControl1.SetReasons(list);
            }

            // The blank entry is added to the list the control returns, and that list then backs
            // the grid column.
            System.Collections.Generic.List<BackOrderReason> backOrderReasonList = backOrderReasonControl1.GetReasons();
            // A -1 entry with a blank caption stands for "no reason". It is listed first and is
            // the value btnAccept_Click tests for and the value an unchecked row is reset to.
            BackOrderReason backOrderReason1 = new BackOrderReason();
            backOrderReason1.BackOrderReasonID = -1;
            backOrderReason1.Reason = " ";

            if (backOrderReasonList.Count > 0)
                backOrderReasonList.Insert(0, backOrderReason1);
            else
                backOrderReasonList.Add(backOrderReason1);

            // Each reason cell holds an int that is looked up by BackOrderReasonID and shown by
            // Reason. A cell ID that is not in the list has no caption to show.
            colBackOrderReason.DataPropertyName = "BackOrderReasonID";
            colBackOrderReason.DataSource = backOrderReasonList;
            colBackOrderReason.ValueMember = "BackOrderReasonID";
            colBackOrderReason.DisplayMember = "Reason";
        }

		public byte StatusWorkOrders
		{
			get
			{
				return m_StatusWorkOrders;
			}
			set
			{
				m_StatusWorkOrders = value;
			}
		}

		public int ShipmentID
		{
			get
			{
				return m_ShipmentID;
			}
			set
			{
				m_ShipmentID = value;
			}
		}

        /// <summary>
        /// This is the shared control's selection, not a value from any single row.
        /// </summary>
        public int BackOrderReasonID
        {
            get { return backOrderReasonControl1.BackOrderReasonID; }
        }

        public string BackOrderComment
        {
            get 
            {
                // A null comment is returned as an empty string.
                if (backOrderReasonControl1.BackOrderComment == null)
                    return "";

                
                return backOrderReasonControl1.BackOrderComment; 
            }
        }

        /// <summary>
        /// True only when the box is checked. cbxMove_SelectedIndexChanged unchecks it when the
        /// target keeps the same ship date.
        /// </summary>
        public bool CancelConfirmation
        {
            get { return chkCancelConfirmation.Checked; }
        }

		/// <summary>
		/// Stops at the first checked row and returns false for an empty grid.
		/// </summary>
		private bool HasRowChecked()
		{
			bool bHasRowChecked = false;
			foreach (DataGridViewRow dr in this.dgvWO.Rows)
			{
                if ((bool)dr.Cells[this.colRemove.Index].Value)
				{
					bHasRowChecked = true;
					break;
				}
			}
			return bHasRowChecked;
		}

		/// <summary>
		/// Runs in this order: record remove or move, check the reasons if required, copy each
		/// checked row's values to its work order, then close.
		/// </summary>
		private void btnAccept_Click(object sender, System.EventArgs e)
		{
			if (this.HasRowChecked())
			{
				if (rbtnRemove.Checked)
				{
					// 1 means remove and 2 means move. The caller reads this through
					// StatusWorkOrders.
					m_StatusWorkOrders = 1;
				}
				else
				{
					m_StatusWorkOrders = 2;

					// With no target selected, ShipmentID keeps the current shipment passed to
					// Initialize.
					if (cbxMove.SelectedIndex != -1)
					{							
						// The ID column was created without a type, so it stores strings. For
						// example, a shipment ID of 57 is held as "57", and Convert gives back 57.
						int intShipmentIdModeDetail = Convert.ToInt32(cbxMove.SelectedValue);
						ShipmentID = intShipmentIdModeDetail;
					}
				}

                // Reasons are enforced only when all three hold: the groups are in finish
                // planning, the configuration requires them, and the user lacks the role. For
                // example, a user with the role always passes this step.
                bool blnValidateBackOrderReason = true;
                // Users with this role skip the back order reason requirement.
                bool hasBackOrderReasonNotRequiredSecurityRole = UserSecurityParser.ValidateSecurity(m_oAppObject.User.SecurityXML, "MPBackOrderReasonNotRequired");

                if (m_bIsFinishPlanning && m_DataAccess.SchedulerConfiguration.RequireBackOrderReasonForPlannedShipments && !hasBackOrderReasonNotRequiredSecurityRole)
                {
                    foreach (DataGridViewRow dr in dgvWO.Rows)
                    {
                        // The reason cell must hold an int. The grid fills it from
                        // BackOrderReasonID and resets it to -1, so the cast unboxes.
                        if ((bool)dr.Cells[colRemove.Index].Value && (int)dr.Cells[colBackOrderReason.Name].Value == -1)
                        {
                            blnValidateBackOrderReason = false;
                            break;
                        }
                    }

                    if (!blnValidateBackOrderReason)
                    {
                        MessageBox.Show("A back order reason is required for planned shipments. Please enter a back order reason!", "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                        // Returning here leaves DialogResult unset, so the dialog stays open for
                        // the user to pick reasons.
                        return;
                    }
                }
		
				// Matches checked rows to work orders by ID. Only checked rows set
				// RemoveFromShipment. Unchecked work orders are left unchanged.
				for (int intGroupIndex = 0; intGroupIndex < m_WorkOrderGroupList.Count; intGroupIndex++)
				{						
					// Each work order is matched against all rows. With 3 work orders and 4 rows
					// that is up to 12 row checks, and the break ends the search at the first
					// match.
					WorkOrderGroup objWOGroup = m_WorkOrderGroupList[intGroupIndex];
					if (objWOGroup.WorkOrders.Count > 0)
					{
						for (int intWO = 0; intWO < objWOGroup.WorkOrders.Count; intWO++)
						{
							foreach(DataGridViewRow dr in this.dgvWO.Rows)
							{
                                if ((bool)dr.Cells[this.colRemove.Index].Value)
                                {
                                    // The hidden ID column holds the ID as a string, so it is
                                    // parsed before the comparison.
                                    if (Convert.ToInt32(dr.Cells[this.ColumnWorkOrderID.Name].Value) == objWOGroup.WorkOrders[intWO].WorkOrderID)
                                    {
                                        // Only real reasons (ID > 0) are copied, so the -1 blank
                                        // never overwrites an existing reason.
                                        if ((int)dr.Cells[this.colBackOrderReason.Name].Value > 0)
                                            objWOGroup.WorkOrders[intWO].BackOrderReasonID = (int)dr.Cells[this.colBackOrderReason.Name].Value;
                                        // Only null and DBNull are skipped. An empty string still
                                        // replaces the work order's existing comment.
                                        if (dr.Cells[this.colBackOrderComment.Name].Value != null && dr.Cells[this.colBackOrderComment.Name].Value != DBNull.Value)
                                            objWOGroup.WorkOrders[intWO].BackOrderComment = (string)dr.Cells[this.colBackOrderComment.Name].Value;

                                        objWOGroup.WorkOrders[intWO].RemoveFromShipment = true;
                                        break;
                                    }
                                }
							}
						}
					}
				}
				// Setting DialogResult on a modal form closes it. Yes means accepted. No means
				// cancelled or exited with nothing selected.
				this.DialogResult = DialogResult.Yes;
			}
			else
			{
				// Answering No leaves the dialog open so the user can select rows.
				if (MessageBox.Show("No work orders are selected to remove. Are you sure you want to exit?", "Remove Work Orders", MessageBoxButtons.YesNo) == DialogResult.Yes)
					this.DialogResult = DialogResult.No;
			}
		}

		/// <summary>
		/// This handler runs after the button applies its own Cancel result, so the caller sees No,
		/// the same as exiting with nothing selected.
		/// </summary>
		private void btnCancel_Click(object sender, System.EventArgs e)
		{
			this.DialogResult = DialogResult.No;
		}

		public void Initialize(BaseDataAccess DataAccess, WorkOrderGroupList oWorkOrderGroupList, int ShipmentID, 
            string ShipmentName, int ShipmentStatus, DateTime shipmentShipDate, List<int> confirmedWorkOrderIDs, clsApplicationObject AppObject)
		{			
			// The remove option's caption names the shipment being edited.
			rbtnRemove.Text = "Remove these work orders from shipment " + ShipmentName;
			m_ShipmentStatus = ShipmentStatus;

			m_oAppObject = AppObject;

			m_DataAccess = DataAccess;
			// m_ShipmentID must be set before LoadData, which leaves the current shipment out of
			// the move targets. m_DataAccess must be set before PopulateData and LoadData use it.
			m_ShipmentID = ShipmentID;
			m_WorkOrderGroupList = oWorkOrderGroupList;
			m_dtCurrentShipmentShipDate = shipmentShipDate;

			// PopulateData fills the grid before LoadData fills the move targets. Both read
			// m_DataAccess and m_ShipmentID, which are already set above.
			PopulateData(m_WorkOrderGroupList);			
			LoadData();

            // alternate row coloring
            DataGridViewCellStyle dcs = new DataGridViewCellStyle();
            // Alternate rows take the configured colour, while the other rows keep the grid
            // default.
            dcs.BackColor = m_DataAccess.SchedulerConfiguration.AlternateRowColor;
            dgvWO.AlternatingRowsDefaultCellStyle = dcs;

			// Shown only when the confirmation process is on and at least one work order is
			// confirmed. confirmedWorkOrderIDs must not be null.
			chkCancelConfirmation.Visible = m_DataAccess.SchedulerConfiguration.ConfirmationProcess && confirmedWorkOrderIDs.Count > 0;

			// Focus starts on the remove option, which the designer checks by default.
			this.rbtnRemove.Focus();
		}

		/// <summary>
		/// A comment typed in the shared control goes to checked rows only. The null test guards
		/// rows whose Remove cell has no value yet.
		/// </summary>
		private void backOrderReasonControl1_CommentChanged(object sender, EventArgs e)
		{
			foreach(DataGridViewRow dr in this.dgvWO.Rows)
			{
                if (dr.Cells[this.colRemove.Index].Value != null && (bool)dr.Cells[this.colRemove.Index].Value)
				{
					dr.Cells[this.colBackOrderComment.Name].Value = backOrderReasonControl1.BackOrderComment;
				}
			}
		}

		/// <summary>
		/// The selected reason goes to checked rows only, the same way as the comment.
		/// </summary>
		private void backOrderReasonControl1_ReasonChanged(object sender, EventArgs e)
		{
			foreach(DataGridViewRow dr in this.dgvWO.Rows)
			{
                if (dr.Cells[this.colRemove.Index].Value != null && (bool)dr.Cells[this.colRemove.Index].Value)
				{
                    dr.Cells[this.colBackOrderReason.Name].Value = backOrderReasonControl1.BackOrderReasonID;
				}
			}
		}

		/// <summary>
		/// Builds a table of ID, Description and ShipDate for the move targets and binds it to
		/// cbxMove.
		/// </summary>
		private void LoadData()
		{
			// Only shipments in these statuses are offered as move targets.
			ShipmentStatus[] oShipmentStatuses = new ShipmentStatus[] {ShipmentStatus.New, ShipmentStatus.ReserveError, ShipmentStatus.ReservePending};
			m_ShipmentList = m_DataAccess.GetShipments(oShipmentStatuses);

			DataTable ShipmentSchema = null;
			if (ShipmentSchema == null)
			{
				ShipmentSchema = new DataTable();
				// ID column
				DataColumn dc = new DataColumn();
				dc.Caption = "ID";
				dc.ColumnName = "ID";
				ShipmentSchema.Columns.Add(dc);

				// Description column
				dc = new DataColumn();
				dc.Caption = "Description";
				dc.ColumnName = "Description";
				ShipmentSchema.Columns.Add(dc);

				// ShipDate column
				dc = new DataColumn("ShipDate", typeof(DateTime));
				ShipmentSchema.Columns.Add(dc);
				dc.Dispose();
				dc = null;
			}

			ShipmentSchema.Clear();
			foreach (Shipment objShipment in m_ShipmentList)
			{
				// The shipment being edited is not offered as its own target.
				if (objShipment.ID != this.m_ShipmentID)
				{
					DataRow row = ShipmentSchema.NewRow();
					// For example, shipment number 120 named North is shown as "120 - North".
					row["Description"] = objShipment.ShipmentNumber.ToString() + " - " + objShipment.Name;                    
					row["ID"] = objShipment.ID;
					// ShipDate is kept on the row so that cbxMove_SelectedIndexChanged can read it
					// from the selected DataRowView.
					row["ShipDate"] = objShipment.ShipDate;

					ShipmentSchema.Rows.Add(row);
					row = null;
				}
			}

			// ValueMember and DisplayMember are set before DataSource so the bound items use them.
			this.cbxMove.BeginUpdate();
			this.cbxMove.ValueMember = "ID";
			this.cbxMove.DisplayMember = "Description";
			this.cbxMove.DataSource = ShipmentSchema;
			this.cbxMove.EndUpdate();

			// With no other open shipment, the move option is disabled and Accept can only remove.
			if (this.cbxMove.Items.Count > 0)
			{
				// Selecting the first target raises SelectedIndexChanged. Because the move option
				// is not yet checked, the handler changes nothing here.
				cbxMove.SelectedIndex = 0;
			}
			else
			{
				this.rbtnMove.Enabled = false;
				this.cbxMove.Enabled = false;
			}
		}

		private void rbtnRemove_CheckedChanged(object sender, System.EventArgs e)
		{
			// Wired to Click. It forces the two options to be exclusive and locks the target list
			// while removing.
			this.rbtnMove.Checked = false;
			this.rbtnRemove.Checked = true;
			this.cbxMove.Enabled = false;
		}

		/// <summary>
		/// Wired to Click. It reruns the ship date test at once so the confirmation box matches the
		/// current target, and then opens the list for changes.
		/// </summary>
		private void rbtnMove_CheckedChanged(object sender, System.EventArgs e)
		{
			this.rbtnMove.Checked = true;
			this.rbtnRemove.Checked = false;
			cbxMove_SelectedIndexChanged(this.cbxMove, EventArgs.Empty);
			this.cbxMove.Enabled = true;			
		}

		private void cbxMove_SelectedIndexChanged(object sender, EventArgs e)
		{
			// Cancelling confirmations is offered only when moving to a shipment with a different
			// ship date. The same date, or no selection, clears and disables the option.
			if (rbtnMove.Checked && chkCancelConfirmation.Visible && m_DataAccess.SchedulerConfiguration.ConfirmationProcess)
			{
				if (cbxMove.SelectedValue != null)
				{
                    // An item that is not a DataRowView gives null here, and the box is then left
                    // as it is.
                    DataRowView dr = cbxMove.SelectedItem as DataRowView;

                    if (dr != null)
                    {
                        // A missing ship date counts as MinValue, which is also the default for
                        // the current shipment's date. Two missing dates therefore compare equal.
                        DateTime shipDate = DateTime.MinValue;
                        if (dr.Row["ShipDate"] != DBNull.Value)
                            shipDate = (DateTime)dr.Row["ShipDate"];

                        if (shipDate != m_dtCurrentShipmentShipDate)
                        {
                            chkCancelConfirmation.Enabled = true;
                        }
                        else
                        {
                            chkCancelConfirmation.Enabled = false;
                            chkCancelConfirmation.Checked = false;
                        }
                    }
				}
				else
				{
					chkCancelConfirmation.Enabled = false;
					chkCancelConfirmation.Checked = false;
				}
			}			
		}

		/// <summary>
		/// Runs on any change of the box, so checking or unchecking it clears every row. Each
		/// cleared row then resets its reason and comment through dgvWO_CellValueChanged.
		/// </summary>
		private void checkBoxUncheckAll_CheckedChanged(object sender, System.EventArgs e)
		{
			foreach(DataGridViewRow dr in this.dgvWO.Rows)
			{
                // Each assignment raises dgvWO_CellValueChanged for that row.
                dr.Cells[this.colRemove.Index].Value = false;			
			}
		}

        private void dgvWO_CurrentCellDirtyStateChanged(object sender, EventArgs e)
        {
            // Commits a checkbox click at once so CellValueChanged fires on the click, not when
            // the cell loses focus.
            if (dgvWO.IsCurrentCellDirty)
                dgvWO.CommitEdit(DataGridViewDataErrorContexts.Commit);
        }

        private void dgvWO_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            // RowIndex >= 0 skips the header row. A newly checked row takes the shared reason, if
            // it is a real one, and the shared comment. An unchecked row goes back to -1 and
            // empty.
            if (e.RowIndex >= 0 && e.ColumnIndex == colRemove.Index)
            {
                // The Remove cell holds a bool here because every write to it, in code or by a
                // committed click, stores one.
                if ((bool)dgvWO.Rows[e.RowIndex].Cells[e.ColumnIndex].Value)
                {
                    // A shared reason of -1 or 0 is not copied, so the row keeps its current
                    // reason, for example the -1 left by an earlier uncheck.
                    if (backOrderReasonControl1.BackOrderReasonID > 0)
                        dgvWO.Rows[e.RowIndex].Cells[colBackOrderReason.Index].Value = backOrderReasonControl1.BackOrderReasonID;
                    
                    dgvWO.Rows[e.RowIndex].Cells[colBackOrderComment.Index].Value = backOrderReasonControl1.BackOrderComment;
                }
                else
                {
                    dgvWO.Rows[e.RowIndex].Cells[colBackOrderReason.Index].Value = -1;
                    dgvWO.Rows[e.RowIndex].Cells[colBackOrderComment.Index].Value = string.Empty;
                }
            }
        }

        protected override void ScaleControl(SizeF factor, BoundsSpecified specified)
        {
            base.ScaleControl(factor, specified);
            // The grid's column widths are scaled along with the form under font or DPI scaling.
            TormeVex.UIHelper.ScaleDataGridView(this.dgvWO, factor);  
        }

		/// <summary>
		/// Disposes the designer container when there is one, then the form and its controls.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Lays out the two options and the target list at the top, then the shared reason group,
		/// the uncheck-all box and the grid, with the confirmation box and buttons at the bottom.
		/// The radio buttons are driven by Click, and the grid commits checkbox edits through
		/// CurrentCellDirtyStateChanged.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(RemoveWorkOrders));
			this.btnCancel = new System.Windows.Forms.Button();
			this.btnAccept = new System.Windows.Forms.Button();
			this.rbtnRemove = new System.Windows.Forms.RadioButton();
			this.rbtnMove = new System.Windows.Forms.RadioButton();
			this.cbxMove = new System.Windows.Forms.ComboBox();
			this.pictureBox1 = new System.Windows.Forms.PictureBox();
			this.dgvWO = new System.Windows.Forms.DataGridView();
			this.colRemove = new System.Windows.Forms.DataGridViewCheckBoxColumn();
			this.WO = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.ColumnWorkOrderID = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.SO = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.LIQty = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.WOQty = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.colBackOrderReason = new System.Windows.Forms.DataGridViewComboBoxColumn();
			this.colBackOrderComment = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.IsLoaded = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.Customer = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.Address = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.City = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.State = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.ShipZone = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.ShipMethod = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.gbBackOrder = new System.Windows.Forms.GroupBox();
			this.backOrderReasonControl1 = new BackOrderReasonControl();
			this.checkBoxUncheckAll = new System.Windows.Forms.CheckBox();
			this.chkCancelConfirmation = new System.Windows.Forms.CheckBox();
			((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.dgvWO)).BeginInit();
			this.gbBackOrder.SuspendLayout();
			this.SuspendLayout();
			// 
			// btnCancel
			// 
			this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(824, 505);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(75, 23);
			this.btnCancel.TabIndex = 7;
			this.btnCancel.Text = "&Cancel";
			this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
			// 
			// btnAccept
			// 
			this.btnAccept.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btnAccept.Location = new System.Drawing.Point(744, 505);
			this.btnAccept.Name = "btnAccept";
			this.btnAccept.Size = new System.Drawing.Size(75, 23);
			this.btnAccept.TabIndex = 6;
			this.btnAccept.Text = "&Accept";
			this.btnAccept.Click += new System.EventHandler(this.btnAccept_Click);
			// 
			// rbtnRemove
			// 
			this.rbtnRemove.Checked = true;
			this.rbtnRemove.Location = new System.Drawing.Point(89, 12);
			this.rbtnRemove.Name = "rbtnRemove";
			this.rbtnRemove.Size = new System.Drawing.Size(740, 17);
			this.rbtnRemove.TabIndex = 0;
			this.rbtnRemove.TabStop = true;
			this.rbtnRemove.Text = "Remove these work orders from shipment";
			this.rbtnRemove.Click += new System.EventHandler(this.rbtnRemove_CheckedChanged);
			// 
			// rbtnMove
			// 
			this.rbtnMove.Location = new System.Drawing.Point(89, 35);
			this.rbtnMove.Name = "rbtnMove";
			this.rbtnMove.Size = new System.Drawing.Size(221, 17);
			this.rbtnMove.TabIndex = 1;
			this.rbtnMove.TabStop = true;
			this.rbtnMove.Text = "Move these work orders into shipment";
			this.rbtnMove.Click += new System.EventHandler(this.rbtnMove_CheckedChanged);
			// 
			// cbxMove
			// 
			this.cbxMove.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cbxMove.Enabled = false;
			this.cbxMove.Location = new System.Drawing.Point(316, 34);
			this.cbxMove.Name = "cbxMove";
			this.cbxMove.Size = new System.Drawing.Size(232, 21);
			this.cbxMove.TabIndex = 2;
			this.cbxMove.SelectedIndexChanged += new System.EventHandler(this.cbxMove_SelectedIndexChanged);
			// 
			// pictureBox1
			// 
			this.pictureBox1.Image = ((System.Drawing.Image)(resources.GetObject("pictureBox1.Image")));
			this.pictureBox1.Location = new System.Drawing.Point(8, 8);
			this.pictureBox1.Name = "pictureBox1";
			this.pictureBox1.Size = new System.Drawing.Size(75, 48);
			this.pictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage;
			this.pictureBox1.TabIndex = 10;
			this.pictureBox1.TabStop = false;
			// 
			// dgvWO
			// 
			this.dgvWO.AllowUserToAddRows = false;
			this.dgvWO.AllowUserToDeleteRows = false;
			this.dgvWO.AllowUserToResizeRows = false;
			this.dgvWO.BackgroundColor = System.Drawing.SystemColors.Window;
			this.dgvWO.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing;
			this.dgvWO.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
				this.colRemove,
				this.WO,
				this.ColumnWorkOrderID,
				this.SO,
				this.LIQty,
				this.WOQty,
				this.colBackOrderReason,
				this.colBackOrderComment,
				this.IsLoaded,
				this.Customer,
				this.Address,
				this.City,
				this.State,
				this.ShipZone,
				this.ShipMethod});
			this.dgvWO.Location = new System.Drawing.Point(8, 206);
			this.dgvWO.Name = "dgvWO";
			this.dgvWO.RowHeadersVisible = false;
			this.dgvWO.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect;
			this.dgvWO.Size = new System.Drawing.Size(891, 293);
			this.dgvWO.TabIndex = 4;
			this.dgvWO.CellValueChanged += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvWO_CellValueChanged);
			this.dgvWO.CurrentCellDirtyStateChanged += new System.EventHandler(this.dgvWO_CurrentCellDirtyStateChanged);
			// 
			// colRemove
			// 
			this.colRemove.HeaderText = "Remove";
			this.colRemove.Name = "colRemove";
			// 
			// WO
			// 
			this.WO.HeaderText = "WO #";
			this.WO.Name = "WO";
			this.WO.ReadOnly = true;
			// 
			// ColumnWorkOrderID
			// 
			this.ColumnWorkOrderID.HeaderText = "WorkOrderID";
			this.ColumnWorkOrderID.Name = "ColumnWorkOrderID";
			this.ColumnWorkOrderID.ReadOnly = true;
			this.ColumnWorkOrderID.Visible = false;
			// 
			// SO
			// 
			this.SO.HeaderText = "SO #";
			this.SO.Name = "SO";
			this.SO.ReadOnly = true;
			// 
			// LIQty
			// 
			this.LIQty.HeaderText = "LI Qty";
			this.LIQty.Name = "LIQty";
			this.LIQty.ReadOnly = true;
			// 
			// WOQty
			// 
			this.WOQty.HeaderText = "WOQty";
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
			// Address
			// 
			this.Address.HeaderText = "Address";
			this.Address.Name = "Address";
			this.Address.ReadOnly = true;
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
			// gbBackOrder
			// 
			this.gbBackOrder.Controls.Add(this.backOrderReasonControl1);
			this.gbBackOrder.Location = new System.Drawing.Point(8, 62);
			this.gbBackOrder.Name = "gbBackOrder";
			this.gbBackOrder.Size = new System.Drawing.Size(891, 112);
			this.gbBackOrder.TabIndex = 3;
			this.gbBackOrder.TabStop = false;
			this.gbBackOrder.Text = "Back Order";
			// 
			// backOrderReasonControl1
			// 
			this.backOrderReasonControl1.Location = new System.Drawing.Point(6, 19);
			this.backOrderReasonControl1.Name = "backOrderReasonControl1";
			this.backOrderReasonControl1.Size = new System.Drawing.Size(879, 92);
			this.backOrderReasonControl1.TabIndex = 0;
			// 
			// checkBoxUncheckAll
			// 
			this.checkBoxUncheckAll.AutoSize = true;
			this.checkBoxUncheckAll.Location = new System.Drawing.Point(8, 183);
			this.checkBoxUncheckAll.Name = "checkBoxUncheckAll";
			this.checkBoxUncheckAll.Size = new System.Drawing.Size(83, 17);
			this.checkBoxUncheckAll.TabIndex = 1;
			this.checkBoxUncheckAll.Text = "Uncheck all";
			this.checkBoxUncheckAll.UseVisualStyleBackColor = true;
			this.checkBoxUncheckAll.CheckedChanged += new System.EventHandler(this.checkBoxUncheckAll_CheckedChanged);
			// 
			// chkCancelConfirmation
			// 
			this.chkCancelConfirmation.AutoSize = true;
			this.chkCancelConfirmation.Location = new System.Drawing.Point(8, 511);
			this.chkCancelConfirmation.Name = "chkCancelConfirmation";
			this.chkCancelConfirmation.Size = new System.Drawing.Size(177, 17);
			this.chkCancelConfirmation.TabIndex = 5;
			this.chkCancelConfirmation.Text = "Cancel work order confirmations";
			this.chkCancelConfirmation.UseVisualStyleBackColor = true;
			// 
			// RemoveWorkOrders
			// 
			this.AcceptButton = this.btnAccept;
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(908, 537);
			this.Controls.Add(this.checkBoxUncheckAll);
			this.Controls.Add(this.chkCancelConfirmation);
			this.Controls.Add(this.gbBackOrder);
			this.Controls.Add(this.dgvWO);
			this.Controls.Add(this.pictureBox1);
			this.Controls.Add(this.cbxMove);
			this.Controls.Add(this.rbtnMove);
			this.Controls.Add(this.rbtnRemove);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.btnAccept);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.MinimumSize = new System.Drawing.Size(914, 520);
			this.Name = "RemoveWorkOrders";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Remove Work Orders";
			((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.dgvWO)).EndInit();
			this.gbBackOrder.ResumeLayout(false);
			this.ResumeLayout(false);
			this.PerformLayout();
		}
	}
}
