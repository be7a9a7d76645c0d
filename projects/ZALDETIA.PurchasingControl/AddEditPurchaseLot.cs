/*
 * A user control for adding or editing one purchase lot: the user picks an inventory item and
 * enters the ordered and received quantities. The host calls Initialize with the lot and the item
 * list. That fills the combo box with item codes and copies the lot's values into the inputs. User
 * edits raise DirtyInput, but only once the loading flag has been cleared by a key press, a key
 * down or a combo click. Save validates the inputs and writes them into a separate PurchaseLot;
 * when started from the Save button, it also raises SaveControl with both the original and
 * modified lots.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;

using ZALDETIA.InventoryManager;
using ZALDETIA.InventoryManager.CommonLibrary;
using ZALDETIA.Errorhandler;

namespace ZALDETIA.PurchasingControl
{
    public class AddEditPurchaseLot : System.Windows.Forms.UserControl
    {
        #region Event Handling

        //public events
        public event SavePurchaseLotHandler SaveControl;
        public event System.EventHandler CloseControl;
        public event System.EventHandler DirtyInput;

        #endregion Events
		
		#region Members
        
		
		//private vars
        private bool m_bIsEdit, m_bIsLoading, m_bIsDirtyInput;
        /// <summary>
        /// Combo box index i corresponds to m_alInventoryItems[i], because InitializeControls adds
        /// codes in list order; LoadInput and SaveInput depend on this.
        /// </summary>
        private ArrayList m_alInventoryItems;
        /// <summary>
        /// The caller's lot is only read here, while m_oPurchaseLot is created in Initialize and
        /// filled by SaveInput.
        /// </summary>
        private PurchaseLot m_oOrigPurchaseLot;
        private PurchaseLot m_oPurchaseLot;

        private System.Windows.Forms.Label label14;
        private System.Windows.Forms.Label label11;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.TextBox txtQtyRecieved;
        private System.Windows.Forms.Button btnClose;
        private System.Windows.Forms.Button btnSave;
        private System.Windows.Forms.TextBox txtQtyOrdered;
        private System.Windows.Forms.ComboBox cbxInventoryItem;

        private ErrorProvider errorProvider1;
        private System.ComponentModel.Container components = null;


        #endregion Members
		
		#region Constructor/Destructor
        
		public AddEditPurchaseLot()
        {
            InitializeComponent();
            m_bIsLoading = false;
            m_bIsDirtyInput = false;            
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #endregion Constructor/Destructor
		
		#region Properties
        public bool IsDirty
        {
            get { return m_bIsDirtyInput; }
            set { m_bIsDirtyInput = value; }
        }
        public ZALDETIA.InventoryManager.PurchaseLot OriginalPurchaseLot
        {
            get { return m_oOrigPurchaseLot; }           
        }
        public ZALDETIA.InventoryManager.PurchaseLot ModifiedPurchaseLot
        {
            get { return m_oPurchaseLot; }
        }
        public bool IsNewItem
        {
            get { return !m_bIsEdit; }
        }

        #endregion Properties
		
		#region Methods

        /// <summary>
        /// Returns without adding anything when no list was given. Codes are appended without
        /// clearing the combo, so each Initialize call adds them again.
        /// </summary>
        private void InitializeControls()
        {
            if (m_alInventoryItems == null)
                return;
            for (int i = 0; i < m_alInventoryItems.Count; ++i)
            {
                InventoryItemLimitedInfo oInventoryItem = (InventoryItemLimitedInfo)m_alInventoryItems[i];
                cbxInventoryItem.Items.Add(oInventoryItem.Code);
            }
        }
        
		/// <summary>
		/// Both lot and alInventoryItems must be non-null, since both are dereferenced in
		/// LoadInput.
		/// </summary>
		public void Initialize(bool editPurchaseLot, PurchaseLot lot, ArrayList alInventoryItems)
        {
            m_bIsEdit = editPurchaseLot;            
            m_alInventoryItems = alInventoryItems;
            m_oOrigPurchaseLot = lot;
            // Edits go into a new object so the original is left as passed in and both can be
            // handed to SaveControl; only LotID and PurchaseOrderID are copied now, the rest comes
            // from SaveInput.
            m_oPurchaseLot = new PurchaseLot();
            m_oPurchaseLot.LotID = m_oOrigPurchaseLot.LotID;
            m_oPurchaseLot.PurchaseOrderID = m_oOrigPurchaseLot.PurchaseOrderID;
            InitializeControls();
            // For a new lot the flag is off, so the SelectedIndex and Text assignments in
            // LoadInput already mark the control dirty and raise DirtyInput.
            if (!m_bIsEdit)
            {
                m_bIsLoading = false;
                LoadInput();

                return;
            }
            // In edit mode the flag keeps the programmatic changes in LoadInput from counting as
            // user edits.
            m_bIsLoading = true;
            LoadInput();
        }
        private void LoadInput()
        {
            // Selects the first item whose ItemID matches; if none matches, the selection stays
            // unchanged and ValidateInput will later demand a choice.
            for (int i = 0; i < m_alInventoryItems.Count; ++i)
            {
                InventoryItemLimitedInfo oInventoryItem = (InventoryItemLimitedInfo)m_alInventoryItems[i];
                if (m_oOrigPurchaseLot.ItemID == oInventoryItem.ItemID)
                {
                    cbxInventoryItem.SelectedIndex = i;
                    break;
                }
            }
            txtQtyOrdered.Text = m_oOrigPurchaseLot.QuantityOrdered.ToString();
            txtQtyRecieved.Text = m_oOrigPurchaseLot.QuantityReceived.ToString();
        }
        /// <summary>
        /// Returns false without touching m_oPurchaseLot when validation fails. Double.Parse
        /// accepts "12.5" as 12.5 but throws on "abc", and Save catches that.
        /// </summary>
        private bool SaveInput()
        {
            bool success = false;
            if (!ValidateInput())
                return success;
            
            int index = cbxInventoryItem.SelectedIndex;
            InventoryItemLimitedInfo oInventoryItem = (InventoryItemLimitedInfo)m_alInventoryItems[index];
            m_oPurchaseLot.ItemID = oInventoryItem.ItemID;
            m_oPurchaseLot.LotItemInfo = oInventoryItem;
            m_oPurchaseLot.QuantityOrdered = Double.Parse(txtQtyOrdered.Text);
            m_oPurchaseLot.QuantityReceived = Double.Parse(txtQtyRecieved.Text);
            success = true;
            return success;
        }
        /// <summary>
        /// Checks every field rather than stopping at the first, so all error marks appear at once;
        /// an empty message clears an earlier mark. Quantities are only checked for being non-blank
        /// here.
        /// </summary>
        private bool ValidateInput()
        {
            bool valid = true;
            if (cbxInventoryItem.SelectedIndex == -1)
            {
                valid = false;
                errorProvider1.SetError(cbxInventoryItem, "Inventory Item is a required field");
            }
            else { errorProvider1.SetError(cbxInventoryItem, "");}

            if (txtQtyOrdered.Text.Trim().Length == 0)
            {
                valid = false;
                errorProvider1.SetError(txtQtyOrdered, "Quantity Ordered is a required field");
            }
            else { errorProvider1.SetError(txtQtyOrdered, ""); }

            if (txtQtyRecieved.Text.Trim().Length == 0)
            {
                valid = false;
                errorProvider1.SetError(txtQtyRecieved, "Quantity Recieved is a required field");
            }
            else { errorProvider1.SetError(txtQtyRecieved, ""); }

            return valid;
        }
        #endregion Methods

		#region Event Handling
        /// <summary>
        /// Lets the host save without raising SaveControl and then read the result through
        /// ModifiedPurchaseLot.
        /// </summary>
        public void Save()
        {
            Save(false);
        }
        public void Save(bool sendEvent)
        {
            try
            {
                if (SaveInput())
                {
                    // A successful save leaves IsDirty true; only the setter resets it.
                    m_bIsDirtyInput = true;
                    if (SaveControl != null)
                    {
                        if (sendEvent)
                            SaveControl(this, m_oOrigPurchaseLot, m_oPurchaseLot);
                    }
                }
            }
            catch (Exception oError)
            {
                // Any exception, including a parse failure, is shown in a dialog and the save
                // stops. ItemID and LotItemInfo may already have been written by then.
                ErrorHandler oHandler = new ErrorHandler(oError);
                oHandler.ShowDialog(this);
                return;
            }
        }
        #endregion Event Handling

		#region Component Designer generated code
        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.label14 = new System.Windows.Forms.Label();
            this.txtQtyRecieved = new System.Windows.Forms.TextBox();
            this.label11 = new System.Windows.Forms.Label();
            this.txtQtyOrdered = new System.Windows.Forms.TextBox();
            this.label1 = new System.Windows.Forms.Label();
            this.btnClose = new System.Windows.Forms.Button();
            this.btnSave = new System.Windows.Forms.Button();
            this.cbxInventoryItem = new System.Windows.Forms.ComboBox();
            this.errorProvider1 = new System.Windows.Forms.ErrorProvider();
            this.SuspendLayout();
            // 
            // label14
            // 
            this.label14.Location = new System.Drawing.Point(16, 64);
            this.label14.Name = "label14";
            this.label14.Size = new System.Drawing.Size(104, 16);
            this.label14.TabIndex = 41;
            this.label14.Text = "Quantity Received";
            // 
            // txtQtyRecieved
            // 
            this.txtQtyRecieved.Location = new System.Drawing.Point(128, 64);
            this.txtQtyRecieved.Name = "txtQtyRecieved";
            this.txtQtyRecieved.Size = new System.Drawing.Size(120, 20);
            this.txtQtyRecieved.TabIndex = 39;
            this.txtQtyRecieved.Text = "";
            this.txtQtyRecieved.KeyDown += new System.Windows.Forms.KeyEventHandler(this.OnTextBoxKeyDown);
            this.txtQtyRecieved.LostFocus += new System.EventHandler(this.OnTextBoxLostFocus);
            this.txtQtyRecieved.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.OnTextBoxKeyPress);
            this.txtQtyRecieved.TextChanged += new System.EventHandler(this.OnTextChanged);
            // 
            // label11
            // 
            this.label11.Location = new System.Drawing.Point(16, 40);
            this.label11.Name = "label11";
            this.label11.Size = new System.Drawing.Size(104, 16);
            this.label11.TabIndex = 40;
            this.label11.Text = "Quantity Ordered";
            // 
            // txtQtyOrdered
            // 
            this.txtQtyOrdered.Location = new System.Drawing.Point(128, 40);
            this.txtQtyOrdered.Name = "txtQtyOrdered";
            this.txtQtyOrdered.Size = new System.Drawing.Size(120, 20);
            this.txtQtyOrdered.TabIndex = 38;
            this.txtQtyOrdered.Text = "";
            this.txtQtyOrdered.KeyDown += new System.Windows.Forms.KeyEventHandler(this.OnTextBoxKeyDown);
            this.txtQtyOrdered.LostFocus += new System.EventHandler(this.OnTextBoxLostFocus);
            this.txtQtyOrdered.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.OnTextBoxKeyPress);
            this.txtQtyOrdered.TextChanged += new System.EventHandler(this.OnTextChanged);
            // 
            // label1
            // 
            this.label1.Location = new System.Drawing.Point(16, 16);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(104, 16);
            this.label1.TabIndex = 43;
            this.label1.Text = "Inventory Item";
            // 
            // btnClose
            // 
            this.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnClose.Location = new System.Drawing.Point(136, 120);
            this.btnClose.Name = "btnClose";
            this.btnClose.TabIndex = 45;
            this.btnClose.Text = "Close";
            this.btnClose.Click += new System.EventHandler(this.btnClose_Click);
            // 
            // btnSave
            // 
            this.btnSave.Location = new System.Drawing.Point(48, 120);
            this.btnSave.Name = "btnSave";
            this.btnSave.TabIndex = 44;
            this.btnSave.Text = "Save";
            this.btnSave.Click += new System.EventHandler(this.btnSave_Click);
            // 
            // cbxInventoryItem
            // 
            this.cbxInventoryItem.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxInventoryItem.Location = new System.Drawing.Point(128, 16);
            this.cbxInventoryItem.Name = "cbxInventoryItem";
            this.cbxInventoryItem.Size = new System.Drawing.Size(121, 21);
            this.cbxInventoryItem.TabIndex = 46;
            this.cbxInventoryItem.Click += new System.EventHandler(this.cbxInventoryItem_Click);
            this.cbxInventoryItem.SelectedIndexChanged += new System.EventHandler(this.cbxInventoryItem_SelectedIndexChanged);
            // 
            // errorProvider1
            // 
            this.errorProvider1.DataMember = null;
            // 
            // AddEditPurchaseLot
            // 
            this.Controls.AddRange(new System.Windows.Forms.Control[] {this.cbxInventoryItem,
                                                                          this.btnClose,
                                                                          this.btnSave,
                                                                          this.label1,
                                                                          this.label14,
                                                                          this.txtQtyRecieved,
                                                                          this.label11,
                                                                          this.txtQtyOrdered});
            this.Name = "AddEditPurchaseLot";
            this.Size = new System.Drawing.Size(296, 264);
            this.ResumeLayout(false);

        }
        #endregion
        
        private void btnSave_Click(object sender, System.EventArgs e)
        {
            Save(true);
        }        
        private void btnClose_Click(object sender, System.EventArgs e)
        {
            if (CloseControl != null)
                CloseControl(this, new System.EventArgs());
        }
        
        private void OnTextChanged(object sender, System.EventArgs e)
        {
            // Changes made while loading are ignored; after that, every change marks the control
            // dirty and notifies the host.
            if (m_bIsLoading)
                return;

            m_bIsDirtyInput = true;
            if (DirtyInput != null)
                DirtyInput(this, new System.EventArgs());
        }
        private void OnTextBoxKeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
        {
            // Any key activity ends the loading phase, so later TextChanged events count as edits.
            m_bIsLoading = false;
        }
        private void OnTextBoxKeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
        {
            m_bIsLoading = false;
        }
        private void OnTextBoxLostFocus(object sender, System.EventArgs e)
        {

            // Both quantity boxes run this when they lose focus, and the box is passed to
            // MathLib.ParseFloat by reference.
            TextBox oTextBox = (TextBox)sender;
            MathLib.ParseFloat(ref oTextBox);

        }

        private void cbxInventoryItem_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            // Follows the same rule as OnTextChanged, so a selection set by LoadInput in edit mode
            // does not mark the control dirty.
            if (m_bIsLoading)
                return;
            m_bIsDirtyInput = true;
            if (DirtyInput != null)
                DirtyInput(this, new System.EventArgs());
        }

        private void cbxInventoryItem_Click(object sender, System.EventArgs e)
        {
            // A click ends the loading phase, so any selection made after it counts as an edit.
            m_bIsLoading = false;
        }            
	}
}
