/*
 * Holds the state and designer-built widgets of a Windows Forms control for editing one purchase
 * order: vendor and branch choices, shipping method, FOB, currency, a parts grid with totals, and
 * buttons for saving, printing or faxing, sending electronically, receiving and variance. Callers
 * supply much of the state through properties, several of them write-only, after construction and
 * before use. The constructor seeds the lock ID and the purchase order file, assembly and class
 * strings, then calls InitializeComponent to create the child controls. The SchedulerConfig setter
 * relabels a child control, so it works only once those controls exist. Dispose drops references
 * and releases the designer components.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using Microsoft.Win32;
using ZALDETIA.ApplicationObject;
using TormeVex.Scheduling;
using TormeVex;
using ZALDETIA.InventoryManager;

namespace ZALDETIA.SchedulerNET
{
    public partial class PurchaseOrderControl : System.Windows.Forms.UserControl
    {
        /// <summary>
        /// Stays null until InitializeLayer runs, and Dispose sets it back to null, so any code
        /// reading it outside that window must allow for null.
        /// </summary>
        private ArrayList m_ExcludedLayers;
        public bool m_bInternalRequisition;

        private PurchaseOrder m_oPurchaseOrder;
        private BaseDataAccess m_oDA;
        private String sAppPath;
        private TempDataAccess tda;
        private double m_fTotalPartCost;
        
        
        private bool m_UpdatingDataGrid;
        /// <summary>
        /// Hides Cancel and moves Save into its horizontal slot. Only Left is copied, so Save keeps
        /// its own Top, and calling this twice changes nothing more.
        /// </summary>
        public void HideCancelButton()
        {
            btnCancel.Visible = false;
            btnSave.Left = btnCancel.Left;
        }
        private bool bEdit;
        private bool m_bRemovePart;

        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Button btnSave;
        private System.Windows.Forms.Panel panel2;
        private System.Windows.Forms.TextBox txtPurchaseOrderNumber;
        private System.Windows.Forms.Label label7;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.GroupBox groupBox1;
        public System.Windows.Forms.DateTimePicker dtpExpectedDate;
        public System.Windows.Forms.TextBox txtShippingCost;
        private System.Windows.Forms.Label lblShippingCost;
        private System.Windows.Forms.Label label5;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.GroupBox groupBox2;
        private System.Windows.Forms.ListView lvwBranches;
        private System.Windows.Forms.ColumnHeader BranchNameColumn;
        private System.Windows.Forms.ColumnHeader BranchAddr1Column;
        private System.Windows.Forms.ColumnHeader BranchAddr2Column;
        private System.Windows.Forms.ColumnHeader BranchCityColumn;
        private System.Windows.Forms.ColumnHeader BranchStateColumn;
        private System.Windows.Forms.ColumnHeader BranchZipColumn;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.ComboBox comboStatus;
        /// <summary>
        /// Not set by the constructor, so it stays null until a caller assigns it.
        /// </summary>
        private System.Collections.ArrayList m_oPOInfos;
        private bool m_bIsStock;

        private TormeVex.Scheduling.PurchasedPartStatusEnum m_PurchaseOrderOriginalStatus;
        private string m_sSelectedVendor;
        private string m_sSelectedLocation;
        private System.Windows.Forms.ToolStripButton tlbAdd;
        private System.Windows.Forms.ToolStripButton tlbRemove;
        private System.Windows.Forms.ToolStrip toolBarPart;
        private System.Windows.Forms.ToolStripButton tlbUpdate;
        private System.Windows.Forms.SaveFileDialog SaveDialog;

        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components;

        public event AddPurchasedPartHandler AddPurchasedPart;
        private bool m_bCreateItemReleationToVendor;
        private System.Collections.ArrayList m_aInventoryItems;
        private ZALDETIA.InventoryManager.ApplicationObject m_oAppObj;
        private SchedulerConfiguration m_oSchedulerConfig;
        private bool m_bSetPrintSecurity;
        public System.Windows.Forms.ComboBox comboPOShipMethod;
        public System.Windows.Forms.ComboBox comboFOB;
        private System.Windows.Forms.Label label3;
        private bool m_bSetElectronicFileSecurity;
        private bool m_bIsPODirty;
        private System.Windows.Forms.Button btnMarkReceived;
        private System.Windows.Forms.Button btnVariance;
        private System.Collections.ArrayList m_alOriginalPurchasedPart;
        private System.Collections.ArrayList m_alVariance;
        private bool bVariance;
        private bool bIsReorder;
        private string m_LockID;
        private bool m_UnlockOnClose;
        private bool m_bNotSilentSave;
        private bool m_bCannotExceedMaxOrderQuantity;
        private System.Drawing.Icon m_oIcon;
        private ZALDETIA.ApplicationObject.clsApplicationObject m_oAppObject;
        private ComboBox cboVendors;
        private DataGridView dgvParts;
        private ContextMenuStrip cmsParts;
        private ToolStripMenuItem mnuAdd;
        private ToolStripMenuItem mnuEdit;
        private ToolStripMenuItem mnuDelete;
        private Button btnPrintFax;
        private Button btnElectronic;
        private Button btnBrarerel;
        public TextBox txtVendorInvoice;
        private Label lblVendorInvoice;
        private ToolStripButton tlbCancel;
        private ToolStripMenuItem mnuCancel;
        private Label lblComment;
        private TextBox txtComment;
        private Label lblSubtotal;
        private TextBox txtSubtotal;
        private Label lblGrandTotal;
        private TextBox txtTotal;
        private DateTimePicker dtpVendorHoldDate;
        private Label lblVendorHoldDate;
        private Button btnSaveAndClose;
        private ToolTip toolTip1;
        private Label lblCurrency;
        public ComboBox cboCurrencies;
        private CheckBox chkOutstanding;
        private ToolStripButton tlbMoveUp;
        private ToolStripButton tlbMoveDown;
        private int m_iPOFaxEmailMethod;
        private bool m_ManualEditHasStarted;
        private bool m_CurrentlyEditingCell;
        private ToolStripButton tlbRefresh;
        private string m_sPOFilePath;
        private string m_sPOAssembly;
        private LandedCostControl landedCostControl1;
        private SplitContainer splitContainer1;
        private DataGridViewTextBoxColumn chPurchasedPartOrder;
        private DataGridViewTextBoxColumn chLineNumber;
        private DataGridViewTextBoxColumn chPartNumber;
        private DataGridViewTextBoxColumn chAccountCode;
        private DataGridViewTextBoxColumn chQuantity;
        private DataGridViewTextBoxColumn chCost;
        private DataGridViewTextBoxColumn chExtendedCost;
        private DataGridViewTextBoxColumn chLandedCost;
        private DataGridViewTextBoxColumn chDescription;
        private DataGridViewTextBoxColumn chReceivedQty;
        private DataGridViewTextBoxColumn chStatus;
        private DataGridViewTextBoxColumn chWONumber;
        private DataGridViewTextBoxColumn chSONumber;
        private DataGridViewTextBoxColumn chSequence;
        private DataGridViewTextBoxColumn chComment;
        private DataGridViewTextBoxColumn chExpectedReceiveDate;
        private DataGridViewTextBoxColumn chActualReceiveDate;
        private DataGridViewTextBoxColumn chPromisedDate;
        private CheckBox chkSent;
        private DataGridViewTextBoxColumn chVolume;
        private DataGridViewTextBoxColumn chWeight;

        private string m_sPOClass;
        private string m_gVendorID;

        #region Properties

        /// <summary>
        /// Wraps the public field m_bInternalRequisition with no extra logic, so writing through
        /// either the field or the property changes the same value.
        /// </summary>
        public bool InternalRequisition
        {
            get { return m_bInternalRequisition; }
            set { m_bInternalRequisition = value; }
        }

        /// <summary>
        /// Write-only: the vendor ID is stored as a string in m_gVendorID and cannot be read back
        /// through this property.
        /// </summary>
        public string SelectedVendorID
        {
            set { m_gVendorID = value; }
        }

        /// <summary>
        /// Write-only like SelectedVendorID; the name is kept in m_sSelectedVendor.
        /// </summary>
        public string SelectedVendor
        {
            set { m_sSelectedVendor = value; }
        }

        public string SelectedLocation
        {
            set { m_sSelectedLocation = value; }
        }

        public bool isStock
        {
            get { return m_bIsStock; }
            set { m_bIsStock = value;}
        }

        public bool SetPrintSecurity
        {
            get { return m_bSetPrintSecurity; }
            set { m_bSetPrintSecurity = value; }
        }

        public bool SetElectronicFileSecurity
        {
            get { return m_bSetElectronicFileSecurity; }
            set { m_bSetElectronicFileSecurity = value; } 
        }

        /// <summary>
        /// Stores the configuration and appends a colon to its comment label, so a label of "Notes"
        /// shows as "Notes:". The value is used at once with no null check, so assigning null
        /// throws a NullReferenceException. lblComment is created by InitializeComponent, which the
        /// constructor always runs before returning.
        /// </summary>
        public SchedulerConfiguration SchedulerConfig
        {
            set
            {
                m_oSchedulerConfig = value;
                lblComment.Text = m_oSchedulerConfig.PurchaseOrderCommentLabel + ":";
            }
        }
        #endregion

        /// <summary>
        /// Replaces any earlier list with a new one holding only "Glass", so repeated calls never
        /// build up duplicate entries.
        /// </summary>
        public void InitializeLayer()
        {
            m_ExcludedLayers = new ArrayList();
            m_ExcludedLayers.Add("Glass");
        }

        /// <summary>
        /// Fields are set before InitializeComponent, so they already hold values if
        /// designer-created controls raise events while being built.
        /// </summary>
        public PurchaseOrderControl()
        {
            // Starts empty rather than null, so adding to it needs no null check.
            m_alOriginalPurchasedPart = new ArrayList();
            Guid s = Guid.Empty;
            // The lock ID starts as the text of Guid.Empty, so it is never null even before a real
            // lock is taken.
            this.m_LockID = (string)s.ToString();
            // The purchase order file path, assembly and class start as empty strings rather than
            // null, so string operations on them need no null check.
            m_sPOFilePath = "";
            m_sPOAssembly = "";
            m_sPOClass = "";
            InitializeComponent();
        }

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // These references are cleared whether or not disposing is true, so they are dropped
            // on both the Dispose path and the finalizer path.
            m_ExcludedLayers = null;
            m_oAppObj = null;
            // Managed components are released only when Dispose is called directly; on the
            // finalizer path they may already have been finalized and must not be touched.
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            // Runs last, so the base UserControl releases its handle and child controls after this
            // class's own cleanup.
            base.Dispose(disposing);
        }
    }
}
