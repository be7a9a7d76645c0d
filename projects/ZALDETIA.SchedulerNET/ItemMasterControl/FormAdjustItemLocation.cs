/*
 * Dialog that adjusts either the on-hand or the scrap quantity of one item at one location by an
 * entered amount. The constructor picks the mode from the adjustment type, fills the reason, lot,
 * sub-location and unit lists from the data access object, and decides which optional panels show.
 * The Shown handler then stacks the visible panels and sizes the form to fit them. Accept runs
 * ValidateForm and, only if that passes, SaveNewQuantity, which converts the amount to stock
 * units, signs it from the Increase/Decrease choice and passes everything to AdjustInventory. The
 * Multiple Adjustment button hands the same location to a second dialog and closes this one with
 * OK when that dialog succeeds.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;

namespace ZALDETIA.ItemMasterControl {
	public class FormAdjustItemLocation : Form {
		System.Windows.Forms.Label lblCurrentQty;

		#region help
		/// <summary>
		/// Help file and topic that F1 or the title-bar help button opens; the constructor wires
		/// them to the form.
		/// </summary>
		private System.Windows.Forms.HelpProvider hpHelpProvider;
		private const string HELP_FILE_NAME = "CalnoVio.chm";
		private const string HELP_FILE_TOPIC = @"CalnoVio/TrackPoint_Module/Adjustment_Quantity_On_Hand_Form.htm";
		#endregion

		private System.Windows.Forms.Label label3;
		private System.Windows.Forms.TextBox txtOld;
		private System.Windows.Forms.TextBox txtNew;
		private System.Windows.Forms.ComboBox cmbReason;
		private System.Windows.Forms.Button btnAccept;
		private System.Windows.Forms.Button btnCancel;

		/// <summary>
		/// The location being adjusted; it is passed to AdjustInventory on save and exposed
		/// unchanged through ItemLoc.
		/// </summary>
		private InventoryManager.ItemLocation oItemLocation;
		InventoryManager.InventoryItem m_oInventoryItem;
		private SchedulerNET.BaseDataAccess m_oDataAccess;		
		private ApplicationObject.clsApplicationObject m_oclsAppObj;
        System.Windows.Forms.Label lblNewQty;
        System.Windows.Forms.Label label4;
        System.Windows.Forms.ComboBox cboType;
        private System.Windows.Forms.Button btMulItemAdjust;
        
        private SchedulerNET.SchedulerConfiguration m_oSchedulerConfig;

		/// <summary>
		/// Copied from the item in the constructor. Together with on-hand mode it decides whether a
		/// lot is required on validation and whether a lot ID and received date go to
		/// AdjustInventory.
		/// </summary>
		bool m_IsLotControlled = false;
		/// <summary>
		/// Purchase lots of the item, bound to cboLots. It stays null when the data set has no
		/// PurchaseLots table; ValidateForm and SaveNewQuantity look up the chosen lot's stock and
		/// received date in it.
		/// </summary>
		DataTable m_oPurchaseLotsForItem;

		System.Drawing.Icon m_oIcon;
		/// <summary>
		/// Selects on-hand or scrap mode; every value other than OnHandQuantity takes the scrap
		/// texts and behaviour.
		/// </summary>
		InventoryManager.QuantityAdjustType m_eAdjustmentType;

		System.Windows.Forms.Label lblLot;
		System.Windows.Forms.ComboBox cboLots;
		System.Windows.Forms.ComboBox cboUnits;
		private System.Windows.Forms.Panel pnlBottom;
		private System.Windows.Forms.Panel pnlLot;
		private System.Windows.Forms.Panel pnlSubLocation;
		private System.Windows.Forms.Label lblSubLocation;
		private System.Windows.Forms.ComboBox cboSubLocation;
		private System.Windows.Forms.Panel pnlTop;
		private System.ComponentModel.Container components = null;

		/// <summary>
		/// Should the Lot combo box be displayed?
		/// </summary>
		private Boolean DisplayLot { get; set; }

		/// <summary>
		/// Should the Sub location combo box be displayed?
		/// </summary>
		private Boolean DisplaySubLocation { get; set; }

		/// <summary>
		/// Returns the item location that was passed in by reference
		/// </summary>
		public ZALDETIA.InventoryManager.ItemLocation ItemLoc { get { return oItemLocation; } }
		#region construction and destruction
		public FormAdjustItemLocation(InventoryManager.InventoryItem inventoryItem, 
                                      InventoryManager.ItemLocation pItemLocation, 
                                      SchedulerNET.BaseDataAccess DataAccess,
									  ApplicationObject.clsApplicationObject pclsAppObj,
                                      SchedulerNET.SchedulerConfiguration SchConfig,
                                      System.Drawing.Icon Icon,
                                      InventoryManager.QuantityAdjustType QuantityAdjustmentType,
                                      List<InventoryManager.VarianceType> reasons)
		{
             //
             // Required for Windows Form Designer support
             //
             InitializeComponent();

             #region help
             // Set up after InitializeComponent so the form exists; SetShowHelp enables the
             // keyword topic for the whole form.
             hpHelpProvider = new HelpProvider();
             this.HelpButton = true;
             hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
             hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
             hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
             hpHelpProvider.SetShowHelp(this, true);
             #endregion

             m_oSchedulerConfig = SchConfig;
			 
			m_oInventoryItem = inventoryItem;
			 oItemLocation = pItemLocation;
			 m_oDataAccess = DataAccess;
			 m_oclsAppObj = pclsAppObj;

			 m_IsLotControlled = m_oInventoryItem.IsLotControlled;
			
			 m_oIcon = Icon;
			 m_eAdjustmentType = QuantityAdjustmentType;

			 // On-hand mode shows the lot panel only for lot-controlled items and offers
			 // sub-locations, while scrap mode shows neither.
			 if (m_eAdjustmentType == InventoryManager.QuantityAdjustType.OnHandQuantity)
			 {
				 this.Text = "Adjust On-Hand quantity";
				 this.lblCurrentQty.Text = "Current on-hand quantity:";
				 this.lblNewQty.Text = "New on-hand quantity:";
				 this.txtOld.Text = oItemLocation.QuantityOnHandDisplayString();
                 DisplayLot = m_IsLotControlled;
                 DisplaySubLocation = true;
			 }
			 else
			 {
				 this.Text = "Adjust Scrap Quantity";
				 this.lblCurrentQty.Text = "Current scrap quantity:";
				 this.lblNewQty.Text = "New scrap quantity:";
				 this.txtOld.Text = oItemLocation.ScrapQuantityDisplayString();
                 DisplayLot = false;
                 DisplaySubLocation = false;

			 }

			 // Reasons are added in the given order and the first one is preselected whenever the
			 // list is non-empty.
			 for (int i = 0; i < reasons.Count; i++)
			 {
				 this.cmbReason.Items.Add(reasons[i]);
			 }

			 if (this.cmbReason.Items.Count > 0)
			 {
				 cmbReason.SelectedIndex = 0;
			 }

             if (DisplayLot)
             {
                 // Get the purchase lots for this item.
                 DataSet DS = m_oDataAccess.GetPurchaseLotsByItem(oItemLocation.ItemMasterID);
                 
                 if (DS.Tables["PurchaseLots"] != null)
                 {
                     m_oPurchaseLotsForItem = DS.Tables["PurchaseLots"];                                  
                                        
                     this.cboLots.DataSource = m_oPurchaseLotsForItem;

                     // The view shows only this branch's lots. For FIFO with BranchID 3 the filter
                     // becomes BranchID = '3' AND (FirstInUsed < ReceivedQty OR
                     // ISNULL(FirstInUsed, 0) = 0), keeping lots whose FirstInUsed is below
                     // ReceivedQty or is null or zero. LIFO tests LastInUsed the same way, and
                     // other depletion types filter by branch alone.
                     string sRowFilter = "BranchID = '" + oItemLocation.BranchID.ToString() + "'";
                     if (m_oInventoryItem.LotStockDepletionType == InventoryManager.LotStockDepletionType.FIFO)
                     {
                         sRowFilter = sRowFilter + " AND " +
                                     "(FirstInUsed < ReceivedQty OR " +
                                     "ISNULL(FirstInUsed, 0) = 0) ";
                     }
                     else if (m_oInventoryItem.LotStockDepletionType == InventoryManager.LotStockDepletionType.LIFO)
                     {
                         sRowFilter = sRowFilter + " AND " +
                                         "(LastInUsed < ReceivedQty OR " +
                                         "ISNULL(LastInUsed, 0) = 0) ";
                     }

                     m_oPurchaseLotsForItem.DefaultView.RowFilter = sRowFilter;

                     
                     this.cboLots.ValueMember = "ID";
                     this.cboLots.DisplayMember = "ID";
                     // No lot is preselected, so ValidateForm rejects Accept until the user picks
                     // one.
                     this.cboLots.SelectedIndex = -1;
                 }
             }

             if (DisplaySubLocation)
             {
                 // The blank entry sits at index 0 and means no sub-location; SaveNewQuantity
                 // sends a null ID when it, or nothing, is selected.
                 this.cboSubLocation.Items.Add(SchedulerNET.SubLocation.GetBlankEntry());
                 foreach (SchedulerNET.SubLocation oSubLocation in m_oDataAccess.GetSubLocationsSorted(oItemLocation.BranchID))
                 {
                     this.cboSubLocation.Items.Add(oSubLocation);
                 }

                 // If we end up with just the blank entry, then hide sublocations
                 DisplaySubLocation = (this.cboSubLocation.Items.Count > 1);
             }


             // When the item has units, the stock unit (IsStockUoM = 1) is preselected. Otherwise
             // the combo is hidden and keeps no data source, which makes ValidateForm and
             // SaveNewQuantity use a factor of 1.
             DataTable dtUnitsConversions = m_oDataAccess.GetUnitsOfMeasureForItemMaster(oItemLocation.ItemMasterID);

             if (dtUnitsConversions.Rows.Count > 0)
             {
                 this.cboUnits.DataSource = dtUnitsConversions;
                 this.cboUnits.DisplayMember = "UnitName";
                 this.cboUnits.ValueMember = "UnitID";

                 DataRow[] foundRows = dtUnitsConversions.Select("IsStockUoM = 1");

                 if (foundRows.Length > 0)
                 {
                     this.cboUnits.SelectedValue = Convert.ToInt32(foundRows[0]["UnitID"]);
                 }
             }
             else
             {
                 this.cboUnits.Visible = false;
             }
                

             // Set the visibility of the panels based on our settings.
             pnlSubLocation.Visible = DisplaySubLocation;
             // Only visibility is set here; the Shown handler moves the visible panels together
             // and fits the form height.
             pnlLot.Visible = DisplayLot;
		}

		/// <summary>
		/// Returns true for a key the text box must reject, since the caller stores the result in
		/// e.Handled. Backspace (8), digits 48-57 and a '.' (46) while the text has none yet are
		/// let through; everything else, including '-', is blocked. A '.' typed into "12.5" is
		/// blocked, but into "12" it is let through.
		/// </summary>
		private static bool IsNumber(char pChr, string pTxt)
		{
			if (pChr == 8)
			{
				return false;
			}
			else if (pChr >= 48 && pChr <= 57)
				return false;
			else if (pChr == 46 && pTxt.IndexOf(".", 0) == -1)		//46   "."
				return false;
			else
				return true;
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
		#endregion

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            this.lblCurrentQty = new System.Windows.Forms.Label();
            this.lblNewQty = new System.Windows.Forms.Label();
            this.label3 = new System.Windows.Forms.Label();
            this.txtOld = new System.Windows.Forms.TextBox();
            this.txtNew = new System.Windows.Forms.TextBox();
            this.cmbReason = new System.Windows.Forms.ComboBox();
            this.btnAccept = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.cboType = new System.Windows.Forms.ComboBox();
            this.label4 = new System.Windows.Forms.Label();
            this.btMulItemAdjust = new System.Windows.Forms.Button();
            this.lblLot = new System.Windows.Forms.Label();
            this.cboLots = new System.Windows.Forms.ComboBox();
            this.cboUnits = new System.Windows.Forms.ComboBox();
            this.pnlBottom = new System.Windows.Forms.Panel();
            this.pnlLot = new System.Windows.Forms.Panel();
            this.pnlSubLocation = new System.Windows.Forms.Panel();
            this.lblSubLocation = new System.Windows.Forms.Label();
            this.cboSubLocation = new System.Windows.Forms.ComboBox();
            this.pnlTop = new System.Windows.Forms.Panel();
            this.pnlBottom.SuspendLayout();
            this.pnlLot.SuspendLayout();
            this.pnlSubLocation.SuspendLayout();
            this.pnlTop.SuspendLayout();
            this.SuspendLayout();
            // 
            // lblCurrentQty
            // 
            this.lblCurrentQty.AutoSize = true;
            this.lblCurrentQty.Location = new System.Drawing.Point(16, 16);
            this.lblCurrentQty.Name = "lblCurrentQty";
            this.lblCurrentQty.Size = new System.Drawing.Size(126, 13);
            this.lblCurrentQty.TabIndex = 0;
            this.lblCurrentQty.Text = "Current quantity on hand:";
            // 
            // lblNewQty
            // 
            this.lblNewQty.AutoSize = true;
            this.lblNewQty.Location = new System.Drawing.Point(16, 77);
            this.lblNewQty.Name = "lblNewQty";
            this.lblNewQty.Size = new System.Drawing.Size(114, 13);
            this.lblNewQty.TabIndex = 4;
            this.lblNewQty.Text = "New quantity on hand:";
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Location = new System.Drawing.Point(16, 107);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(47, 13);
            this.label3.TabIndex = 6;
            this.label3.Text = "Reason:";
            // 
            // txtOld
            // 
            this.txtOld.Enabled = false;
            this.txtOld.Location = new System.Drawing.Point(168, 12);
            this.txtOld.MaxLength = 10;
            this.txtOld.Name = "txtOld";
            this.txtOld.ReadOnly = true;
            this.txtOld.Size = new System.Drawing.Size(72, 20);
            this.txtOld.TabIndex = 1;
            this.txtOld.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // txtNew
            // 
            this.txtNew.Location = new System.Drawing.Point(168, 73);
            this.txtNew.MaxLength = 10;
            this.txtNew.Name = "txtNew";
            this.txtNew.Size = new System.Drawing.Size(72, 20);
            this.txtNew.TabIndex = 5;
            this.txtNew.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            this.txtNew.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtNew_KeyPress);
            // 
            // cmbReason
            // 
            this.cmbReason.DisplayMember = "VarianceName";
            this.cmbReason.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbReason.Location = new System.Drawing.Point(168, 103);
            this.cmbReason.Name = "cmbReason";
            this.cmbReason.Size = new System.Drawing.Size(192, 21);
            this.cmbReason.TabIndex = 7;
            // 
            // btnAccept
            // 
            this.btnAccept.Location = new System.Drawing.Point(204, 12);
            this.btnAccept.Name = "btnAccept";
            this.btnAccept.Size = new System.Drawing.Size(75, 23);
            this.btnAccept.TabIndex = 8;
            this.btnAccept.Text = "&Accept";
            this.btnAccept.Click += new System.EventHandler(this.btnAccept_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Location = new System.Drawing.Point(285, 12);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(75, 23);
            this.btnCancel.TabIndex = 9;
            this.btnCancel.Text = "&Cancel";
            // 
            // cboType
            // 
            this.cboType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboType.Items.AddRange(new object[] {
            "Increase",
            "Decrease"});
            this.cboType.Location = new System.Drawing.Point(168, 42);
            this.cboType.Name = "cboType";
            this.cboType.Size = new System.Drawing.Size(98, 21);
            this.cboType.TabIndex = 3;
            this.cboType.SelectedIndexChanged += new System.EventHandler(this.cboType_SelectedIndexChanged);
            // 
            // label4
            // 
            this.label4.AutoSize = true;
            this.label4.Location = new System.Drawing.Point(16, 46);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(82, 13);
            this.label4.TabIndex = 2;
            this.label4.Text = "Adjusment type:";
            // 
            // btMulItemAdjust
            // 
            this.btMulItemAdjust.Location = new System.Drawing.Point(19, 12);
            this.btMulItemAdjust.Name = "btMulItemAdjust";
            this.btMulItemAdjust.Size = new System.Drawing.Size(128, 23);
            this.btMulItemAdjust.TabIndex = 10;
            this.btMulItemAdjust.Text = "&Multiple Adjustment ...";
            this.btMulItemAdjust.Click += new System.EventHandler(this.btMulItemAdjust_Click);
            // 
            // lblLot
            // 
            this.lblLot.AutoSize = true;
            this.lblLot.Location = new System.Drawing.Point(16, 3);
            this.lblLot.Name = "lblLot";
            this.lblLot.Size = new System.Drawing.Size(35, 13);
            this.lblLot.TabIndex = 11;
            this.lblLot.Text = "Lot #:";
            // 
            // cboLots
            // 
            this.cboLots.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboLots.Items.AddRange(new object[] {
            "Decrease",
            "Increase"});
            this.cboLots.Location = new System.Drawing.Point(168, 0);
            this.cboLots.Name = "cboLots";
            this.cboLots.Size = new System.Drawing.Size(98, 21);
            this.cboLots.TabIndex = 12;
            // 
            // cboUnits
            // 
            this.cboUnits.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboUnits.FormattingEnabled = true;
            this.cboUnits.Location = new System.Drawing.Point(246, 73);
            this.cboUnits.Name = "cboUnits";
            this.cboUnits.Size = new System.Drawing.Size(83, 21);
            this.cboUnits.TabIndex = 13;
            // 
            // pnlBottom
            // 
            this.pnlBottom.Controls.Add(this.btMulItemAdjust);
            this.pnlBottom.Controls.Add(this.btnAccept);
            this.pnlBottom.Controls.Add(this.btnCancel);
            this.pnlBottom.Location = new System.Drawing.Point(0, 196);
            this.pnlBottom.Name = "pnlBottom";
            this.pnlBottom.Size = new System.Drawing.Size(378, 48);
            this.pnlBottom.TabIndex = 14;
            // 
            // pnlLot
            // 
            this.pnlLot.Controls.Add(this.cboLots);
            this.pnlLot.Controls.Add(this.lblLot);
            this.pnlLot.Location = new System.Drawing.Point(0, 165);
            this.pnlLot.Name = "pnlLot";
            this.pnlLot.Size = new System.Drawing.Size(378, 31);
            this.pnlLot.TabIndex = 15;
            // 
            // pnlSubLocation
            // 
            this.pnlSubLocation.Controls.Add(this.lblSubLocation);
            this.pnlSubLocation.Controls.Add(this.cboSubLocation);
            this.pnlSubLocation.Location = new System.Drawing.Point(0, 134);
            this.pnlSubLocation.Name = "pnlSubLocation";
            this.pnlSubLocation.Size = new System.Drawing.Size(378, 31);
            this.pnlSubLocation.TabIndex = 16;
            // 
            // lblSubLocation
            // 
            this.lblSubLocation.AutoSize = true;
            this.lblSubLocation.Location = new System.Drawing.Point(16, 4);
            this.lblSubLocation.Name = "lblSubLocation";
            this.lblSubLocation.Size = new System.Drawing.Size(69, 13);
            this.lblSubLocation.TabIndex = 8;
            this.lblSubLocation.Text = "Sub location:";
            // 
            // cboSubLocation
            // 
            this.cboSubLocation.DisplayMember = "VarianceName";
            this.cboSubLocation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboSubLocation.Location = new System.Drawing.Point(168, 0);
            this.cboSubLocation.Name = "cboSubLocation";
            this.cboSubLocation.Size = new System.Drawing.Size(192, 21);
            this.cboSubLocation.TabIndex = 9;
            // 
            // pnlTop
            // 
            this.pnlTop.Controls.Add(this.lblNewQty);
            this.pnlTop.Controls.Add(this.txtOld);
            this.pnlTop.Controls.Add(this.txtNew);
            this.pnlTop.Controls.Add(this.cmbReason);
            this.pnlTop.Controls.Add(this.cboUnits);
            this.pnlTop.Controls.Add(this.cboType);
            this.pnlTop.Controls.Add(this.label4);
            this.pnlTop.Controls.Add(this.lblCurrentQty);
            this.pnlTop.Controls.Add(this.label3);
            this.pnlTop.Location = new System.Drawing.Point(0, 0);
            this.pnlTop.Name = "pnlTop";
            this.pnlTop.Size = new System.Drawing.Size(378, 134);
            this.pnlTop.TabIndex = 17;
            // 
            // FormAdjustItemLocation
            // 
            this.AcceptButton = this.btnAccept;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(378, 244);
            this.Controls.Add(this.pnlTop);
            this.Controls.Add(this.pnlSubLocation);
            this.Controls.Add(this.pnlLot);
            this.Controls.Add(this.pnlBottom);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormAdjustItemLocation";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Adjustment Quantity On Hand";
            this.Load += new System.EventHandler(this.FormAdjustItemLocation_Load);
            this.Shown += new System.EventHandler(this.FormAdjustItemLocation_Shown);
            this.pnlBottom.ResumeLayout(false);
            this.pnlLot.ResumeLayout(false);
            this.pnlLot.PerformLayout();
            this.pnlSubLocation.ResumeLayout(false);
            this.pnlSubLocation.PerformLayout();
            this.pnlTop.ResumeLayout(false);
            this.pnlTop.PerformLayout();
            this.ResumeLayout(false);

		}
		#endregion

		#region form events
		/// <summary>
		/// The handler sees the text before the key is added, so the one-dot rule checks the
		/// current contents.
		/// </summary>
		private void txtNew_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
		{
			e.Handled = IsNumber(e.KeyChar, txtNew.Text);
		}

		/// <summary>
		/// Saves only on a valid form. The dialog is then hidden with OK rather than closed, so the
		/// form object stays usable by the caller, for example through ItemLoc.
		/// </summary>
		private void btnAccept_Click(object sender, System.EventArgs e)
		{
			if (this.ValidateForm())
			{
				this.SaveNewQuantity();

				this.DialogResult = System.Windows.Forms.DialogResult.OK;
                this.Hide();
			}
		}
		#endregion

		#region private stuff
		
		/// <summary>
		/// Checks, in order, that the amount parses, that a unit is chosen when units exist, and,
		/// for lot-controlled on-hand adjustments, that a lot is chosen and a decrease won't make
		/// its stock negative. Each failure shows a message and returns false. The amount is parsed
		/// after MakeSQLStatementSafeNoQuotes, the same transformation SaveNewQuantity applies.
		/// </summary>
		private bool ValidateForm()
		{
			// Stays 1 when units are hidden or the chosen unit's factor is DBNull.
			float conversionFactor = 1;
			double dParsedQty;
			if (this.txtNew.Text.Trim() == "" ||
				!double.TryParse(CommonLibrary.SQLHelper.MakeSQLStatementSafeNoQuotes(txtNew.Text.Trim()), out dParsedQty))
			{
				if (m_eAdjustmentType == InventoryManager.QuantityAdjustType.OnHandQuantity)
				{
					MessageBox.Show("An on hand quantity to adjust by must be entered.", "Quantity On Hand", MessageBoxButtons.OK);
				}
				else
				{
					MessageBox.Show("A scrap quantity to adjust by must be entered.", "Scrap Quantity", MessageBoxButtons.OK);
				}

				txtNew.Select();
				return false;
			}
			else
			{
				if (this.cboUnits.DataSource != null)
				{
					if (this.cboUnits.SelectedValue == null)
					{
						MessageBox.Show("A unit of measure must be specified.", 
							(m_eAdjustmentType == InventoryManager.QuantityAdjustType.OnHandQuantity ? "Quantity On Hand" : "Scrap Quantity"), MessageBoxButtons.OK);
						return false;
					}

					DataRowView drvUnit = this.cboUnits.SelectedItem as DataRowView;
					if (drvUnit != null && drvUnit["ConversionFactor"] != System.DBNull.Value)
					{
						conversionFactor = Convert.ToSingle(drvUnit["ConversionFactor"]);
					}
				}
			}

			// If this item is lot controlled, and it's on hand we're adjusting, we need to make sure that 
			// if we're decreasing the quantity for the lot, that new quantity for the lot isn't negative.
			if ((m_IsLotControlled) && (m_eAdjustmentType == InventoryManager.QuantityAdjustType.OnHandQuantity))
			{
				if (this.cboLots.SelectedValue == null)
				{
					MessageBox.Show("A lot must be selected for this adjustment.", "Quantity On Hand", MessageBoxButtons.OK);
					return false;
				}

				// Index 1 is Decrease. Example: a lot with StockQuantity 20 and an entry of 2 in a
				// unit with ConversionFactor 12 gives 24, and 20 - 24 < 0 rejects it. Increases,
				// lots with a null StockQuantity and lots with no matching row are not checked.
				if (cboType.SelectedIndex == 1)
				{
					DataRow[] foundRows = m_oPurchaseLotsForItem.Select("ID = '" + cboLots.SelectedValue.ToString() +
						"' AND BranchID = '" + oItemLocation.BranchID.ToString() + "'");

					if ((foundRows.Length > 0) && (foundRows[0]["StockQuantity"] != DBNull.Value))
					{
						decimal AdjustQTY = decimal.Parse(CommonLibrary.SQLHelper.MakeSQLStatementSafeNoQuotes(txtNew.Text.Trim()));
						AdjustQTY = AdjustQTY * Convert.ToDecimal(conversionFactor);

						if (Convert.ToDecimal(foundRows[0]["StockQuantity"]) - AdjustQTY < 0)
						{
							MessageBox.Show("Decreasing by this amount would drop the stock quantity " + Environment.NewLine + 
								"of the selected lot at this location below 0.", "Quantity On Hand", MessageBoxButtons.OK);
							return false;
						}
					}
				}
			}

			return true;
		}

		/// <summary>
		/// Relies on ValidateForm having passed, so the amount parses and a lot is selected where
		/// needed. The entered amount is converted to stock units and signed: 2 in a unit with
		/// factor 12 becomes 24, and -24 if Decrease is chosen.
		/// </summary>
		private void SaveNewQuantity()
		{
			double adjustBy = double.Parse(CommonLibrary.SQLHelper.MakeSQLStatementSafeNoQuotes(txtNew.Text.Trim()));

			if (this.cboUnits.DataSource != null)
			{
				if (this.cboUnits.SelectedValue != null)
				{
					DataRowView drvUnit = this.cboUnits.SelectedItem as DataRowView;
					if (drvUnit != null && drvUnit["ConversionFactor"] != System.DBNull.Value)
					{
						adjustBy = adjustBy * Convert.ToDouble(drvUnit["ConversionFactor"]);
					}
				}
			}
	
            if (cboType.SelectedIndex == 1)
            {
                adjustBy = -1 * adjustBy;
            }            
			// The lot ID stays 0 and the received date stays the current time unless this is a
			// lot-controlled on-hand adjustment; in that case both come from the selected lot's
			// row.
			int iLotID = 0;
			DateTime dtLotReceivedDate = System.DateTime.Now;

			if ((m_IsLotControlled) && (m_eAdjustmentType == InventoryManager.QuantityAdjustType.OnHandQuantity))
			{		
				iLotID = Convert.ToInt32(cboLots.SelectedValue);
				DataRow[] foundRows = m_oPurchaseLotsForItem.Select("ID = " + iLotID.ToString() + " AND BranchID = " + oItemLocation.BranchID.ToString());

				if (foundRows.Length > 0)
				{
					dtLotReceivedDate = Convert.ToDateTime(foundRows[0]["DateTimeReceived"]);
				}
			}

            Int32? iNewSubLocationID = null;
            // SelectedIndex > 0 skips the blank entry. DisplaySubLocation was already cleared in
            // the constructor when only the blank entry existed.
            if (DisplaySubLocation && cboSubLocation.SelectedItem != null && cboSubLocation.SelectedIndex > 0)
            {
                iNewSubLocationID = ((SchedulerNET.SubLocation)cboSubLocation.SelectedItem).ID;
            }

            // The selected reason supplies the scrap flag, the name and the ID; the sub-location
            // wrapper carries null when none was picked.
            m_oDataAccess.AdjustInventory(
                adjustBy,
                        m_eAdjustmentType,
                oItemLocation,
                m_IsLotControlled,
                iLotID,
                ((InventoryManager.VarianceType)this.cmbReason.SelectedItem).AdjustScrap,
                dtLotReceivedDate,
                ((InventoryManager.VarianceType)this.cmbReason.SelectedItem).VarianceName,
                ((InventoryManager.VarianceType)this.cmbReason.SelectedItem).VarianceTypeID,
                new InventoryManager.UpdateSubLocationInfo(iNewSubLocationID));
        }
		#endregion

		/// <summary>
		/// The entry label follows the chosen type, e.g. "Decrease by:". Once Load selects index 0,
		/// this replaces the mode-specific text set in the constructor.
		/// </summary>
		private void cboType_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			this.lblNewQty.Text = this.cboType.Text + " by:";
		}

		/// <summary>
		/// Selecting Increase raises SelectedIndexChanged, so the label reads "Increase by:" and
		/// the type is set before the user can click Accept.
		/// </summary>
		private void FormAdjustItemLocation_Load(object sender, System.EventArgs e)
		{
			this.cboType.SelectedIndex = 0;
		}

		/// <summary>
		/// The multiple-adjustment dialog gets the same location, mode and icon, plus this item's
		/// lot depletion type keyed by item ID. On OK this form also closes with OK; on any other
		/// result it stays open. The child dialog is disposed after it closes in either case.
		/// </summary>
		private void btMulItemAdjust_Click(object sender, System.EventArgs e)
		{
			FormMultipleAdjustment fmultiadj = new FormMultipleAdjustment(
				this.m_oDataAccess, m_oclsAppObj, oItemLocation, this.m_eAdjustmentType, this.m_oIcon);
			fmultiadj.InventoryItemLotStockDepletionOverrides.Add(m_oInventoryItem.ItemID, 
				m_oInventoryItem.LotStockDepletionType);
			if (fmultiadj.ShowDialog(this) == System.Windows.Forms.DialogResult.OK)
			{
				this.DialogResult = System.Windows.Forms.DialogResult.OK;
				this.Close();
			}
			fmultiadj.Dispose();
		}

        /// <summary>
        /// Stacks the visible panels from the top in the order top, sub-location, lot, bottom, and
        /// sets the form height to their total plus the frame. With all panels shown the client
        /// height is 134 + 31 + 31 + 48 = 244; with only top and bottom it is 182.
        /// </summary>
        private void FormAdjustItemLocation_Shown(object sender, EventArgs e)
        {
            // Resize the form appropriately
            int dFrameHeight;
            int iYPos;

            // Outer height minus client height, i.e. the title bar and borders, kept so the client
            // area ends exactly at the last panel.
            dFrameHeight = Height - ClientRectangle.Height;
            iYPos = 0;

            pnlTop.Top = 0;
            iYPos += pnlTop.Height;

            if (DisplaySubLocation)
            {
                pnlSubLocation.Top = iYPos;
                iYPos += pnlSubLocation.Height;
            }

            if (DisplayLot)
            {
                pnlLot.Top = iYPos;
                iYPos += pnlLot.Height;
            }

            pnlBottom.Top = iYPos;
            iYPos += pnlBottom.Height;

            Height = iYPos + dFrameHeight;
            
		}

	}
}
