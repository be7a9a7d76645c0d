/*
 * Runs a modal dialog where the user picks a group, activates an item row, enters a quantity and
 * edits the vendor's part number, description and cost. The result is written into a PurchaseLot
 * and a VendorPart, which the caller reads back through Lot and Part. Initialize must run after
 * construction to fill the group combo. Choosing a group rebuilds the list view, and activating a
 * row loads its details and the vendor part for that item. On OK, a dirty flag and the last
 * activated item decide whether the vendor part is updated.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;

using TormeVex;
using ZALDETIA.InventoryManager;

namespace ZALDETIA.PurchasingControl
{
	public class NewPurchaseItem : System.Windows.Forms.Form
	{
		#region File Constants
		/// <summary>
		/// F1 on the form opens this topic inside this compiled help file, through hpHelpProvider.
		/// </summary>
		private const string HELP_FILE_NAME			= "CalnoVio.chm";
		private const string HELP_FILE_TOPIC		= "CalnoVio/Intro_to_CalnoVio/Introduction_to_CalnoVio.htm";
		#endregion

		#region Private Data Members
		private System.Windows.Forms.HelpProvider hpHelpProvider;

		/// <summary>
		/// Stored by Initialize: on OK the order id is copied into the lot and the vendor id into
		/// the vendor part.
		/// </summary>
		private string						m_gVendorID;
		private string						m_gPurchaseOrderID;
	
		private bool						m_bActivated;
		/// <summary>
		/// Set by TextChanged on any of the three vendor boxes and cleared at the end of each
		/// activation; btnOK_Click reads it to decide whether to write the vendor fields.
		/// </summary>
		private bool						m_bVendorPartDirty;

		private PurchaseLot					m_oLot;
		private VendorPart					m_oVendorPart;
		/// <summary>
		/// Item last loaded by activation; OK writes vendor fields only when the selected row's Tag
		/// is this object.
		/// </summary>
		private InventoryItemLimitedInfo	m_oActivatedItem;
		private VendorPartList				m_alVendorParts;
		/// <summary>
		/// Groups in the same order as the combo entries, so a combo index indexes this list.
		/// </summary>
		private ArrayList					m_alItemMasterGroups;
		#endregion

		#region Windows.Forms designers
		private System.Windows.Forms.GroupBox gbxItems;
		private System.Windows.Forms.ComboBox cbxGroup;
		private System.Windows.Forms.ListView lvItems;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.GroupBox gbxSummary;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.Button btnCancel;
		private System.Windows.Forms.Label label3;
		private System.Windows.Forms.TextBox txtProductCode;
		private System.Windows.Forms.Label label4;
		private System.Windows.Forms.Label label5;
		private System.Windows.Forms.Label label6;
		private System.Windows.Forms.TextBox txtCategory;
		private System.Windows.Forms.TextBox txtDescription;
		private System.Windows.Forms.TextBox txtType;
		private System.Windows.Forms.TextBox txtQuantity;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.ColumnHeader colCode;
		private System.Windows.Forms.ColumnHeader colCategory;
		private System.Windows.Forms.ColumnHeader colDescription;
		private System.Windows.Forms.ColumnHeader colType;
		private System.Windows.Forms.ErrorProvider errorProvider1;
		private System.Windows.Forms.GroupBox gbxVendorPart;
		private System.Windows.Forms.Label label7;
		private System.Windows.Forms.Label label8;
		private System.Windows.Forms.Label label9;
		private System.Windows.Forms.TextBox txtVendorCost;
		private System.Windows.Forms.TextBox txtVendorPartNumber;
		private System.Windows.Forms.TextBox txtVendorDescription;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;
		#endregion

		#region Constructor
		/// <summary>
		///  Class NewPurchaseItem Constructor
		/// </summary>
		public NewPurchaseItem()
		{
			InitializeComponent();

			hpHelpProvider				= new HelpProvider();
			this.HelpButton				= true;
			hpHelpProvider.HelpNamespace= HELP_FILE_NAME;
			hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
			hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
			hpHelpProvider.SetShowHelp(this, true);

			m_bActivated			= false;
			m_bVendorPartDirty		= false;
			m_oVendorPart			= null;

			// Lot starts as a new lot, so Lot is never null unless a caller assigns null.
			m_oLot					= new PurchaseLot();	
		}
		#endregion

		#region Clean up any resources being used.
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
		#endregion

		#region Public Methods
		/// <summary>
		/// Must be called before the dialog is shown. vendorParts must not be null, because
		/// FindVendorPart iterates it. A null group list leaves the combo empty.
		/// </summary>
		public void Initialize(ArrayList alItemMasterGroups, String purchaseOrderID, String vendorID, VendorPartList vendorParts)
		{
			// The lists are kept by reference, so later changes the caller makes to them are seen
			// here.
			m_gVendorID				= vendorID;
			m_gPurchaseOrderID		= purchaseOrderID;
			m_alVendorParts			= vendorParts;
			m_alItemMasterGroups	= alItemMasterGroups;

			// Runs last so it can read the fields just stored.
			InitializeControls();
		}
		#endregion

		#region Public Properties
		/// <summary>
		/// Setting a lot before Initialize pre-fills the quantity box. OK then writes into that
		/// same object, so a lot passed in is changed in place.
		/// </summary>
		public PurchaseLot Lot
		{
			get{ return m_oLot; }

			set{ m_oLot = value; }
		}

		/// <summary>
		/// After an activation this holds the found or newly made part, replacing any value the
		/// caller set.
		/// </summary>
		public VendorPart Part
		{
			get{ return m_oVendorPart; }

			set{ m_oVendorPart = value;}
		}
		#endregion
		
		#region Private Methods
		/// <summary>
		/// Adds group names in list order so combo index i maps to group i, then shows the lot's
		/// quantity. With a null list it returns first, so the quantity box stays empty.
		/// </summary>
		private void InitializeControls()
		{
			if(m_alItemMasterGroups == null){ return; }

			for(int nIndex=0; nIndex<m_alItemMasterGroups.Count; nIndex++) 
			{
				InventoryItemGroupLimitedInfo oIIGLI = (InventoryItemGroupLimitedInfo)m_alItemMasterGroups[nIndex];

				cbxGroup.Items.Add(oIIGLI.Name);
			}

			txtQuantity.Text							= m_oLot.QuantityOrdered.ToString();		
		}
		#endregion
		
		#region Private Methods
		/// <summary>
		/// Rebuilds the rows from scratch, one per item in the group. Each row holds code,
		/// category, description and item type, matching the four column headers.
		/// </summary>
		private void PopulateListView(InventoryItemGroupLimitedInfo oIIGLI)
		{	
			lvItems.Items.Clear();

			for(int nIndex=0; nIndex<oIIGLI.Count; nIndex++) 
			{
				InventoryItemLimitedInfo oIILI = oIIGLI[nIndex];

				ListViewItem lvi	= new ListViewItem();

				// The Tag holds the item info that activation and OK read back.
				lvi.Tag				= oIILI;
				lvi.Text			= oIILI.Code;
				lvi.SubItems.Add(oIILI.Category);
				lvi.SubItems.Add(oIILI.Description);
				lvi.SubItems.Add(oIILI.ItemType.ToString());

				lvItems.Items.Add(lvi);
			}
		}

		/// <summary>
		/// Requires quantity and cost above zero and a non-blank part number, and returns false if
		/// any check fails. Quantity and cost use ErrorProvider icons, cleared when valid; the part
		/// number uses a message box. Example: quantity 0, cost 5 and a blank part number give an
		/// icon on quantity, no message box, and false.
		/// </summary>
		private bool ValidateInput(ref TextBox txtBoxQty, ref TextBox txtBoxCost) 
		{
			bool bOK	= true;
		
			double dData = InventoryManager.CommonLibrary.MathLib.ParseFloat(ref txtBoxQty);

			if(dData <= 0.0) 
			{
				errorProvider1.SetError(txtBoxQty, "Input has to be greater than 0");
				bOK = false;
			}
			else 
			{
				errorProvider1.SetError(txtBoxQty, null);
			}

			if(txtVendorPartNumber.Text.Trim().Length == 0) 
			{
				// Only the first failing check shows a message box. The cost check below still
				// runs, so every error icon is refreshed on each attempt.
				if(bOK) 
				{
					MessageBox.Show("Please enter the VendorPart number.", "Required Field");

					bOK	= false;
				}
			}

			dData = InventoryManager.CommonLibrary.MathLib.ParseFloat(ref txtBoxCost);

			if(dData <= 0.0) 
			{
				errorProvider1.SetError(txtBoxCost, "Input has to be greater than 0");
				bOK = false;
			}
			else 
			{
				errorProvider1.SetError(txtBoxCost, null);
			}

			return bOK;
		}

		/// <summary>
		/// Returns the first part whose ItemID matches, or null if there is none. Later duplicates
		/// are ignored.
		/// </summary>
		private VendorPart FindVendorPart(string itemID)
		{
			VendorPart oPartMatch	= null;

			for(int i=0; i<m_alVendorParts.Count; i++) 
			{
				VendorPart oPart = (VendorPart)m_alVendorParts[i];

				if(oPart.ItemID == itemID) 
				{
					oPartMatch = oPart;
					break;
				}
			}
			
			return oPartMatch;
		}
		#endregion

		#region Windows Form Designed Code
		private void InitializeComponent()
		{
			this.gbxItems = new System.Windows.Forms.GroupBox();
			this.cbxGroup = new System.Windows.Forms.ComboBox();
			this.lvItems = new System.Windows.Forms.ListView();
			this.colCode = new System.Windows.Forms.ColumnHeader();
			this.colCategory = new System.Windows.Forms.ColumnHeader();
			this.colDescription = new System.Windows.Forms.ColumnHeader();
			this.colType = new System.Windows.Forms.ColumnHeader();
			this.label2 = new System.Windows.Forms.Label();
			this.gbxSummary = new System.Windows.Forms.GroupBox();
			this.txtQuantity = new System.Windows.Forms.TextBox();
			this.label1 = new System.Windows.Forms.Label();
			this.txtType = new System.Windows.Forms.TextBox();
			this.label6 = new System.Windows.Forms.Label();
			this.txtDescription = new System.Windows.Forms.TextBox();
			this.label5 = new System.Windows.Forms.Label();
			this.txtCategory = new System.Windows.Forms.TextBox();
			this.label4 = new System.Windows.Forms.Label();
			this.txtProductCode = new System.Windows.Forms.TextBox();
			this.label3 = new System.Windows.Forms.Label();
			this.btnOK = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.errorProvider1 = new System.Windows.Forms.ErrorProvider();
			this.gbxVendorPart = new System.Windows.Forms.GroupBox();
			this.label8 = new System.Windows.Forms.Label();
			this.txtVendorPartNumber = new System.Windows.Forms.TextBox();
			this.label7 = new System.Windows.Forms.Label();
			this.txtVendorCost = new System.Windows.Forms.TextBox();
			this.txtVendorDescription = new System.Windows.Forms.TextBox();
			this.label9 = new System.Windows.Forms.Label();
			this.gbxItems.SuspendLayout();
			this.gbxSummary.SuspendLayout();
			this.gbxVendorPart.SuspendLayout();
			this.SuspendLayout();
			// 
			// gbxItems
			// 
			this.gbxItems.Controls.Add(this.cbxGroup);
			this.gbxItems.Controls.Add(this.lvItems);
			this.gbxItems.Controls.Add(this.label2);
			this.gbxItems.Location = new System.Drawing.Point(16, 8);
			this.gbxItems.Name = "gbxItems";
			this.gbxItems.Size = new System.Drawing.Size(504, 264);
			this.gbxItems.TabIndex = 48;
			this.gbxItems.TabStop = false;
			this.gbxItems.Text = "Items";
			// 
			// cbxGroup
			// 
			this.cbxGroup.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cbxGroup.Location = new System.Drawing.Point(88, 24);
			this.cbxGroup.Name = "cbxGroup";
			this.cbxGroup.Size = new System.Drawing.Size(136, 21);
			this.cbxGroup.TabIndex = 1;
			this.cbxGroup.SelectedIndexChanged += new System.EventHandler(this.cbxGroup_SelectedIndexChanged);
			// 
			// lvItems
			// 
			this.lvItems.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
																					  this.colCode,
																					  this.colCategory,
																					  this.colDescription,
																					  this.colType});
			this.lvItems.FullRowSelect = true;
			this.lvItems.Location = new System.Drawing.Point(16, 56);
			this.lvItems.MultiSelect = false;
			this.lvItems.Name = "lvItems";
			this.lvItems.Size = new System.Drawing.Size(472, 192);
			this.lvItems.TabIndex = 2;
			this.lvItems.View = System.Windows.Forms.View.Details;
			this.lvItems.ItemActivate += new System.EventHandler(this.lvItems_ItemActivate);
			// 
			// colCode
			// 
			this.colCode.Text = "Code";
			this.colCode.Width = 100;
			// 
			// colCategory
			// 
			this.colCategory.Text = "Category";
			this.colCategory.Width = 100;
			// 
			// colDescription
			// 
			this.colDescription.Text = "Description";
			this.colDescription.Width = 100;
			// 
			// colType
			// 
			this.colType.Text = "Type";
			this.colType.Width = 100;
			// 
			// label2
			// 
			this.label2.Location = new System.Drawing.Point(16, 24);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(64, 16);
			this.label2.TabIndex = 46;
			this.label2.Text = "Group";
			// 
			// gbxSummary
			// 
			this.gbxSummary.Controls.Add(this.txtQuantity);
			this.gbxSummary.Controls.Add(this.label1);
			this.gbxSummary.Controls.Add(this.txtType);
			this.gbxSummary.Controls.Add(this.label6);
			this.gbxSummary.Controls.Add(this.txtDescription);
			this.gbxSummary.Controls.Add(this.label5);
			this.gbxSummary.Controls.Add(this.txtCategory);
			this.gbxSummary.Controls.Add(this.label4);
			this.gbxSummary.Controls.Add(this.txtProductCode);
			this.gbxSummary.Controls.Add(this.label3);
			this.gbxSummary.Location = new System.Drawing.Point(16, 280);
			this.gbxSummary.Name = "gbxSummary";
			this.gbxSummary.Size = new System.Drawing.Size(504, 168);
			this.gbxSummary.TabIndex = 49;
			this.gbxSummary.TabStop = false;
			this.gbxSummary.Text = "Item Details";
			// 
			// txtQuantity
			// 
			this.txtQuantity.Location = new System.Drawing.Point(352, 136);
			this.txtQuantity.Name = "txtQuantity";
			this.txtQuantity.Size = new System.Drawing.Size(136, 20);
			this.txtQuantity.TabIndex = 7;
			this.txtQuantity.Text = "";
			this.txtQuantity.LostFocus += new System.EventHandler(this.OnTextBoxLostFocus);
			// 
			// label1
			// 
			this.label1.Location = new System.Drawing.Point(256, 136);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(80, 16);
			this.label1.TabIndex = 58;
			this.label1.Text = "Quantity";
			// 
			// txtType
			// 
			this.txtType.Location = new System.Drawing.Point(112, 136);
			this.txtType.Name = "txtType";
			this.txtType.ReadOnly = true;
			this.txtType.Size = new System.Drawing.Size(136, 20);
			this.txtType.TabIndex = 6;
			this.txtType.Text = "";
			// 
			// label6
			// 
			this.label6.Location = new System.Drawing.Point(16, 136);
			this.label6.Name = "label6";
			this.label6.Size = new System.Drawing.Size(80, 16);
			this.label6.TabIndex = 56;
			this.label6.Text = "Type";
			// 
			// txtDescription
			// 
			this.txtDescription.Location = new System.Drawing.Point(112, 72);
			this.txtDescription.Multiline = true;
			this.txtDescription.Name = "txtDescription";
			this.txtDescription.ReadOnly = true;
			this.txtDescription.Size = new System.Drawing.Size(376, 56);
			this.txtDescription.TabIndex = 5;
			this.txtDescription.Text = "";
			// 
			// label5
			// 
			this.label5.Location = new System.Drawing.Point(16, 72);
			this.label5.Name = "label5";
			this.label5.Size = new System.Drawing.Size(80, 16);
			this.label5.TabIndex = 54;
			this.label5.Text = "Description";
			// 
			// txtCategory
			// 
			this.txtCategory.Location = new System.Drawing.Point(112, 48);
			this.txtCategory.Name = "txtCategory";
			this.txtCategory.ReadOnly = true;
			this.txtCategory.Size = new System.Drawing.Size(376, 20);
			this.txtCategory.TabIndex = 4;
			this.txtCategory.Text = "";
			// 
			// label4
			// 
			this.label4.Location = new System.Drawing.Point(16, 48);
			this.label4.Name = "label4";
			this.label4.Size = new System.Drawing.Size(80, 16);
			this.label4.TabIndex = 52;
			this.label4.Text = "Category";
			// 
			// txtProductCode
			// 
			this.txtProductCode.Location = new System.Drawing.Point(112, 24);
			this.txtProductCode.Name = "txtProductCode";
			this.txtProductCode.ReadOnly = true;
			this.txtProductCode.Size = new System.Drawing.Size(376, 20);
			this.txtProductCode.TabIndex = 3;
			this.txtProductCode.Text = "";
			// 
			// label3
			// 
			this.label3.Location = new System.Drawing.Point(16, 24);
			this.label3.Name = "label3";
			this.label3.Size = new System.Drawing.Size(80, 16);
			this.label3.TabIndex = 50;
			this.label3.Text = "Product Code";
			// 
			// btnOK
			// 
			this.btnOK.Location = new System.Drawing.Point(352, 560);
			this.btnOK.Name = "btnOK";
			this.btnOK.TabIndex = 12;
			this.btnOK.Text = "OK";
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(440, 560);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.TabIndex = 13;
			this.btnCancel.Text = "Cancel";
			this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
			// 
			// errorProvider1
			// 
			this.errorProvider1.DataMember = null;
			// 
			// gbxVendorPart
			// 
			this.gbxVendorPart.Controls.Add(this.label8);
			this.gbxVendorPart.Controls.Add(this.txtVendorPartNumber);
			this.gbxVendorPart.Controls.Add(this.label7);
			this.gbxVendorPart.Controls.Add(this.txtVendorCost);
			this.gbxVendorPart.Controls.Add(this.txtVendorDescription);
			this.gbxVendorPart.Controls.Add(this.label9);
			this.gbxVendorPart.Location = new System.Drawing.Point(16, 456);
			this.gbxVendorPart.Name = "gbxVendorPart";
			this.gbxVendorPart.Size = new System.Drawing.Size(504, 96);
			this.gbxVendorPart.TabIndex = 52;
			this.gbxVendorPart.TabStop = false;
			this.gbxVendorPart.Text = "Vendor Part";
			// 
			// label8
			// 
			this.label8.Location = new System.Drawing.Point(16, 24);
			this.label8.Name = "label8";
			this.label8.Size = new System.Drawing.Size(80, 16);
			this.label8.TabIndex = 62;
			this.label8.Text = "Part Number";
			// 
			// txtVendorPartNumber
			// 
			this.txtVendorPartNumber.Location = new System.Drawing.Point(112, 16);
			this.txtVendorPartNumber.Name = "txtVendorPartNumber";
			this.txtVendorPartNumber.ReadOnly = true;
			this.txtVendorPartNumber.Size = new System.Drawing.Size(136, 20);
			this.txtVendorPartNumber.TabIndex = 8;
			this.txtVendorPartNumber.Text = "";
			this.txtVendorPartNumber.TextChanged += new System.EventHandler(this.txtVendorPart_TextChanged);
			// 
			// label7
			// 
			this.label7.Location = new System.Drawing.Point(256, 16);
			this.label7.Name = "label7";
			this.label7.Size = new System.Drawing.Size(80, 16);
			this.label7.TabIndex = 64;
			this.label7.Text = "Cost";
			// 
			// txtVendorCost
			// 
			this.txtVendorCost.Location = new System.Drawing.Point(352, 16);
			this.txtVendorCost.Name = "txtVendorCost";
			this.txtVendorCost.ReadOnly = true;
			this.txtVendorCost.Size = new System.Drawing.Size(136, 20);
			this.txtVendorCost.TabIndex = 9;
			this.txtVendorCost.Text = "";
			this.txtVendorCost.TextChanged += new System.EventHandler(this.txtVendorPart_TextChanged);
			// 
			// txtVendorDescription
			// 
			this.txtVendorDescription.Location = new System.Drawing.Point(112, 48);
			this.txtVendorDescription.Multiline = true;
			this.txtVendorDescription.Name = "txtVendorDescription";
			this.txtVendorDescription.ReadOnly = true;
			this.txtVendorDescription.Size = new System.Drawing.Size(376, 40);
			this.txtVendorDescription.TabIndex = 10;
			this.txtVendorDescription.Text = "";
			this.txtVendorDescription.TextChanged += new System.EventHandler(this.txtVendorPart_TextChanged);
			// 
			// label9
			// 
			this.label9.Location = new System.Drawing.Point(16, 48);
			this.label9.Name = "label9";
			this.label9.Size = new System.Drawing.Size(80, 16);
			this.label9.TabIndex = 60;
			this.label9.Text = "Description";
			// 
			// NewPurchaseItem
			// 
			this.AcceptButton = this.btnOK;
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(536, 589);
			this.ControlBox = false;
			this.Controls.Add(this.gbxVendorPart);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.gbxSummary);
			this.Controls.Add(this.gbxItems);
			this.Name = "NewPurchaseItem";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "New Purchase Item";
			this.gbxItems.ResumeLayout(false);
			this.gbxSummary.ResumeLayout(false);
			this.gbxVendorPart.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		#region Event Methods
		/// <summary>
		/// OK button hit
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void btnOK_Click(object sender, System.EventArgs e)
		{
			// With no item selected, OK does nothing and the dialog stays open.
			if(lvItems.SelectedItems.Count <= 0) { return; }

			// Validation comes before the row is read, so failing input leaves the lot untouched
			// and the dialog open.
			if(ValidateInput(ref this.txtQuantity, ref this.txtVendorCost)) 
			{
				ListViewItem lvi = lvItems.SelectedItems[0];

				if(lvi != null) 
				{
					// Tag was set to the item info by PopulateListView.
					InventoryItemLimitedInfo oIILI		= (InventoryItemLimitedInfo)lvi.Tag;

					// The lot takes the item, its id and the order id given to Initialize.
					m_oLot.LotItemInfo					= oIILI;
					m_oLot.ItemID						= oIILI.ItemID;
					m_oLot.PurchaseOrderID				= m_gPurchaseOrderID;
					// ValidateInput has already required a quantity above zero.
					m_oLot.QuantityOrdered				= Double.Parse(this.txtQuantity.Text);
			
					// The vendor text boxes stay read-only until an item is activated, so this
					// flag can only be true after m_oVendorPart has been assigned there.
					if(m_bVendorPartDirty && m_oActivatedItem == oIILI) 
					{
						// A found part is an object from the caller's VendorPartList, so these
						// writes change that list's entry too. If another row was activated or
						// nothing was edited, Part keeps what the last activation loaded.
						m_oVendorPart.VendorID			= m_gVendorID;
						m_oVendorPart.ItemID			= oIILI.ItemID;
						m_oVendorPart.VendorPartNumber	= this.txtVendorPartNumber.Text;
						m_oVendorPart.VendorPartDescription = this.txtVendorDescription.Text;
						m_oVendorPart.Cost				= Double.Parse(this.txtVendorCost.Text);
					}

					// The dialog returns Yes, not OK, on success, so callers must test for Yes.
					DialogResult						= DialogResult.Yes;	
				}
				else 
				{
					DialogResult						= DialogResult.Cancel;				
				}
			}
		}

		/// <summary>
		/// Cancel button hit
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void btnCancel_Click(object sender, System.EventArgs e)
		{
			// The button's DialogResult is already Cancel from the designer; this sets the same
			// value.
			DialogResult							= DialogResult.Cancel;
		}

		private void cbxGroup_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			int nIndex								= cbxGroup.SelectedIndex;

			// Combo entries were added in the same order as m_alItemMasterGroups, so the selected
			// index also indexes that list. Sorting the combo would break this.
			InventoryItemGroupLimitedInfo oIIGLI	= (InventoryItemGroupLimitedInfo)m_alItemMasterGroups[nIndex];

			// The detail and vendor boxes keep the last activated item until another row is
			// activated.
			PopulateListView(oIIGLI);
		}

		private void lvItems_ItemActivate(object sender, System.EventArgs e)
		{
			// Only lvItems is wired to this handler.
			ListView lvi = (ListView)sender;
			
			// MultiSelect is false, so the activated row is the single selected one.
			ListViewItem lviItem		= lvi.SelectedItems[0];

			if(lviItem != null) 
			{
				m_bActivated			= true;

				InventoryItemLimitedInfo oIILI	= (InventoryItemLimitedInfo)lviItem.Tag;
				
				txtProductCode.Text				= oIILI.Code;
				txtCategory.Text				= oIILI.Category;
				txtDescription.Text				= oIILI.Description;
				txtType.Text					= oIILI.ItemType.ToString();

				// Activating an item resets the quantity field to the lot's stored quantity,
				// dropping any unsaved edit.
				txtQuantity.Text				= m_oLot.QuantityOrdered.ToString();

				m_oActivatedItem				= oIILI;
				// A null result means the vendor has no stored part for this item.
				m_oVendorPart					= this.FindVendorPart(oIILI.ItemID);

				if(m_oVendorPart == null) 
				{
					// Both branches unlock the three vendor boxes, so stored and new parts can
					// both be edited.
					txtVendorCost.ReadOnly			= false;
					txtVendorDescription.ReadOnly	= false;
					txtVendorPartNumber.ReadOnly	= false;

					// An item with no stored vendor part gets a new, empty one. Part returns it
					// whether or not its fields were filled in.
					m_oVendorPart					= new VendorPart();
				}
				else 
				{
					txtVendorCost.ReadOnly			= false;
					txtVendorDescription.ReadOnly	= false;
					txtVendorPartNumber.ReadOnly	= false;
				}

				// Shows whatever cost and texts the found or new part holds.
				txtVendorCost.Text				= m_oVendorPart.Cost.ToString();
				txtVendorDescription.Text		= m_oVendorPart.VendorPartDescription;
				txtVendorPartNumber.Text		= m_oVendorPart.VendorPartNumber;

				// Setting the three vendor text boxes above fires TextChanged, which sets the
				// dirty flag, so it is cleared last. Only edits made after activation count as
				// changes.
				m_bVendorPartDirty				= false;
			}
		}

		/// <summary>
		/// The activation flag is cleared when the quantity box loses focus.
		/// </summary>
		private void OnTextBoxLostFocus(object sender, System.EventArgs e)
		{
			if(m_bActivated)
			{
				TextBox txtBox			= (TextBox)sender;
			
				m_bActivated			= false;
			}
		}

		private void txtVendorPart_TextChanged(object sender, System.EventArgs e)
		{
			// Fires for edits by code as well as by the user, which is why activation clears the
			// flag after filling the boxes.
			m_bVendorPartDirty			= true;
		}
		#endregion
	}
}
