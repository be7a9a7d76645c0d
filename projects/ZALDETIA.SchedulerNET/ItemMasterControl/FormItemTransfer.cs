/*
 * Shows one item transfer in a dialog and, while it is pending, lets the user edit its quantity,
 * notes, purchase lot and unit of measure. Each constructor fills the controls from the transfer
 * and from the data access (lots for the item, units for its item master), then enables or hides
 * controls by status and by lot control. Accept runs ValidateForm, which converts the entered
 * quantity to stock units and checks it against the sub-location limit, on-hand quantity and lot
 * stock. Only when it passes does RenewItemTransfer copy the values back into the transfer object,
 * which callers then read through the ItemTransfer property.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Data;

namespace ZALDETIA.ItemMasterControl
{
	public class FormItemTransfer : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Button btnAccept;
		private System.Windows.Forms.HelpProvider hpHelpProvider;
		private const string HELP_FILE_NAME = "CalnoVio.chm";
        private const string HELP_FILE_TOPIC = "CalnoVio/TrackPoint_Module/Item_Transfer_Form.htm";
		private System.Windows.Forms.Button btnCancel;
		private System.Windows.Forms.Label label3;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.TextBox txtDescription;
		private System.Windows.Forms.TextBox txtQuantity;
		private System.Windows.Forms.Label label5;
		private System.Windows.Forms.TextBox txtNotes;
		/// <summary>
		/// The transfer passed to the constructor; RenewItemTransfer writes accepted values into it
		/// and the ItemTransfer property returns it.
		/// </summary>
		private ItemTransfer m_oItemTransfer;
		private System.Windows.Forms.TextBox txtItemCode;
		/// <summary>
		/// When true, ValidateForm skips the sub-location limit and checks only the on-hand
		/// quantity.
		/// </summary>
		private bool m_bContainer;
		private ZALDETIA.SchedulerNET.BaseDataAccess m_oDataAccess;
        private System.Windows.Forms.Label lblLot;
		private System.Windows.Forms.ComboBox cboLots;
        private System.Windows.Forms.CheckBox chkTransferEntireLot;
		/// <summary>
		/// Purchase lots for the item across branches; stays null when the lots are not loaded, and
		/// lot lookups narrow it to m_iFromBranchID.
		/// </summary>
		private System.Data.DataTable m_oPurchaseLotsForItem;
		/// <summary>
		/// Branch the stock leaves from; it limits which lots are listed and which lot row is
		/// checked.
		/// </summary>
		private int m_iFromBranchID;
		private System.ComponentModel.Container components;

		private void InitializeComponent()
		{
			this.btnAccept = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.label3 = new System.Windows.Forms.Label();
			this.label1 = new System.Windows.Forms.Label();
			this.label2 = new System.Windows.Forms.Label();
			this.txtItemCode = new System.Windows.Forms.TextBox();
			this.txtDescription = new System.Windows.Forms.TextBox();
			this.txtQuantity = new System.Windows.Forms.TextBox();
			this.label5 = new System.Windows.Forms.Label();
			this.txtNotes = new System.Windows.Forms.TextBox();
			this.lblLot = new System.Windows.Forms.Label();
			this.cboLots = new System.Windows.Forms.ComboBox();
			this.chkTransferEntireLot = new System.Windows.Forms.CheckBox();
			this.cboUnits = new System.Windows.Forms.ComboBox();
			this.SuspendLayout();
			// 
			// btnAccept
			// 
			this.btnAccept.Location = new System.Drawing.Point(193, 276);
			this.btnAccept.Name = "btnAccept";
			this.btnAccept.Size = new System.Drawing.Size(75, 23);
			this.btnAccept.TabIndex = 8;
			this.btnAccept.Text = "&Accept";
			this.btnAccept.Click += new System.EventHandler(this.btnAccept_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(274, 276);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(75, 23);
			this.btnCancel.TabIndex = 9;
			this.btnCancel.Text = "&Cancel";
			// 
			// label3
			// 
			this.label3.Location = new System.Drawing.Point(8, 8);
			this.label3.Name = "label3";
			this.label3.Size = new System.Drawing.Size(80, 16);
			this.label3.TabIndex = 3;
			this.label3.Text = "Item code:";
			// 
			// label1
			// 
			this.label1.Location = new System.Drawing.Point(8, 32);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(80, 16);
			this.label1.TabIndex = 4;
			this.label1.Text = "Description:";
			// 
			// label2
			// 
			this.label2.Location = new System.Drawing.Point(8, 127);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(80, 16);
			this.label2.TabIndex = 5;
			this.label2.Text = "Quantity:";
			// 
			// txtItemCode
			// 
			this.txtItemCode.Location = new System.Drawing.Point(94, 5);
			this.txtItemCode.Name = "txtItemCode";
			this.txtItemCode.ReadOnly = true;
			this.txtItemCode.Size = new System.Drawing.Size(104, 20);
			this.txtItemCode.TabIndex = 1;
			this.txtItemCode.TabStop = false;
			// 
			// txtDescription
			// 
			this.txtDescription.Location = new System.Drawing.Point(94, 29);
			this.txtDescription.Multiline = true;
			this.txtDescription.Name = "txtDescription";
			this.txtDescription.ReadOnly = true;
			this.txtDescription.Size = new System.Drawing.Size(255, 88);
			this.txtDescription.TabIndex = 2;
			this.txtDescription.TabStop = false;
			// 
			// txtQuantity
			// 
			this.txtQuantity.Location = new System.Drawing.Point(94, 124);
			this.txtQuantity.Name = "txtQuantity";
			this.txtQuantity.Size = new System.Drawing.Size(100, 20);
			this.txtQuantity.TabIndex = 3;
			// 
			// label5
			// 
			this.label5.Location = new System.Drawing.Point(8, 152);
			this.label5.Name = "label5";
			this.label5.Size = new System.Drawing.Size(80, 16);
			this.label5.TabIndex = 12;
			this.label5.Text = "Notes:";
			// 
			// txtNotes
			// 
			this.txtNotes.Location = new System.Drawing.Point(94, 149);
			this.txtNotes.Multiline = true;
			this.txtNotes.Name = "txtNotes";
			this.txtNotes.Size = new System.Drawing.Size(255, 88);
			this.txtNotes.TabIndex = 5;
			// 
			// lblLot
			// 
			this.lblLot.AutoSize = true;
			this.lblLot.Location = new System.Drawing.Point(8, 247);
			this.lblLot.Name = "lblLot";
			this.lblLot.Size = new System.Drawing.Size(35, 13);
			this.lblLot.TabIndex = 13;
			this.lblLot.Text = "Lot #:";
			// 
			// cboLots
			// 
			this.cboLots.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboLots.FormattingEnabled = true;
			this.cboLots.Location = new System.Drawing.Point(94, 244);
			this.cboLots.Name = "cboLots";
			this.cboLots.Size = new System.Drawing.Size(100, 21);
			this.cboLots.TabIndex = 6;
			// 
			// chkTransferEntireLot
			// 
			this.chkTransferEntireLot.AutoSize = true;
			this.chkTransferEntireLot.Location = new System.Drawing.Point(213, 247);
			this.chkTransferEntireLot.Name = "chkTransferEntireLot";
			this.chkTransferEntireLot.Size = new System.Drawing.Size(143, 17);
			this.chkTransferEntireLot.TabIndex = 7;
			this.chkTransferEntireLot.Text = "Transfer entire lot stock?";
			this.chkTransferEntireLot.UseVisualStyleBackColor = true;
			this.chkTransferEntireLot.CheckedChanged += new System.EventHandler(this.chkTransferEntireLot_CheckedChanged);
			// 
			// cboUnits
			// 
			this.cboUnits.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboUnits.FormattingEnabled = true;
			this.cboUnits.Location = new System.Drawing.Point(200, 123);
			this.cboUnits.Name = "cboUnits";
			this.cboUnits.Size = new System.Drawing.Size(83, 21);
			this.cboUnits.TabIndex = 4;
			// 
			// FormItemTransfer
			// 
			this.AcceptButton = this.btnAccept;
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(363, 306);
			this.Controls.Add(this.cboUnits);
			this.Controls.Add(this.chkTransferEntireLot);
			this.Controls.Add(this.cboLots);
			this.Controls.Add(this.lblLot);
			this.Controls.Add(this.txtNotes);
			this.Controls.Add(this.label5);
			this.Controls.Add(this.txtQuantity);
			this.Controls.Add(this.txtDescription);
			this.Controls.Add(this.txtItemCode);
			this.Controls.Add(this.label2);
			this.Controls.Add(this.label1);
			this.Controls.Add(this.label3);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.btnAccept);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "FormItemTransfer";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Item Transfer";
			this.ResumeLayout(false);
			this.PerformLayout();

		}

		/// <summary>
		/// Write-only; false hides Accept and relabels Cancel as Close so the dialog only displays
		/// the transfer, while true re-enables Accept.
		/// </summary>
		public bool IsEditable
		{
			set
			{
				if (!value)
				{
					// deactivate the buttons so as to just display the
					// transfer in the form
					btnAccept.Visible = false;
					btnCancel.Text    = "&Close";
				}
				else
					btnAccept.Enabled = true;
			}
		}

		public ItemTransfer ItemTransfer
		{
			get
			{
				return m_oItemTransfer;
			}
		}

        /// <summary>
        /// Holds any maximum quantity that must be enforced by the form.
        /// E.g. quantity being transferred into a sub location in an intra-location
        /// transfer must not exceed the maximum quantity allowed for the sub location.
        /// </summary>
        public double QuantityAvaialbleForIntraLocationTransferIntoSubLocation
        {
            // double.MinValue means no limit. The constructors reset it last, so a caller must
            // assign it after construction; for example, with 40 set, 50 stock units are rejected.
            get;
            set;
        }

        private ComboBox cboUnits;
		
		/// <summary>
		/// Initialize this object.
		/// </summary>
		/// <param name="icon">The icon to show in the form's title bar.</param>
		/// <param name="itemTransfer">The item transfer object to view in this form.</param>
		/// <param name="status">The transfer status (controls which possible UI elements will be enabled)</param>
		public FormItemTransfer(System.Drawing.Icon icon, ItemTransfer itemTransfer, InventoryManager.InventoryTransferStatus status, ZALDETIA.SchedulerNET.BaseDataAccess DataAccess, int FromBranchID)
		{
			// Order matters: data access and branch must be stored before PopulateItemTransferToUI
			// queries lots, and SetControlBehaviour runs after population because it selects the
			// filled quantity text.
			InitializeComponent();
            hpHelpProvider = new HelpProvider();
            HelpButton = true;
            hpHelpProvider.HelpNamespace = FormItemTransfer.HELP_FILE_NAME;
            hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
            hpHelpProvider.SetHelpNavigator(this, System.Windows.Forms.HelpNavigator.Topic);
            hpHelpProvider.SetShowHelp(this, true);

			m_oDataAccess = DataAccess;
			m_iFromBranchID = FromBranchID;
			// This overload always treats the transfer as not a container.
			m_bContainer = false;
			
			Icon = icon;
			m_oItemTransfer = itemTransfer;

			PopulateItemTransferToUI();
			
			SetControlBehaviour(status);
            QuantityAvaialbleForIntraLocationTransferIntoSubLocation = double.MinValue;
		}

		/// <summary>
		/// Same setup as the other constructor, but the caller chooses the container flag used by
		/// ValidateForm.
		/// </summary>
		public FormItemTransfer(System.Drawing.Icon icon, ItemTransfer itemTransfer, InventoryManager.InventoryTransferStatus status, bool bContainer, ZALDETIA.SchedulerNET.BaseDataAccess DataAccess, int FromBranchID)
		{
			InitializeComponent();
            hpHelpProvider = new HelpProvider();
            HelpButton = true;
            hpHelpProvider.HelpNamespace = FormItemTransfer.HELP_FILE_NAME;
            hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
            hpHelpProvider.SetHelpNavigator(this, System.Windows.Forms.HelpNavigator.Topic);
            hpHelpProvider.SetShowHelp(this, true);

			m_oDataAccess = DataAccess;
			m_iFromBranchID = FromBranchID;
			m_bContainer = bContainer;
			
			Icon = icon;
			m_oItemTransfer = itemTransfer;

			PopulateItemTransferToUI();
			
			SetControlBehaviour(status);
            QuantityAvaialbleForIntraLocationTransferIntoSubLocation = double.MinValue;
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing && (components != null) )
			{
				components.Dispose();
			}
			base.Dispose( disposing );
		}

		private void PopulateItemTransferToUI()
		{
			txtItemCode.Text = m_oItemTransfer.ItemCode;
			txtDescription.Text = m_oItemTransfer.ItemDescription;
			txtQuantity.Text = m_oItemTransfer.Quantity.ToString();
			txtNotes.Text = m_oItemTransfer.Notes;

			if (m_oItemTransfer.ItemIsLotControlled || m_oItemTransfer.PurchaseLotID != null)
			{
				// Lots are loaded when the item is lot-controlled or the transfer already names a
				// lot, so an existing lot can still be shown.
				DataSet dsPurchaseLotsForItem = m_oDataAccess.GetPurchaseLotsByItem(m_oItemTransfer.ItemMasterID);

	            if (dsPurchaseLotsForItem.Tables["PurchaseLots"] != null)
				{
					m_oPurchaseLotsForItem = dsPurchaseLotsForItem.Tables["PurchaseLots"];
					cboLots.DataSource = m_oPurchaseLotsForItem;
					// The filter applies to the default view the combo binds to, so only lots at
					// the source branch are offered.
					m_oPurchaseLotsForItem.DefaultView.RowFilter = "BranchID = '" + m_iFromBranchID + "'";

					cboLots.ValueMember = "ID";
					cboLots.DisplayMember = "ID";
					
					// With no saved lot, nothing is selected, so a lot-controlled item fails
					// validation until the user picks one.
					if (m_oItemTransfer.PurchaseLotID != null)
						cboLots.SelectedValue = m_oItemTransfer.PurchaseLotID;
					else
						cboLots.SelectedIndex = -1;

					// Attached after the initial selection so loading does not run
					// PopulateQuantityFromLot.
					cboLots.SelectedValueChanged += new EventHandler(this.cboLots_SelectedValueChanged);
				}
			}

            DataTable dtUnits = m_oDataAccess.GetUnitsOfMeasureForItemMaster(m_oItemTransfer.ItemMasterID);
            // When no units come back, the combo keeps no DataSource, so ValidateForm skips the
            // unit check and uses a factor of 1.
            if (dtUnits != null && dtUnits.Rows.Count > 0)
            {
                cboUnits.DataSource = dtUnits;
                cboUnits.DisplayMember = "UnitName";
                cboUnits.ValueMember = "UnitID";
                if (m_oItemTransfer.UnitID != null)
                    cboUnits.SelectedValue = m_oItemTransfer.UnitID.Value;
                else
                {
                    // Without a saved unit, the row flagged as the stock unit is preselected; if
                    // none is flagged the combo keeps its default selection.
                    DataRow[] drUnits = dtUnits.Select("IsStockUoM = 1");
                    if (drUnits.Length > 0)
                        cboUnits.SelectedValue = Convert.ToInt32(drUnits[0]["UnitID"]);
                }
            }
            else
            {
                // No units of measure defined for the item master.
                cboUnits.Visible = false;
            }
        }

		private void SetControlBehaviour(InventoryManager.InventoryTransferStatus status)
		{
			// Any status other than Pending locks every input and hides the entire-lot option.
			if (status != InventoryManager.InventoryTransferStatus.Pending)
			{
				txtQuantity.Enabled = false;
				txtNotes.Enabled = false;
				cboLots.Enabled = false;
				this.chkTransferEntireLot.Visible = false;
                cboUnits.Enabled = false;
			}
			else
			{
				txtQuantity.Select(0, txtQuantity.Text.Length);
				txtQuantity.Focus();
			}

			if (!m_oItemTransfer.ItemIsLotControlled)
			{
				cboLots.Visible = false;
				this.chkTransferEntireLot.Visible = false;
				lblLot.Visible = false;
				// Hiding the lot row shrinks the form by 28 pixels and moves both buttons up by
				// the same amount so they stay visible.
				this.Height -= 28;
				btnAccept.Top -= 28;
				btnCancel.Top -= 28;
			}
		}
		
		private void PopulateQuantityFromLot()
		{
			// populate the quantity from the available stock in the selected lot only if the 'Transfer entire lot stock?' flag is checked...
			if (this.chkTransferEntireLot.Checked && cboLots.SelectedValue != null)
			{
				// DataTable.Select ignores the view's RowFilter, so the branch condition is
				// repeated here.
				DataRow[] rowsLot = m_oPurchaseLotsForItem.Select("ID = '" + cboLots.SelectedValue + "' AND BranchID = '" + m_iFromBranchID + "'");
				// The "#" format rounds to a whole number and gives an empty string for zero, e.g.
				// 12.6 becomes "13".
				if (rowsLot.Length > 0 && rowsLot[0]["StockQuantityAvailable"] != System.DBNull.Value)
					txtQuantity.Text = Convert.ToDecimal(rowsLot[0]["StockQuantityAvailable"]).ToString("#");
			}
		}

		private void chkTransferEntireLot_CheckedChanged(object sender, System.EventArgs e)
		{
			PopulateQuantityFromLot();
		}

		/// <summary>
		/// Accept has no DialogResult of its own; on failure the dialog stays open and the quantity
		/// text is reselected for correction.
		/// </summary>
		private void btnAccept_Click(object sender, System.EventArgs e)
		{
			if (ValidateForm())
			{
				RenewItemTransfer();
				DialogResult = DialogResult.OK;
				Close();
			}
			else
			{
				if (txtQuantity.Text.Length > 0)
					txtQuantity.Select(0, txtQuantity.Text.Length);
				txtQuantity.Focus();
			}
		}

		/// <summary>
		/// The unit check and the parse can both show a message; after the parse each check runs
		/// only while bValid is still true, so at most one later message appears.
		/// </summary>
		private bool ValidateForm()
		{
			bool bValid = true;
			double dQuantity = 0;
			double dFactor = 1;

            if (cboUnits.DataSource != null)
            {
                if (cboUnits.SelectedValue == null)
                {
                    MessageBox.Show("A unit of measure must be specified.", "Item Transfer", MessageBoxButtons.OK);
                    bValid = false;
                }
                else
                {
                    DataRowView rowUnit = cboUnits.SelectedItem as DataRowView;
                    if (rowUnit != null)
                    {
                        if (rowUnit["ConversionFactor"] != DBNull.Value)
                            dFactor = Convert.ToSingle(rowUnit["ConversionFactor"]);
                    }
                }
            }

			try
			{
				// An empty or non-numeric entry throws here and is reported as an invalid number.
				dQuantity = double.Parse(txtQuantity.Text);
                dQuantity *= dFactor;   // Convert to stock units
			}
			catch
			{
				MessageBox.Show("The quantity must be a valid number.", "Item Transfer", MessageBoxButtons.OK);
				bValid = false;
			}

			if (bValid)
			{
				if (dQuantity <= 0)
				{
					MessageBox.Show("The quantity must be greater than 0.", "Item Transfer", MessageBoxButtons.OK);
					bValid = false;
				}
			}

			if ((bValid) && (!m_bContainer))
			{
				// When a limit is set and not exceeded, the else branch still compares the
				// quantity with the on-hand quantity.
				if (QuantityAvaialbleForIntraLocationTransferIntoSubLocation != double.MinValue && dQuantity > QuantityAvaialbleForIntraLocationTransferIntoSubLocation)
				{
					MessageBox.Show("The quantity entered is greater than the quantity available to transfer into the specified sub location (" + QuantityAvaialbleForIntraLocationTransferIntoSubLocation.ToString() + " stock units).", "Item Transfer", MessageBoxButtons.OK);
					bValid = false;
				}
				else
					if (dQuantity > m_oItemTransfer.OnHandQty)
				{
					MessageBox.Show("The quantity entered is greater than the item's available or on hand quantity ( " 
						+ m_oItemTransfer.OnHandQty.ToString() + " stock units).", "Item Transfer", MessageBoxButtons.OK);
					bValid = false;
				}
			}
			else if ((bValid) && (m_bContainer))
			{
				// Containers face only the on-hand limit, measured in stock units.
				if (dQuantity > m_oItemTransfer.OnHandQty)
				{
					MessageBox.Show("The quantity entered is greater than the item's on hand quantity ( " 
						+ m_oItemTransfer.OnHandQty.ToString() + " stock units).", "Item Transfer", MessageBoxButtons.OK);
					bValid = false;
				}
			}

			if (bValid && m_oItemTransfer.ItemIsLotControlled)
			{
				if (cboLots.SelectedValue == null)
				{
					MessageBox.Show("A lot must be selected.", "Item Transfer", MessageBoxButtons.OK);
					bValid = false;
				}
				else
				{
					DataRow[] rowsLot = m_oPurchaseLotsForItem.Select("ID = '" + cboLots.SelectedValue + "' AND BranchID = '" + m_iFromBranchID + "'");
					// Recomputes the stock quantity in decimal from the text and factor; a missing
					// lot row or null available stock lets the check pass.
					if (rowsLot.Length > 0 && rowsLot[0]["StockQuantityAvailable"] != System.DBNull.Value && Convert.ToDecimal(txtQuantity.Text) * Convert.ToDecimal(dFactor) > Convert.ToDecimal(rowsLot[0]["StockQuantityAvailable"]))
					{
						MessageBox.Show("The quantity entered is greater than the available quantity in the selected lot at that location.", "Item Transfer", MessageBoxButtons.OK);
						bValid = false;
					}
				}
			}

			return bValid;
		}

		/// <summary>
		/// Quantity is stored as typed in the selected unit, with the unit id, name and factor
		/// stored alongside it.
		/// </summary>
		private void RenewItemTransfer()
		{
			// ok, update object from the UI...
			m_oItemTransfer.Quantity = double.Parse(txtQuantity.Text);
			m_oItemTransfer.Notes = txtNotes.Text;
			// A transfer's existing lot is overwritten only when a lot is selected.
			if (cboLots.SelectedValue != null)
				m_oItemTransfer.PurchaseLotID = Convert.ToInt32(cboLots.SelectedValue);
            if (cboUnits.SelectedValue != null)
            {
                DataRowView drUnit = cboUnits.SelectedItem as DataRowView;
                if (drUnit != null)
                {
                    m_oItemTransfer.UnitID = Convert.ToInt32(drUnit["UnitID"]);
                    if (drUnit["UnitName"] != DBNull.Value)
                        m_oItemTransfer.UnitOfMeasure = drUnit["UnitName"].ToString();
                    if (drUnit["ConversionFactor"] != DBNull.Value)
                        m_oItemTransfer.ConversionFactor = Convert.ToSingle(drUnit["ConversionFactor"]);
                }
            } 

		}

		/// <summary>
		/// Picking another lot refills the quantity only while the entire-lot box is checked.
		/// </summary>
		private void cboLots_SelectedValueChanged(object sender, System.EventArgs e)
		{
			PopulateQuantityFromLot();
		}
	}
}
