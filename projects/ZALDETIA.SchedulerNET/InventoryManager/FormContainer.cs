/*
 * Creates a new container or edits an existing one, along with everything loaded into it: parts,
 * sequences (assemblies), work orders and nested containers. The edit constructor reads the
 * container and keeps a clone of it. Initialize fills the combo boxes and applies permissions, and
 * LoadItemContainers fills the item list. Each load, unload or quantity change is written to the
 * data layer at once. It is recorded as a container transaction by comparing
 * m_lOriginalItemContainer with m_lItemContainer, then pushed up the parent chain with before and
 * after snapshots. Save writes the header fields, the parent and branch, and the movement in both
 * the old and the new parent chains.
 */
using ZALDETIA.Controls;
using ZALDETIA.InventoryManager.CommonLibrary;
using ZALDETIA.SchedulerNET;
using ZALDETIA.User;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.IO;
using ZALDETIA.ItemMasterControl;
using ZALDETIA.View;
using TormeVex;
namespace ZALDETIA.InventoryManager
{
    /// <summary>
    /// Modal dialog: Save is the accept button, Cancel closes with DialogResult.Cancel, and a
    /// successful save sets DialogResult.OK. The item actions all read m_oCurrentContainer, so they
    /// only work once a container record exists, which in practice means Edit mode.
    /// </summary>
    public class FormContainer : System.Windows.Forms.Form
    {

        /// <summary>
        /// Created in each constructor rather than by the designer, and bound to this form through
        /// SetHelpKeyword, SetHelpNavigator and SetShowHelp.
        /// </summary>
        private System.Windows.Forms.HelpProvider hpHelpProvider;
        /// <summary>
        /// HelpNamespace takes this file name, and HelpNavigator.Topic opens HELP_FILE_TOPIC inside
        /// it when the user asks for help on this form.
        /// </summary>
        private const string HELP_FILE_NAME = "CalnoVio.chm";  // Change the name to match the Help CHM file
        private const string HELP_FILE_TOPIC = "CalnoVio/Container_Management/Add_Container_Form.htm";  // Change this to the topic name for this form

        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Label label3;
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components;
        /// <summary>
        /// Branches read by PopulateCombo. cboLocation holds these same Branch objects, and
        /// LoadComboValues matches them to the container by BranchID.
        /// </summary>
        private BranchList m_lBranches;
        /// <summary>
        /// The container the form works on. It is null in Add mode until SaveContainer builds a new
        /// one. Loads, unloads and refreshes read its ContainerID, ParentContainerID and
        /// LocationID.
        /// </summary>
        private ContainerWithQuantity m_oCurrentContainer;
        /// <summary>
        /// Container types listed in cboType. Each type's Prefix and Number produce the generated
        /// code in FillContainerCode.
        /// </summary>
        private List<ContainerType> m_lContainerTypes;
        /// <summary>
        /// Active containers offered as parents. PopulateCombo sorts them by code prefix and
        /// numeric suffix, and leaves the edited container out.
        /// </summary>
        private List<Container> m_alParents;
        /// <summary>
        /// Clone of the container as it was loaded, kept unchanged while the form edits
        /// m_oCurrentContainer. It is null in Add mode, and CreateContainerTransaction reads that
        /// null as "New Container". It also supplies the old branch and old parent for change
        /// detection.
        /// </summary>
        private ContainerWithQuantity m_oOriginalContainer;
        /// <summary>
        /// Working item list. RefreshItems rebuilds lstItems from it in the same order, so row
        /// index i matches element i; lstItems_DoubleClick relies on that. Load actions append to
        /// the list and the view together to keep them aligned.
        /// </summary>
        private List<ItemContainer> m_lItemContainer = new List<ItemContainer>();
        /// <summary>
        /// Baseline items as last read from the database. CreateContainerTransaction compares its
        /// total with m_lItemContainer to decide whether the quantity changed. Each load, unload or
        /// edit reloads it after saving, so the next comparison starts from the stored state.
        /// </summary>
        private List<ItemContainer> m_lOriginalItemContainer = new List<ItemContainer>();
        /// <summary>
        /// The enum name feeds the window caption and the permission keys, for example
        /// "TPContainerEdit" for Edit.
        /// </summary>
        public enum Status { Add = 0, Edit = 1 }
        /// <summary>
        /// Set only by the constructors. It chooses the permission key, whether codes are
        /// generated, and the Add or Edit branches in SaveContainer.
        /// </summary>
        private Status m_eStatus;
        private BaseDataAccess m_oDataAccess;
        private SchedulerConfiguration m_oSchedulerConfig;
        private ZALDETIA.ApplicationObject.clsApplicationObject m_oAppObject;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.Label label5;
        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.ListView lstItems;
        private System.Windows.Forms.ColumnHeader columnHeader1;
        private System.Windows.Forms.ColumnHeader columnHeader2;
        private System.Windows.Forms.ColumnHeader columnHeader3;
        private System.Windows.Forms.TextBox txtContainerCode;
        private System.Windows.Forms.ComboBox cboLocation;
        private System.Windows.Forms.TextBox txtDescription;
        private System.Windows.Forms.ComboBox cboType;
        private System.Windows.Forms.CheckBox chbIsActive;
        private System.Windows.Forms.Button btnSave;

        private ColumnHeader columnHeader4;
        private ToolBar toolBar1;
        private ToolBarButton tbbAdd;
        private ToolBarButton tbbEdit;
        private ToolBarButton tbbDelete;
        private AutoCompleteComboBox cboParent;
        private ContextMenu menuAdd;
        private MenuItem miPart;
        private MenuItem miAssembly;
        private MenuItem miWorkorder;
        private ColumnHeader columnHeader5;
        private ImageList imageList1;
        private Button btnCancel;
        private CheckBox chkInternal;
        private ContextMenu menuPrint;
        private MenuItem mnuPrintLabel;
        private MenuItem mnuPrintReport;
        private ToolBarButton tbbPrint;
        private ToolBarButton tbbUnloadAll;
        private MenuItem miContainer;
        private ContextMenu mnuListView;
        private MenuItem mnuEditQuantity;
        private MenuItem mnuDrillDown;
        private GroupBox grpTotalQuantity;
        private Label lblContainer;
        private Label lblWorkOrder;
        private Label lblAssembly;
        private Label lblPart;
        private Label label7;
        private Label label8;
        private Label label9;
        private LinkLabel lnkContainer;
        private Button btnEdit;

        /// <summary>
        /// Opens an existing container for editing. The container is read and cloned before
        /// Initialize, because Initialize and LoadComboValues fill controls from it and
        /// PopulateCombo reads the clone's ContainerID to keep it out of its own parent list. The
        /// items are loaded last, once the controls exist.
        /// </summary>
        public FormContainer(System.Drawing.Icon icon, BaseDataAccess dataAccess, ZALDETIA.ApplicationObject.clsApplicationObject appObject, int containerID, SchedulerConfiguration config)
        {
            m_oSchedulerConfig = config;

            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();
            // Help is set up after InitializeComponent, since the designer turns off the minimize
            // and maximize boxes, and WinForms only shows HelpButton when both are off.
            hpHelpProvider = new HelpProvider();
            this.HelpButton = true;
            hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
            hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
            hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
            hpHelpProvider.SetShowHelp(this, true); 
            this.Icon = icon;
            m_oDataAccess = dataAccess;
            m_oAppObject = appObject;
            m_eStatus = Status.Edit;
            // The result is cloned on the next line without a null check, so containerID must name
            // an existing container.
            m_oCurrentContainer = m_oDataAccess.GetContainer(containerID);
            // The clone stays untouched while the form edits m_oCurrentContainer, so SaveContainer
            // and CreateContainerTransaction can compare the old and new branch and parent.
            m_oOriginalContainer = (ContainerWithQuantity)m_oCurrentContainer.Clone();
           
            // Initialize runs with m_eStatus already Edit, so it goes through LoadComboValues
            // rather than clearing the form.
            Initialize();
            // Fills the baseline list and the visible list from the database after the header
            // controls are filled.
            LoadItemContainers();
        }

        /// <summary>
        /// Opens a blank dialog for a new container. Both container fields stay null until
        /// SaveContainer builds the new record, so no items can be loaded before saving.
        /// </summary>
        public FormContainer(System.Drawing.Icon icon, BaseDataAccess dataAccess, ZALDETIA.ApplicationObject.clsApplicationObject appObject, SchedulerConfiguration config)
        {
            m_oSchedulerConfig = config;

            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();
            hpHelpProvider = new HelpProvider();
            this.HelpButton = true;
            hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
            hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
            hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
            hpHelpProvider.SetShowHelp(this, true); 
            this.Icon = icon;
            m_oDataAccess = dataAccess;
            m_oAppObject = appObject;
            // Set before Initialize, which reads it for the caption, the permission keys and the
            // blank-form branch.
            m_eStatus = Status.Add;

            Initialize();
        }

        /// <summary>
        /// Sets the caption and permissions, fills the combo boxes, then prepares either a blank
        /// form with a generated code or the loaded container's values. It must run after m_eStatus
        /// and, in Edit mode, m_oCurrentContainer are set.
        /// </summary>
        private void Initialize()
        {
            // Produces "Add Container" or "Edit Container" from the enum name.
            this.Text = m_eStatus.ToString() + " Container";

            //Set Access control security
            btnEdit.Enabled = BaseDataAccess.GetUserSecurity(m_oAppObject.User, "TPContainerTypeView");
            //disable some buttons based on the security settings
            btnSave.Enabled = BaseDataAccess.GetUserSecurity(m_oAppObject.User, "TPContainer" + m_eStatus.ToString());
            // The same mode-specific key controls Save and every toolbar button. In Add mode the
            // toolbar is switched off again below whatever the permission says.
            tbbAdd.Enabled = BaseDataAccess.GetUserSecurity(m_oAppObject.User, "TPContainer" + m_eStatus.ToString());
            tbbEdit.Enabled = BaseDataAccess.GetUserSecurity(m_oAppObject.User, "TPContainer" + m_eStatus.ToString());
            tbbDelete.Enabled = BaseDataAccess.GetUserSecurity(m_oAppObject.User, "TPContainer" + m_eStatus.ToString());
            tbbUnloadAll.Enabled = BaseDataAccess.GetUserSecurity(m_oAppObject.User, "TPContainer" + m_eStatus.ToString());

            // The combo boxes must be filled before any SelectedIndex below can be set.
            PopulateCombo();
            switch (m_eStatus)
            {
                case Status.Add:
                    ResetControls();
                    lstItems.Items.Clear();
                    // The first branch is selected again after ResetControls, because choosing
                    // "None" in cboParent runs cboParent_SelectedIndexChanged. With no original
                    // container, that handler leaves cboLocation with no selection.
                    if (cboLocation.Items.Count > 0)
                    {
                        cboLocation.SelectedIndex = 0;
                    }
                    if (cboParent.Items.Count > 0)
                    {
                        cboParent.SelectedIndex = 0;
                    }
                    if (cboType.Items.Count > 0)
                    {
                        // Selecting the first type changes the index, so
                        // cboType_SelectedIndexChanged regenerates the code for that type.
                        cboType.SelectedIndex = 0;
                        // cboType starts disabled in the designer. A new container may choose its
                        // type, while LoadComboValues locks it for an existing one.
                        cboType.Enabled = true;
                    }
                    // Proposes the next code for the selected type. For example, prefix BOX with
                    // Number 7 gives BOX-008.
                    FillContainerCode();
                    // No container record exists yet, and every toolbar action reads
                    // m_oCurrentContainer, so those actions stay disabled in Add mode.
                    m_oCurrentContainer = null;
                    m_lItemContainer.Clear();
                    m_lOriginalItemContainer.Clear();
                    tbbAdd.Enabled = false;
                    tbbEdit.Enabled = false;
                    tbbDelete.Enabled = false;
                    tbbPrint.Enabled = false;
                    tbbUnloadAll.Enabled = false;
                    break;
                case Status.Edit:
                    // Copies the loaded container's values into the controls and applies read-only
                    // mode when it is inactive.
                    LoadComboValues();
                    break;
            }
        }


        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            // Only on explicit disposal are the designer components released; base.Dispose runs on
            // both paths.
            if( disposing )
            {
                if(components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose( disposing );
        }

        #region Windows Form Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormContainer));
            this.label1 = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.label3 = new System.Windows.Forms.Label();
            this.label4 = new System.Windows.Forms.Label();
            this.label5 = new System.Windows.Forms.Label();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.toolBar1 = new System.Windows.Forms.ToolBar();
            this.tbbAdd = new System.Windows.Forms.ToolBarButton();
            this.menuAdd = new System.Windows.Forms.ContextMenu();
            this.miPart = new System.Windows.Forms.MenuItem();
            this.miAssembly = new System.Windows.Forms.MenuItem();
            this.miWorkorder = new System.Windows.Forms.MenuItem();
            this.miContainer = new System.Windows.Forms.MenuItem();
            this.tbbEdit = new System.Windows.Forms.ToolBarButton();
            this.tbbDelete = new System.Windows.Forms.ToolBarButton();
            this.tbbPrint = new System.Windows.Forms.ToolBarButton();
            this.menuPrint = new System.Windows.Forms.ContextMenu();
            this.mnuPrintLabel = new System.Windows.Forms.MenuItem();
            this.mnuPrintReport = new System.Windows.Forms.MenuItem();
            this.tbbUnloadAll = new System.Windows.Forms.ToolBarButton();
            this.imageList1 = new System.Windows.Forms.ImageList(this.components);
            this.lstItems = new System.Windows.Forms.ListView();
            this.columnHeader1 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader2 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader3 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader4 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader5 = new System.Windows.Forms.ColumnHeader();
            this.mnuListView = new System.Windows.Forms.ContextMenu();
            this.mnuEditQuantity = new System.Windows.Forms.MenuItem();
            this.mnuDrillDown = new System.Windows.Forms.MenuItem();
            this.txtContainerCode = new System.Windows.Forms.TextBox();
            this.cboLocation = new System.Windows.Forms.ComboBox();
            this.txtDescription = new System.Windows.Forms.TextBox();
            this.cboType = new System.Windows.Forms.ComboBox();
            this.btnEdit = new System.Windows.Forms.Button();
            this.chbIsActive = new System.Windows.Forms.CheckBox();
            this.btnSave = new System.Windows.Forms.Button();
            this.cboParent = new AutoCompleteComboBox();
            this.btnCancel = new System.Windows.Forms.Button();
            this.chkInternal = new System.Windows.Forms.CheckBox();
            this.grpTotalQuantity = new System.Windows.Forms.GroupBox();
            this.lblContainer = new System.Windows.Forms.Label();
            this.lblWorkOrder = new System.Windows.Forms.Label();
            this.lblAssembly = new System.Windows.Forms.Label();
            this.lblPart = new System.Windows.Forms.Label();
            this.label7 = new System.Windows.Forms.Label();
            this.label8 = new System.Windows.Forms.Label();
            this.label9 = new System.Windows.Forms.Label();
            this.lnkContainer = new System.Windows.Forms.LinkLabel();
            this.groupBox1.SuspendLayout();
            this.grpTotalQuantity.SuspendLayout();
            this.SuspendLayout();
            // 
            // label1
            // 
            this.label1.Location = new System.Drawing.Point(8, 16);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(88, 16);
            this.label1.TabIndex = 2;
            this.label1.Text = "Container Code:";
            // 
            // label2
            // 
            this.label2.Location = new System.Drawing.Point(8, 40);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(72, 16);
            this.label2.TabIndex = 3;
            this.label2.Text = "Branch:";
            // 
            // label3
            // 
            this.label3.Location = new System.Drawing.Point(8, 64);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(72, 16);
            this.label3.TabIndex = 5;
            this.label3.Text = "Description:";
            // 
            // label4
            // 
            this.label4.Location = new System.Drawing.Point(8, 128);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(80, 23);
            this.label4.TabIndex = 9;
            this.label4.Text = "Type";
            // 
            // label5
            // 
            this.label5.Location = new System.Drawing.Point(8, 168);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(96, 23);
            this.label5.TabIndex = 10;
            this.label5.Text = "Parent Container";
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.toolBar1);
            this.groupBox1.Controls.Add(this.lstItems);
            this.groupBox1.Location = new System.Drawing.Point(16, 224);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(560, 240);
            this.groupBox1.TabIndex = 15;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "Item(s) :";
            // 
            // toolBar1
            // 
            this.toolBar1.Buttons.AddRange(new System.Windows.Forms.ToolBarButton[] {
            this.tbbAdd,
            this.tbbEdit,
            this.tbbDelete,
            this.tbbPrint,
            this.tbbUnloadAll});
            this.toolBar1.ButtonSize = new System.Drawing.Size(70, 40);
            this.toolBar1.Divider = false;
            this.toolBar1.DropDownArrows = true;
            this.toolBar1.ImageList = this.imageList1;
            this.toolBar1.Location = new System.Drawing.Point(3, 16);
            this.toolBar1.Name = "toolBar1";
            this.toolBar1.ShowToolTips = true;
            this.toolBar1.Size = new System.Drawing.Size(554, 48);
            this.toolBar1.TabIndex = 12;
            this.toolBar1.ButtonClick += new System.Windows.Forms.ToolBarButtonClickEventHandler(this.toolBar1_ButtonClick);
            // 
            // tbbAdd
            // 
            this.tbbAdd.DropDownMenu = this.menuAdd;
            this.tbbAdd.ImageIndex = 0;
            this.tbbAdd.Name = "tbbAdd";
            this.tbbAdd.Style = System.Windows.Forms.ToolBarButtonStyle.DropDownButton;
            this.tbbAdd.Text = "Load";
            this.tbbAdd.ToolTipText = "Load";
            // 
            // menuAdd
            // 
            this.menuAdd.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
            this.miPart,
            this.miAssembly,
            this.miWorkorder,
            this.miContainer});
            // 
            // miPart
            // 
            this.miPart.Index = 0;
            this.miPart.Text = "Part...";
            this.miPart.Click += new System.EventHandler(this.miPart_Click);
            // 
            // miAssembly
            // 
            this.miAssembly.Index = 1;
            this.miAssembly.Text = "Assembly...";
            this.miAssembly.Click += new System.EventHandler(this.miAssembly_Click);
            // 
            // miWorkorder
            // 
            this.miWorkorder.Index = 2;
            this.miWorkorder.Text = "Workorder...";
            this.miWorkorder.Click += new System.EventHandler(this.miWorkorder_Click);
            // 
            // miContainer
            // 
            this.miContainer.Index = 3;
            this.miContainer.Text = "Container...";
            this.miContainer.Click += new System.EventHandler(this.miContainer_Click);
            // 
            // tbbEdit
            // 
            this.tbbEdit.ImageIndex = 1;
            this.tbbEdit.Name = "tbbEdit";
            this.tbbEdit.Text = "Edit";
            this.tbbEdit.ToolTipText = "Edit";
            // 
            // tbbDelete
            // 
            this.tbbDelete.ImageIndex = 2;
            this.tbbDelete.Name = "tbbDelete";
            this.tbbDelete.Text = "Unload";
            this.tbbDelete.ToolTipText = "Unload";
            // 
            // tbbPrint
            // 
            this.tbbPrint.DropDownMenu = this.menuPrint;
            this.tbbPrint.ImageIndex = 4;
            this.tbbPrint.Name = "tbbPrint";
            this.tbbPrint.Style = System.Windows.Forms.ToolBarButtonStyle.DropDownButton;
            this.tbbPrint.Text = "Print";
            this.tbbPrint.ToolTipText = "Print";
            // 
            // menuPrint
            // 
            this.menuPrint.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
            this.mnuPrintLabel,
            this.mnuPrintReport});
            // 
            // mnuPrintLabel
            // 
            this.mnuPrintLabel.Index = 0;
            this.mnuPrintLabel.Text = "Print Label ...";
            this.mnuPrintLabel.Click += new System.EventHandler(this.mnuPrintLabel_Click);
            // 
            // mnuPrintReport
            // 
            this.mnuPrintReport.Index = 1;
            this.mnuPrintReport.Text = "Print Report ...";
            this.mnuPrintReport.Click += new System.EventHandler(this.mnuPrintReport_Click);
            // 
            // tbbUnloadAll
            // 
            this.tbbUnloadAll.ImageIndex = 5;
            this.tbbUnloadAll.Name = "tbbUnloadAll";
            this.tbbUnloadAll.Text = "Unload All";
            this.tbbUnloadAll.ToolTipText = "Unload All";
            // 
            // imageList1
            // 
            this.imageList1.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList1.ImageStream")));
            this.imageList1.TransparentColor = System.Drawing.Color.Transparent;
            this.imageList1.Images.SetKeyName(0, "");
            this.imageList1.Images.SetKeyName(1, "");
            this.imageList1.Images.SetKeyName(2, "");
            this.imageList1.Images.SetKeyName(3, "");
            this.imageList1.Images.SetKeyName(4, "");
            this.imageList1.Images.SetKeyName(5, "");
            // 
            // lstItems
            // 
            this.lstItems.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader1,
            this.columnHeader2,
            this.columnHeader3,
            this.columnHeader4,
            this.columnHeader5});
            this.lstItems.ContextMenu = this.mnuListView;
            this.lstItems.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.lstItems.FullRowSelect = true;
            this.lstItems.GridLines = true;
            this.lstItems.Location = new System.Drawing.Point(3, 61);
            this.lstItems.MultiSelect = false;
            this.lstItems.Name = "lstItems";
            this.lstItems.Size = new System.Drawing.Size(554, 176);
            this.lstItems.TabIndex = 11;
            this.lstItems.UseCompatibleStateImageBehavior = false;
            this.lstItems.View = System.Windows.Forms.View.Details;
            this.lstItems.SelectedIndexChanged += new System.EventHandler(this.lstItems_SelectedIndexChanged);
            this.lstItems.Click += new System.EventHandler(this.lstItems_Click);
            this.lstItems.DoubleClick += new System.EventHandler(this.lstItems_DoubleClick);
            // 
            // columnHeader1
            // 
            this.columnHeader1.Text = "Code";
            this.columnHeader1.Width = 120;
            // 
            // columnHeader2
            // 
            this.columnHeader2.Text = "Type";
            this.columnHeader2.Width = 80;
            // 
            // columnHeader3
            // 
            this.columnHeader3.Text = "QuantityOnHand";
            // 
            // columnHeader4
            // 
            this.columnHeader4.Text = "Location From";
            this.columnHeader4.Width = 100;
            // 
            // columnHeader5
            // 
            this.columnHeader5.Text = "Location\'s Branch";
            this.columnHeader5.Width = 100;
            // 
            // mnuListView
            // 
            this.mnuListView.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
            this.mnuEditQuantity,
            this.mnuDrillDown});
            this.mnuListView.Popup += new System.EventHandler(this.mnuListView_Popup);
            // 
            // mnuEditQuantity
            // 
            this.mnuEditQuantity.Index = 0;
            this.mnuEditQuantity.Text = "Edit Quantity";
            this.mnuEditQuantity.Click += new System.EventHandler(this.mnuEditQuantity_Click);
            // 
            // mnuDrillDown
            // 
            this.mnuDrillDown.Index = 1;
            this.mnuDrillDown.Text = "Drill Down ...";
            this.mnuDrillDown.Click += new System.EventHandler(this.mnuDrillDown_Click);
            // 
            // txtContainerCode
            // 
            this.txtContainerCode.Location = new System.Drawing.Point(104, 16);
            this.txtContainerCode.MaxLength = 50;
            this.txtContainerCode.Name = "txtContainerCode";
            this.txtContainerCode.ReadOnly = true;
            this.txtContainerCode.Size = new System.Drawing.Size(120, 20);
            this.txtContainerCode.TabIndex = 27;
            // 
            // cboLocation
            // 
            this.cboLocation.DisplayMember = "BranchName";
            this.cboLocation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboLocation.Location = new System.Drawing.Point(104, 40);
            this.cboLocation.Name = "cboLocation";
            this.cboLocation.Size = new System.Drawing.Size(120, 21);
            this.cboLocation.TabIndex = 28;
            this.cboLocation.ValueMember = "BranchID";
            // 
            // txtDescription
            // 
            this.txtDescription.Location = new System.Drawing.Point(104, 64);
            this.txtDescription.MaxLength = 1000;
            this.txtDescription.Multiline = true;
            this.txtDescription.Name = "txtDescription";
            this.txtDescription.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.txtDescription.Size = new System.Drawing.Size(280, 56);
            this.txtDescription.TabIndex = 29;
            // 
            // cboType
            // 
            this.cboType.DisplayMember = "Name";
            this.cboType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboType.Enabled = false;
            this.cboType.Location = new System.Drawing.Point(104, 128);
            this.cboType.Name = "cboType";
            this.cboType.Size = new System.Drawing.Size(121, 21);
            this.cboType.TabIndex = 30;
            this.cboType.ValueMember = "ContainerTypeID";
            this.cboType.SelectedIndexChanged += new System.EventHandler(this.cboType_SelectedIndexChanged);
            // 
            // btnEdit
            // 
            this.btnEdit.Location = new System.Drawing.Point(232, 128);
            this.btnEdit.Name = "btnEdit";
            this.btnEdit.Size = new System.Drawing.Size(48, 23);
            this.btnEdit.TabIndex = 31;
            this.btnEdit.Text = "Edit...";
            this.btnEdit.Click += new System.EventHandler(this.btnEdit_Click);
            // 
            // chbIsActive
            // 
            this.chbIsActive.Location = new System.Drawing.Point(104, 192);
            this.chbIsActive.Name = "chbIsActive";
            this.chbIsActive.Size = new System.Drawing.Size(72, 16);
            this.chbIsActive.TabIndex = 33;
            this.chbIsActive.Text = "Active";
            this.chbIsActive.CheckedChanged += new System.EventHandler(this.chbIsActive_CheckedChanged);
            // 
            // btnSave
            // 
            this.btnSave.Location = new System.Drawing.Point(417, 518);
            this.btnSave.Name = "btnSave";
            this.btnSave.Size = new System.Drawing.Size(75, 23);
            this.btnSave.TabIndex = 37;
            this.btnSave.Text = "Save";
            this.btnSave.Click += new System.EventHandler(this.btnSave_Click);
            // 
            // cboParent
            // 
            this.cboParent.DisplayMember = "ContainerCode";
            this.cboParent.LimitToList = true;
            this.cboParent.Location = new System.Drawing.Point(104, 160);
            this.cboParent.Name = "cboParent";
            this.cboParent.Size = new System.Drawing.Size(120, 21);
            this.cboParent.Style = ZALDETIA.Controls.AutoCompleteComboBox.StyleComboBox.NONE;
            this.cboParent.TabIndex = 112;
            this.cboParent.ValueMember = "ContainerID";
            this.cboParent.SelectedIndexChanged += new System.EventHandler(this.cboParent_SelectedIndexChanged);
            // 
            // btnCancel
            // 
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Location = new System.Drawing.Point(497, 518);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(75, 23);
            this.btnCancel.TabIndex = 113;
            this.btnCancel.Text = "Cancel";
            // 
            // chkInternal
            // 
            this.chkInternal.Location = new System.Drawing.Point(176, 192);
            this.chkInternal.Name = "chkInternal";
            this.chkInternal.Size = new System.Drawing.Size(104, 16);
            this.chkInternal.TabIndex = 115;
            this.chkInternal.Text = "Internal";
            // 
            // grpTotalQuantity
            // 
            this.grpTotalQuantity.Controls.Add(this.lblContainer);
            this.grpTotalQuantity.Controls.Add(this.lblWorkOrder);
            this.grpTotalQuantity.Controls.Add(this.lblAssembly);
            this.grpTotalQuantity.Controls.Add(this.lblPart);
            this.grpTotalQuantity.Controls.Add(this.label7);
            this.grpTotalQuantity.Controls.Add(this.label8);
            this.grpTotalQuantity.Controls.Add(this.label9);
            this.grpTotalQuantity.Controls.Add(this.lnkContainer);
            this.grpTotalQuantity.Location = new System.Drawing.Point(16, 472);
            this.grpTotalQuantity.Name = "grpTotalQuantity";
            this.grpTotalQuantity.Size = new System.Drawing.Size(368, 72);
            this.grpTotalQuantity.TabIndex = 116;
            this.grpTotalQuantity.TabStop = false;
            this.grpTotalQuantity.Text = "Total Quantity On Hand";
            // 
            // lblContainer
            // 
            this.lblContainer.Location = new System.Drawing.Point(238, 48);
            this.lblContainer.Name = "lblContainer";
            this.lblContainer.Size = new System.Drawing.Size(104, 16);
            this.lblContainer.TabIndex = 124;
            this.lblContainer.Text = "-";
            // 
            // lblWorkOrder
            // 
            this.lblWorkOrder.Location = new System.Drawing.Point(238, 24);
            this.lblWorkOrder.Name = "lblWorkOrder";
            this.lblWorkOrder.Size = new System.Drawing.Size(88, 16);
            this.lblWorkOrder.TabIndex = 123;
            this.lblWorkOrder.Text = "-";
            // 
            // lblAssembly
            // 
            this.lblAssembly.Location = new System.Drawing.Point(88, 45);
            this.lblAssembly.Name = "lblAssembly";
            this.lblAssembly.Size = new System.Drawing.Size(64, 16);
            this.lblAssembly.TabIndex = 122;
            this.lblAssembly.Text = "-";
            // 
            // lblPart
            // 
            this.lblPart.Location = new System.Drawing.Point(88, 26);
            this.lblPart.Name = "lblPart";
            this.lblPart.Size = new System.Drawing.Size(64, 16);
            this.lblPart.TabIndex = 121;
            this.lblPart.Text = "-";
            // 
            // label7
            // 
            this.label7.Location = new System.Drawing.Point(166, 24);
            this.label7.Name = "label7";
            this.label7.Size = new System.Drawing.Size(64, 16);
            this.label7.TabIndex = 119;
            this.label7.Text = "WorkOrder :";
            // 
            // label8
            // 
            this.label8.Location = new System.Drawing.Point(17, 44);
            this.label8.Name = "label8";
            this.label8.Size = new System.Drawing.Size(56, 16);
            this.label8.TabIndex = 118;
            this.label8.Text = "Assembly :";
            // 
            // label9
            // 
            this.label9.Location = new System.Drawing.Point(17, 25);
            this.label9.Name = "label9";
            this.label9.Size = new System.Drawing.Size(40, 16);
            this.label9.TabIndex = 117;
            this.label9.Text = "Part :";
            // 
            // lnkContainer
            // 
            this.lnkContainer.Enabled = false;
            this.lnkContainer.Location = new System.Drawing.Point(166, 46);
            this.lnkContainer.Name = "lnkContainer";
            this.lnkContainer.Size = new System.Drawing.Size(56, 16);
            this.lnkContainer.TabIndex = 117;
            this.lnkContainer.TabStop = true;
            this.lnkContainer.Text = "Container";
            this.lnkContainer.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lnkContainer_LinkClicked);
            // 
            // FormContainer
            // 
            this.AcceptButton = this.btnSave;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(586, 552);
            this.Controls.Add(this.grpTotalQuantity);
            this.Controls.Add(this.chkInternal);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.cboParent);
            this.Controls.Add(this.btnSave);
            this.Controls.Add(this.chbIsActive);
            this.Controls.Add(this.btnEdit);
            this.Controls.Add(this.cboType);
            this.Controls.Add(this.txtDescription);
            this.Controls.Add(this.cboLocation);
            this.Controls.Add(this.txtContainerCode);
            this.Controls.Add(this.groupBox1);
            this.Controls.Add(this.label5);
            this.Controls.Add(this.label4);
            this.Controls.Add(this.label3);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.label1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormContainer";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Containers";
            this.groupBox1.ResumeLayout(false);
            this.groupBox1.PerformLayout();
            this.grpTotalQuantity.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion

        #region Private Methods

        /// <summary>
        /// Clears entered values for a fresh Add form. The first branch and the "None" parent are
        /// selected only when their lists have items, and Active starts checked.
        /// </summary>
        private void ResetControls()
        {
            txtContainerCode.Text = string.Empty;
            if (cboLocation.Items.Count > 0)
            {
                cboLocation.SelectedIndex = 0;
            }
            if (cboParent.Items.Count > 0)
            {
                cboParent.SelectedIndex = 0;
            }
            txtDescription.Text = string.Empty;
            chbIsActive.Checked = true;
            lstItems.Items.Clear();
        }

        /// <summary>
        /// Reloads branches, container types and candidate parents from the data layer into the
        /// three combo boxes, and replaces whatever they held.
        /// </summary>
        private void PopulateCombo()
        {
            cboLocation.Items.Clear();
            // cboLocation shows BranchName and uses BranchID as its value, as set in the designer.
            m_lBranches = m_oDataAccess.GetAllLocation(true);
            foreach (Branch item in m_lBranches)
            {
                cboLocation.Items.Add(item);
            }

            cboType.Items.Clear();
            m_lContainerTypes = m_oDataAccess.GetAllContainerTypes();
            foreach (ContainerType containerType in m_lContainerTypes)
            {
                cboType.Items.Add(containerType);
            }
            // Without any container type no code can be generated, so the user is warned and the
            // type editor opens to create one.
            if (cboType.Items.Count > 0)
            {
                cboType.SelectedIndex = 0;
            }
            else
            {
                ZALDETIABox.Show("No Container Type has been defined, please add new Container Type", "Warning", MessageBoxButtons.OK);
                ShowFormContainerType();
            }

            cboParent.Items.Clear();
            m_alParents = m_oDataAccess.GetAllActiveContainers();
            // Sort containers in ascending order
            m_alParents.Sort((x, y) =>
            {
                try
                {
                    var lastDA = x.ContainerCode.LastIndexOf('-');
                    var lastDB = y.ContainerCode.LastIndexOf('-');

                    // Different hyphen positions mean prefixes of different length, so the whole
                    // codes are compared as text.
                    if (lastDA != lastDB)
                        return x.ContainerCode.CompareTo(y.ContainerCode);

                    // A code without a hyphen gives -1 for both, Substring throws, and the catch
                    // falls back to a whole-code comparison. A non-numeric suffix fails int.Parse
                    // and falls back the same way.
                    string codeA = x.ContainerCode.Substring(0, lastDA);
                    string codeB = y.ContainerCode.Substring(0, lastDB);
                    int result = codeA.CompareTo(codeB);
                    if (result != 0)
                        return result;
                    
                    // For example, BOX-009 against BOX-10: both hyphens are at index 3, the
                    // prefixes match, and 9 < 10 puts BOX-009 first.
                    int numberA = int.Parse(x.ContainerCode.Substring(lastDA + 1));
                    int numberB = int.Parse(y.ContainerCode.Substring(lastDB + 1));
                    return numberA.CompareTo(numberB);
                }
                catch
                {
                    return x.ContainerCode.CompareTo(y.ContainerCode);
                }
            });
            // Index 0 is the string "None", not a Container. Every cast of cboParent items
            // therefore skips index 0, and index 0 is stored as parent ID 0.
            cboParent.Items.Add("None");
            // In Add mode the status test short-circuits, so the null m_oOriginalContainer is
            // never read. In Edit mode the container itself is left out so it cannot be picked as
            // its own parent.
            foreach (Container container in m_alParents.Where(x =>     
            this.m_eStatus == Status.Add|| x.ContainerID != this.m_oOriginalContainer.ContainerID))
                cboParent.Items.Add(container);
        }

        /// <summary>
        /// Validates, blocks circular parents, writes the header, updates the parent link,
        /// deactivates children, and records the move in both parent chains. It returns early with
        /// the dialog still open when validation or the circular check fails. Success sets
        /// DialogResult.OK, which closes the modal form.
        /// </summary>
        private void SaveContainer()
        {
            if (ValidateForm())
            {
                // currentParents and parentsOfOriginalParent are the before and after chains of
                // the old parent. originalParents, always empty here, and parentsOfNewParent are
                // the before and after chains of the new parent.
                var currentParents = new List<ContainerWithQuantity>();
                var originalParents = new List<ContainerWithQuantity>();
                var parentsOfNewParent = new List<ContainerWithQuantity>();
                var parentsOfOriginalParent = new List<ContainerWithQuantity>();

                // Get all parents to of current container to update their Quantity
                ContainerWithQuantity oldContainerForBubbleUp = null;
                // The old parent chain is captured before anything is written, as the before side
                // of the later "Out" bubble-up.
                if (m_eStatus == Status.Edit && m_oCurrentContainer.ParentContainerID != 0)
                {
                    oldContainerForBubbleUp = m_oDataAccess.GetContainer(m_oCurrentContainer.ParentContainerID, true);
                    if (oldContainerForBubbleUp != null)
                    {
                        currentParents = m_oDataAccess.GetContainerAndAllParents(oldContainerForBubbleUp.ParentContainerID);
                    }
                    currentParents.Add(oldContainerForBubbleUp);
                }
          
                ContainerWithQuantity newContainerForBubbleUp = null;
                // Get new parents
                if (cboParent.SelectedIndex > 0)
                {
                    newContainerForBubbleUp = m_oDataAccess.GetContainer(((Container)cboParent.SelectedItem).ContainerID, true);
                    parentsOfNewParent = m_oDataAccess.GetContainerAndAllParents(newContainerForBubbleUp.ParentContainerID);
                    parentsOfNewParent.Add(newContainerForBubbleUp);

                    if (this.m_eStatus == Status.Edit) //prevent circular ref
                    {
                        // A container cannot be its own parent. PopulateCombo already leaves it
                        // out, so this covers a container reaching the list by another route.
                        if (this.m_oCurrentContainer.ContainerID == newContainerForBubbleUp.ContainerID)
                        {
                            ZALDETIABox.Show(m_oCurrentContainer.ContainerCode + " cannot be assigned as a parent of itself. Please choose a valid parent container to continue.",
                                "Circular Reference Warning", MessageBoxButtons.OK);
                            return;
                        }
                        else if (parentsOfNewParent.Any(x => x.ParentContainerID == m_oOriginalContainer.ContainerID))
                        {
                            ZALDETIABox.Show(m_oCurrentContainer.ContainerCode + " is a child of " + ((Container)cboParent.SelectedItem).ContainerCode 
                                + ". Please choose a valid parent container to continue.",
                                "Circular Reference Warning", MessageBoxButtons.OK);
                            return;
                        }
                    }
                }

                if (this.m_eStatus == Status.Add)
                {
                    // Setting the original to null makes CreateContainerTransaction title the
                    // record "New Container" and treat the old branch and parent as 0.
                    this.m_oOriginalContainer = null;
                    m_oCurrentContainer = new ContainerWithQuantity();
                    m_oCurrentContainer.ContainerCode = txtContainerCode.Text.Trim();

                    // The type's running Number is taken from the code's numeric suffix and saved,
                    // so later codes continue after it. For BOX-008 the last hyphen is at index 3,
                    // the suffix "008" parses to 8, and FillContainerCode will then offer BOX-009.
                    ContainerType ct = (ContainerType)cboType.Items[cboType.SelectedIndex];
                    int startParseIndex = txtContainerCode.Text.Trim().LastIndexOf('-') + 1;
                    ct.Number = int.Parse(txtContainerCode.Text.Trim().Substring(startParseIndex));
                    m_oDataAccess.SaveContainerType(ct);
                }
                else if (this.m_eStatus == Status.Edit)
                {
                    // The code box is read-only, so this writes back the loaded code unless a
                    // generated one replaced it.
                    m_oCurrentContainer.ContainerCode = txtContainerCode.Text.Trim();
                }
                
               // BranchName stores the name that GetParentBranch returns for the chosen
               // LocationID, so the container keeps both the location ID and a branch name.
               if (cboLocation.SelectedIndex >= 0)
               {
                   m_oCurrentContainer.LocationID = ((Branch)cboLocation.SelectedItem).BranchID;
                  m_oCurrentContainer.BranchName = m_oDataAccess.GetParentBranch(m_oCurrentContainer.LocationID, false).BranchName;
               }
                else
                {
                    m_oCurrentContainer.LocationID = 0;
                }

                if (cboType.SelectedIndex >= 0)
                {
                    m_oCurrentContainer.ContainerTypeID = ((ContainerType)cboType.SelectedItem).ContainerTypeID;
                }
                else
                {
                    m_oCurrentContainer.ContainerTypeID = 0;
                }
                // Index 0 is "None" and is stored as 0; any other index holds a Container whose ID
                // becomes the parent.
                if (cboParent.SelectedIndex == 0)
                {
                    m_oCurrentContainer.ParentContainerID = 0;
                }
                else
                {
                    m_oCurrentContainer.ParentContainerID = ((Container)cboParent.SelectedItem).ContainerID;
                }
                m_oCurrentContainer.Description = txtDescription.Text;
                m_oCurrentContainer.IsActive = chbIsActive.Checked;
                m_oCurrentContainer.Internal = chkInternal.Checked;

                // The header is saved before the transaction and link updates below, which read
                // m_oCurrentContainer.ContainerID and its new parent.
                m_oDataAccess.SaveContainer(m_oCurrentContainer);

                // Add Container Transaction
                string containerTransactionTitle = CreateContainerTransaction(string.Empty, null);

                // After PopulateCombo cboParent always holds at least "None", so this block runs
                // on every save.
                if (cboParent.Items.Count > 0)
                {
                    // Edit passes the original parent, ID and code with the newly chosen parent
                    // ID, or 0 for None, so the call sees both sides of a parent change.
                    if (this.m_eStatus == Status.Edit)
                    {
                        m_oDataAccess.UpdateContainerItemID(m_oOriginalContainer.ParentContainerID, 
                            m_oOriginalContainer.ContainerID,
                            m_oOriginalContainer.ContainerCode, 
                            cboParent.SelectedIndex != 0 ? ((Container)cboParent.SelectedItem).ContainerID : 0);
                    }
                    else if (this.m_eStatus == Status.Add)
                    {
                        //On SaveContainer() a new record in ContainerItem tbl 
                        //for the source/parent with ItemId = current containerid is created with 0 quantity. 
                        //This causes a shown discrepancy for item qty
                        //thus we need to remove the record first.
                        m_oDataAccess.UpdateContainerItemID(m_oCurrentContainer.ParentContainerID,
                            m_oCurrentContainer.ContainerID,
                            m_oCurrentContainer.ContainerCode,
                            cboParent.SelectedIndex != 0 ? ((Container)cboParent.SelectedItem).ContainerID : 0);
                    }
                }

                // Deactivate all children containers
                if (!m_oCurrentContainer.IsActive)
                {
                    // When the container is inactive, every ID from GetChildContainerIDs is
                    // loaded, marked inactive and saved one at a time.
                    List<int> childContainers = m_oDataAccess.GetChildContainerIDs(m_oCurrentContainer.ContainerID);
                    foreach (int containerID in childContainers)
                    {
                        ContainerWithQuantity container = m_oDataAccess.GetContainer(containerID);
                        container.IsActive = false;
                        m_oDataAccess.SaveContainer(container);
                    }
                }

                // Get all new parents
                if (m_eStatus == Status.Edit && oldContainerForBubbleUp != null)
                {
                    // The old parent is read again after the save, so the after chain reflects
                    // this container having left it.
                    oldContainerForBubbleUp = m_oDataAccess.GetContainer(oldContainerForBubbleUp.ContainerID, true);
                    parentsOfOriginalParent = m_oDataAccess.GetContainerAndAllParents(oldContainerForBubbleUp.ParentContainerID);
                    parentsOfOriginalParent.Add(oldContainerForBubbleUp);
                }

                if (newContainerForBubbleUp != null)
                {
                    // The new parent is read again after the save, so its chain includes the
                    // arrival of this container.
                    newContainerForBubbleUp = m_oDataAccess.GetContainer(newContainerForBubbleUp.ContainerID, true);
                    parentsOfNewParent = m_oDataAccess.GetContainerAndAllParents(newContainerForBubbleUp.ParentContainerID);
                    parentsOfNewParent.Add(newContainerForBubbleUp);
                }

                // Bubble-up the transaction caused by moving container [only code]
                if (containerTransactionTitle.Length > 0)
                {
                    m_oDataAccess.BubbleUpContainerTransaction(0, containerTransactionTitle + " (" +
                        m_oCurrentContainer.ContainerCode + " - Out)", currentParents, parentsOfOriginalParent);

                    m_oDataAccess.BubbleUpContainerTransaction(0, containerTransactionTitle + " (" +
                      m_oCurrentContainer.ContainerCode + " - In)", originalParents, parentsOfNewParent);
                }

                // A modal form closes when DialogResult is set, which reports the successful save
                // to the caller.
                this.DialogResult = DialogResult.OK;
            }
        }
        /// <summary>
        /// Runs every check so each failing field shows its own message. Focus ends on the last
        /// failing control. The result is false when any check fails.
        /// </summary>
        private bool ValidateForm()
        {
            bool validate = true;

            // The code is normally generated or loaded, so it is empty here only if no type
            // produced one.
            if (txtContainerCode.Text.Trim().Length == 0)
            {
                validate = false;
                ZALDETIABox.Show("Please enter a Container Code.", "Error", MessageBoxButtons.OK);
                txtContainerCode.Select();
            }
            if (cboLocation.SelectedIndex < 0)
            {
                validate = false;
                ZALDETIABox.Show("Please select a Parent Branch.", "Error", MessageBoxButtons.OK);
                cboLocation.Select();
            }

            return validate;
        }
        /// <summary>
        /// Refuses a parent that is loaded directly in this container's item list. Deeper
        /// descendants are caught later by the chain check in SaveContainer.
        /// </summary>
        private void btnSave_Click(object sender, System.EventArgs e)
        {
            if (this.cboParent.SelectedIndex > 0)
                foreach (object obj in lstItems.Items)
                    if (((ItemContainer)
                        ((ListViewItem)obj).Tag).ItemType== ItemTypeInventoryTransfer.Container)
                        if(((ItemContainer)((ListViewItem)obj).Tag).ItemID == ((Container)cboParent.SelectedItem).ContainerID)
                        {
                            ZALDETIABox.Show("Please choose a valid parent container to continue.", "Circular Reference Warning", MessageBoxButtons.OK);
                            return;
                        }
            SaveContainer();
        }

        /// <summary>
        /// Copies the loaded container into the controls. Each combo box is matched by ID and left
        /// with no selection, or with "None", when nothing matches. Does nothing when
        /// m_oCurrentContainer is null.
        /// </summary>
        private void LoadComboValues()
        {
            if (m_oCurrentContainer != null)
            {
                txtContainerCode.Text = m_oCurrentContainer.ContainerCode;
                txtDescription.Text = m_oCurrentContainer.Description;
                chbIsActive.Checked = m_oCurrentContainer.IsActive;
                chkInternal.Checked = m_oCurrentContainer.Internal;

                // Starting at -1 means a LocationID missing from the list leaves no branch
                // selected, and ValidateForm will then ask for one.
                cboLocation.SelectedIndex = -1;
                for (int i = 0; i < cboLocation.Items.Count; i++)
                {
                    if (((Branch)cboLocation.Items[i]).BranchID == m_oCurrentContainer.LocationID)
                    {
                        cboLocation.SelectedIndex = i;
                        break;
                    }
                }
                // A nested container's branch follows its parent, so the branch box is locked.
                // cboParent_SelectedIndexChanged applies the same rule.
                if (m_oCurrentContainer.ParentContainerID != 0)
                {
                    cboLocation.Enabled = false;
                }
                cboType.SelectedIndex = -1;
                for (int i = 0; i < cboType.Items.Count; i++)
                {
                    if (((ContainerType)cboType.Items[i]).ContainerTypeID == m_oCurrentContainer.ContainerTypeID)
                    {
                        cboType.SelectedIndex = i;
                        // The type of an existing container is fixed once found. If it is not
                        // found, the box stays as Initialize left it.
                        cboType.Enabled = false;
                        break;
                    }
                }

                if (cboParent.Items.Count > 0)
                {
                    cboParent.SelectedIndex = 0;
                    // The search starts at 1 because index 0 is the "None" string and cannot be
                    // cast to Container. If the parent is missing from the active list, "None"
                    // stays selected.
                    for (int i = 1; i < cboParent.Items.Count; i++)
                    {
                        if (((Container)cboParent.Items[i]).ContainerID == m_oCurrentContainer.ParentContainerID)
                        {
                            cboParent.SelectedIndex = i;
                            break;
                        }
                    }
                }
                // Inactive containers open read-only. SetReadonly also reapplies the permission
                // checks for the enabled controls.
                SetReadonly(!m_oCurrentContainer.IsActive);
            }
        }

        /// <summary>
        /// Moves a part's inventory at one branch by onHandQuantityDiff. It first links the item to
        /// the branch when no link exists, then records an inventory transaction with the container
        /// as source.
        /// </summary>
        private void CreateLocationTransaction(ItemContainer itemContainer, Branch location, double onHandQuantityDiff)
        {
            int itemID = (int)itemContainer.ItemID;

            // A new ItemLocation carries the branch name and the name GetParentBranch returns for
            // the branch's ParentBranchID.
            if (!m_oDataAccess.IsLocationAssociatedToItem(itemID, location.BranchID))
            {
                ItemLocation itemLocation = new ItemLocation();
                itemLocation.ItemMasterID = itemContainer.ItemID;
                itemLocation.BranchID = location.BranchID;
                itemLocation.Branch = location.BranchName;                
                itemLocation.ParentBranch = m_oDataAccess.GetParentBranch(location.ParentBranchID, false).BranchName;
                m_oDataAccess.SaveItemLocation(itemLocation);
            }
             // Work order, PO, assembly, job, move, transfer and tool pool references are all
             // null, because this transaction comes only from a container unload.
             Nullable<int> workorderInstanceID = null;
            Nullable<int> poInventoryInstanceID = null;
            Nullable<int> linkedContainerID = null;
            Nullable<int> assemblyInstanceID = null;

            Nullable<Guid> jobID = null;
            Nullable<Guid> moveID = null;
            Nullable<int> poTransferID = null;
            Nullable<int> toolPoolID = null;

            string comments = null;

            double changeInMoney = 0;
            // A negative difference records an issue from the container and passes a new
            // UpdateSubLocationInfo. Zero or positive records a load and passes none. For example,
            // moving 4 parts from branch A to B calls this with +4 for B and -4 for A.
            var transactionSource = TransactionSources.Container;
            //record the move of item thx to container and set selected location as the new location of an item
            InventoryTransactionDocType docType = (onHandQuantityDiff < 0)
                ? InventoryTransactionDocType.IssueItemFromContainer
                : InventoryTransactionDocType.LoadPartToContainer;
            UpdateSubLocationInfo subLocationInfo =
                onHandQuantityDiff < 0 ? new UpdateSubLocationInfo() : null;
            // The same difference fills two quantity arguments. The money change is 0, the
            // container ID comes from the item, and the user is the application user.
            m_oDataAccess.UpdateItemLocationAndInventoryTransaction(itemID, location.BranchID, changeInMoney,
                onHandQuantityDiff, 0, onHandQuantityDiff, 0, 0, 0, "Container transaction", workorderInstanceID,
                poInventoryInstanceID, itemContainer.ContainerID, linkedContainerID, jobID, moveID,
                assemblyInstanceID, poTransferID, toolPoolID, m_oAppObject.User.UserID, comments, docType,
                    transactionSource, subLocationInfo: subLocationInfo);
        }

        /// <summary>
        /// Records a transaction for any container, not only the one on the form, using before and
        /// after item lists from the caller. Branch and parent fields are left at their defaults.
        /// Nothing is saved when codeName is empty, but the title is returned either way.
        /// </summary>
        private string CreateContainerTransaction(ContainerWithQuantity container, string codeName, List<ItemContainer> alOrg, List<ItemContainer> alCurr)
        {
            // Create Container Transaction
            ContainerTransaction ct = new ContainerTransaction();
            ct.UserID = m_oAppObject.User.UserID;
            ct.MachineID = m_oAppObject.User.MachineID;
            ct.ContainerID = container.ContainerID;
            ct.ContainerType = container.ContainerTypeID;
            ct.Message = "";

            // Both totals come from CountOnHandQuantity. For example, alOrg with parts of 3 and 2
            // gives 5, and alCurr without the 2 gives 3.
            ct.PrevOnHandQuantity = CountOnHandQuantity(alOrg);
            ct.OnHandQuantity = CountOnHandQuantity(alCurr);
            ct.Title = codeName;

            if (ct.Title != "")
            {
                m_oDataAccess.SaveContainerTransaction(ct);
            }
            return ct.Title;
        }

        /// <summary>
        /// Builds a title from what changed on the form's container and saves the transaction only
        /// when that title is non-empty. Parts are joined with "; " in this order: new container,
        /// quantity change, branch change, parent change. A new container placed at a branch under
        /// a parent gives "New Container; Branch Movement; Parent Container Movement".
        /// </summary>
        private string CreateContainerTransaction(string codeName, ItemContainer itemContainer)
        {

            // Create Container Transaction
            ContainerTransaction ct = new ContainerTransaction();
            ct.UserID = m_oAppObject.User.UserID;
            ct.MachineID = m_oAppObject.User.MachineID;
            ct.ContainerID = m_oCurrentContainer.ContainerID;
            ct.ContainerType = m_oCurrentContainer.ContainerTypeID;

            ct.Title = string.Empty;
            if (m_oOriginalContainer == null)
            {
                ct.Title = "New Container";
            }

            ct.Message = string.Empty;

            // Quantities are compared as totals only, so replacing items with others of equal
            // total quantity adds no title.
            ct.PrevOnHandQuantity = CountOnHandQuantity(m_lOriginalItemContainer);
            ct.OnHandQuantity = CountOnHandQuantity(m_lItemContainer);
            if (ct.PrevOnHandQuantity != ct.OnHandQuantity)
            {
                if (ct.Title == string.Empty)
                {
                    ct.Title = codeName;
                }
                else
                {
                    ct.Title += "; " + codeName;
                }
            }
            else if (null != itemContainer && itemContainer.ItemType == ItemTypeInventoryTransfer.Container)
            {
                // With the total unchanged, loading a nested container still gets its title.
                // Nested containers count through their contents, so loading an empty one changes
                // nothing.
                ct.Title = codeName;
            }

            if (m_oOriginalContainer != null)
            {
                // A new container counts its previous branch as 0, so any chosen branch reads as a
                // change.
                ct.PrevParentBranchID = m_oOriginalContainer.LocationID;
            }
            else
            {
                ct.PrevParentBranchID = 0;
            }

            ct.ParentBranchID = m_oCurrentContainer.LocationID;

            // For example, a previous branch of 3 and a current one of 5 gives "Branch Transfer"
            // on its own, or "; Branch Movement" appended to an existing title.
            if (ct.PrevParentBranchID != ct.ParentBranchID)
            {
                if (ct.Title == string.Empty)
                {
                    ct.Title = "Branch Transfer";
                }
                else
                {
                    ct.Title += "; Branch Movement";
                }
            }
            if (m_oOriginalContainer != null)
            {
                ct.PrevParentContainerID = m_oOriginalContainer.ParentContainerID;
            }
            else
            {
                ct.PrevParentContainerID = 0;
            }

            ct.ParentContainerID = m_oCurrentContainer.ParentContainerID;

            // Parent 0 means no parent. Moving from none to a parent, or back, counts as a
            // movement.
            if (ct.ParentContainerID != ct.PrevParentContainerID)
            {
                if (ct.Title == "")
                {
                    ct.Title = "Parent Container Movement";
                }
                else
                {
                    ct.Title += "; Parent Container Movement";
                }
            }
            if (ct.Title != string.Empty)
            {
                m_oDataAccess.SaveContainerTransaction(ct);
            }

            return ct.Title;
        }

        /// <summary>
        /// Nested containers add their full contents through the data layer; every other row adds
        /// its own QtyOnHand. For example, parts of 3 and 2 plus a child container holding 10 give
        /// 15. An empty list gives 0.
        /// </summary>
        private double CountOnHandQuantity(List<ItemContainer> itemContainers)
        {
            double quantityOnHand = 0;
            foreach (ItemContainer itemContainer in itemContainers)
            {
                if (itemContainer.ItemType == ItemTypeInventoryTransfer.Container)
                {
                    quantityOnHand += m_oDataAccess.GetTotalQuantityOnHandOfContainer(itemContainer.ItemID);
                }
                else
                {
                    quantityOnHand += itemContainer.QtyOnHand;
                }
            }
            return quantityOnHand;
        }

        /// <summary>
        /// Loads parts picked in the search form into the container. Each new part is added to the
        /// view, recorded, saved and bubbled up one at a time, so a later part sees the baseline as
        /// left by the earlier one.
        /// </summary>
        private void btnAddItem_Click(object sender, System.EventArgs e)
        {
            this.Cursor = Cursors.WaitCursor;

            // The search is scoped to this container's ID. The wait cursor covers only building
            // the search form and is reset before the form is shown.
            using (FormSearch formSearch = new FormSearch(m_oDataAccess, CallMenuTypes.SelectFromInventory, string.Empty, string.Empty, m_oCurrentContainer.ContainerID))
            {
                this.Cursor = Cursors.Default;
                if (formSearch.ShowDialog(this) == DialogResult.OK)
                {
                    foreach (int itemMasterID in formSearch.SelectedItemMasterIDs)
                    {
                        //checks if the same item at the same branch location exists in the container
                        // Skip duplicate
                       if(ItemAndLocationExistsOnContainer(formSearch.LocationID, itemMasterID) == false)
                        {
                            InventoryItem item = m_oDataAccess.GetInventoryItem(itemMasterID);

                            ItemContainer itemContainer = new ItemContainer();
                            itemContainer.ItemID = itemMasterID;
                            itemContainer.ContainerID = m_oCurrentContainer.ContainerID;
                            itemContainer.ItemType = ItemTypeInventoryTransfer.Part;
                            itemContainer.QtyOnHand = 1;
                            itemContainer.Code = item.Code; ;
                            itemContainer.LocationID = formSearch.LocationID;
                            itemContainer.LocationName = formSearch.LocationName;
                            // The branch name shown in the last column takes two lookups: the
                            // location's parent branch ID, then the branch for that ID.
                            itemContainer.LocationBranchName = m_oDataAccess.GetParentBranch(m_oDataAccess.GetParentBranchID(itemContainer.LocationID, true), false).BranchName;

                            // Adjust the available quantity from this item
                            ItemLocation itemLocation = m_oDataAccess.GetItemLocationWithParentBranch(itemContainer.ItemID, itemContainer.LocationID);
                            // Without a location record, MaxQtyOnHand keeps the value
                            // ItemContainer starts with.
                            if (itemLocation != null)
                            {
                                itemContainer.MaxQtyOnHand = itemLocation.QuantityOnHand;
                            }

                            ListViewItem lvi = new ListViewItem(item.Code);
                            lvi.SubItems.Add(ItemTypeInventoryTransfer.Part.ToString());

                            // Check if the item has enough quantity to share
                            if (itemContainer.MaxQtyOnHand >= 1)
                            {
                                lvi.SubItems.Add("1");
                                itemContainer.MaxQtyOnHand = itemContainer.MaxQtyOnHand - 1;
                            }
                            else
                            {
                                itemContainer.QtyOnHand = itemContainer.MaxQtyOnHand;
                                lvi.SubItems.Add(itemContainer.MaxQtyOnHand.ToString());
                            }

                            lvi.SubItems.Add(itemContainer.LocationName);
                            lvi.SubItems.Add(itemContainer.LocationBranchName);
                            lvi.Tag = itemContainer;

                            // The row and the working list entry are appended together so their
                            // indexes stay aligned.
                            lstItems.Items.Add(lvi);
                            m_lItemContainer.Add(itemContainer);

                            string containerTransactionTitle = "Load Part " + itemContainer.Code;

                            // This runs after the item joins m_lItemContainer but before
                            // m_lOriginalItemContainer is reloaded. The totals therefore differ,
                            // and the "Load Part" title is saved.
                            CreateContainerTransaction(containerTransactionTitle, itemContainer);

                            // Get the parents of the container to be recalculated for its quantity
                            var alOrg = m_oDataAccess.GetContainerAndAllParents(m_oCurrentContainer.ParentContainerID);
                            // alOrg is read before the link is saved and alCurr after, so
                            // BubbleUpContainerTransaction gets the parent chain from both sides
                            // of the change.
                            m_oDataAccess.SaveContainerToItem(itemContainer.ItemID, itemContainer.ContainerID,
                                ItemTypeInventoryTransfer.Part, itemContainer.QtyOnHand, itemContainer.LocationID);


                            var alCurr = m_oDataAccess.GetContainerAndAllParents(m_oCurrentContainer.ParentContainerID);
                            // Reloading the baseline after the save makes the next comparison
                            // start from the stored data.
                            m_lOriginalItemContainer = m_oDataAccess.GetAllItemsForContainer(m_oCurrentContainer.ContainerID);
                            m_oDataAccess.BubbleUpContainerTransaction(m_oCurrentContainer.ContainerID, containerTransactionTitle +
                                " in container " + m_oCurrentContainer.ContainerCode, alOrg, alCurr);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Linear scan of the row tags. A match needs both the item ID and the location ID.
        /// </summary>
        private bool ItemAndLocationExistsOnContainer(int locationID, int itemMasterID)
        {
            for (int i = 0; i < lstItems.Items.Count; i++)
            {
                if (itemMasterID == ((ItemContainer)lstItems.Items[i].Tag).ItemID
                    && locationID == ((ItemContainer)lstItems.Items[i].Tag).LocationID)
                {
                    return true;
                }
            }
            return false;
        }
        /// <summary>
        /// Unloads the selected row to a branch the user chooses. Containers ask first whether
        /// their children go too; other rows skip that question. The list is refreshed whether or
        /// not the branch dialog is confirmed.
        /// </summary>
        private void btnRemoveItem_Click(object sender, System.EventArgs e)
        {
            if (lstItems.SelectedItems.Count > 0)
            {
                // Get container data
                ItemContainer item = (ItemContainer)lstItems.Items[lstItems.SelectedItems[0].Index].Tag;
                bool isConfirmed = true;
                bool isUnloadChildren = true;

                // Only container rows ask for confirmation. For other rows isConfirmed and
                // isUnloadChildren keep their true defaults, though isUnloadChildren matters only
                // for containers.
                if (item.ItemType == ItemTypeInventoryTransfer.Container)
                {
                    using (FormConfirmationDialog newDialog = new FormConfirmationDialog())
                    {
                        newDialog.lblMessage.Text = "Are you sure you want to unload selected container?";
                        newDialog.chkInclude.Text = "Also unload child container(s)";
                        newDialog.chkInclude.Checked = true;
                        newDialog.ShowDialog(this);

                        isConfirmed = (newDialog.DialogResult == DialogResult.OK);
                        isUnloadChildren = newDialog.chkInclude.Checked;
                    }
                }
                if (isConfirmed)
                {
                    /*Create location transaction thru FormUnloadItemContainer.*/
                    this.Cursor = Cursors.WaitCursor;
                    // Branches come from GetAllLocation for the container's location. BranchName
                    // is read through the Container base type.
                    BranchList allLocations = m_oDataAccess.GetAllLocation(m_oCurrentContainer.LocationID);
                    using (FormUnloadItemContainer selectBranch = new FormUnloadItemContainer(this.txtContainerCode.Text,
                        ((Container)m_oCurrentContainer).BranchName, allLocations))
                    {
                        // Cancelling the branch dialog unloads nothing, but the refresh below
                        // still runs.
                        if (selectBranch.ShowDialog(this) == DialogResult.OK)
                        {
                            UnloadContainer((ItemContainer)lstItems.Items[lstItems.SelectedItems[0].Index].Tag,
                                selectBranch.SelectedBranch, isUnloadChildren);
                        }
                    }

                    RefreshItems();
                    this.Cursor = Cursors.Default;

                }
            }
        }
        /// <summary>
        /// Unloads one row, optionally emptying the child containers first. All unloads use the
        /// same chosen branch, which may be null. The form's baseline list is reloaded at the end.
        /// </summary>
        private void UnloadContainer(ItemContainer item, Branch selectedBranch, bool isUnloadChildren)
        {
            if (isUnloadChildren && item.ItemType == ItemTypeInventoryTransfer.Container)
            {
                List<ContainerWithQuantity> containers = new List<ContainerWithQuantity>();
                // Children are looked up by the loaded container's own ID, item.ItemID, not by the
                // form's container. Every item in each child is unloaded before the loaded
                // container itself.
                foreach (int containerId in m_oDataAccess.GetChildContainerIDs((int)item.ItemID))
                {
                    containers.Add(m_oDataAccess.GetContainer((int)containerId));
                }

                foreach (ContainerWithQuantity container in containers)
                {
                    var lstItemContainer = m_oDataAccess.GetAllItemsForContainer(container.ContainerID);
                    foreach (ItemContainer itemContainer in lstItemContainer)
                    {
                        UnloadItemContainer(itemContainer, selectedBranch);
                    }
                }
                //unload parent container
                UnloadItemContainer(item, selectedBranch);
            }
            else //unload only selected container
            {
                UnloadItemContainer(item, selectedBranch);
            }

            // The baseline is reloaded so later transactions compare against the state after the
            // unload.
            if(m_oCurrentContainer != null)
                m_lOriginalItemContainer = m_oDataAccess.GetAllItemsForContainer(m_oCurrentContainer.ContainerID);
        }

        /// <summary>
        /// Removes one item from whichever container holds it. It moves part inventory between
        /// branches when needed, records the container transaction, and bubbles the change up that
        /// container's parents.
        /// </summary>
        private void UnloadItemContainer(ItemContainer item, Branch selectedBranch)
        {
            List<ItemContainer> alCurr = new List<ItemContainer>();
            alCurr = m_oDataAccess.GetAllItemsForContainer(item.ContainerID);
            // alOrg copies the list before removal. alCurr drops the first entry with a matching
            // ItemID, giving the after state without another database read.
            List<ItemContainer> alOrg = new List<ItemContainer>(alCurr);
            // Remove Item from item container list
            for (int i = 0; i < alCurr.Count; i++)
            {
                if (alCurr[i].ItemID == item.ItemID)
                {
                    alCurr.RemoveAt(i);
                    break;
                }
            }
            // The title depends on the item type, for example "Unload Workorder #" followed by the
            // code. Any other type leaves the title empty, and the container transaction is then
            // not saved.
            string containerTransactionTitle = string.Empty;
            if (item.ItemType == ItemTypeInventoryTransfer.Assembly)
            {
                containerTransactionTitle = "Unload Sequence #" + item.Code;
            }
            else if (item.ItemType == ItemTypeInventoryTransfer.Part)
            {
                containerTransactionTitle = "Unload Part " + item.Code;
            }
            else if (item.ItemType == ItemTypeInventoryTransfer.WorkOrder)
            {
                containerTransactionTitle = "Unload Workorder #" + item.Code;
            }
            else if (item.ItemType == ItemTypeInventoryTransfer.Container)
            {
                containerTransactionTitle = "Unload Container " + item.Code;
            }

            // Get the parents of the container to be recalculated for its quantity
            var alParents = m_oDataAccess.GetContainerAndAllParents(
                m_oDataAccess.GetContainer((int)item.ContainerID).ParentContainerID);

            // A part sent to a branch other than its own gets two location transactions: plus its
            // quantity at the chosen branch, and minus it at the branch GetParentBranch returns
            // for its old location. With no branch chosen, or the same branch, inventory location
            // is left as it is.
            if (item.ItemType == ItemTypeInventoryTransfer.Part && selectedBranch != null && item.LocationID != selectedBranch.BranchID)
            {                
                CreateLocationTransaction(item, selectedBranch, item.QtyOnHand);
                CreateLocationTransaction(item, m_oDataAccess.GetParentBranch(item.LocationID, true), -item.QtyOnHand);
            }

            // The chosen branch name is passed as text, or "" when no branch was chosen.
            m_oDataAccess.DeleteContainerItem(item.ContainerID, item.ItemID,
                item.LocationID, selectedBranch == null ? "" : selectedBranch.BranchName, item.ItemType);


            // The transaction is recorded on the container that actually held the item, which for
            // child containers is not the form's container.
            CreateContainerTransaction(m_oDataAccess.GetContainer((int)item.ContainerID),
                containerTransactionTitle, alOrg, alCurr);
            // Set negative the quantity on hand for parent count
            if (item.ItemType == ItemTypeInventoryTransfer.Part)
            {
                // This changes the caller's ItemContainer in place; a part row holding 3 now holds
                // -3.
                item.QtyOnHand = -item.QtyOnHand;
            }

            // The parent chain is read again after the deletion as the after side of the
            // bubble-up.
            List<ContainerWithQuantity> newAlParents = m_oDataAccess.GetContainerAndAllParents(
                m_oDataAccess.GetContainer((int)item.ContainerID).ParentContainerID);

            // Bubble-up the transaction caused by moving item out of container
            m_oDataAccess.BubbleUpContainerTransaction(item.ContainerID, containerTransactionTitle
                + " in container " + m_oDataAccess.GetContainer((int)item.ContainerID).ContainerCode, alParents, newAlParents);


        }

        /// <summary>
        /// Used for workorder/sequence when adding to target container.
        /// </summary>
        /// <param name="ItemID"></param>
        /// <param name="Code"></param>
        /// <param name="ItemType"></param>
        private void UnloadItemFromExistingContainer(int ItemID, string Code, ItemTypeInventoryTransfer ItemType)
        {
            // Only work orders and sequences are single-homed; parts and containers return without
            // any change.
            if (ItemType != ItemTypeInventoryTransfer.WorkOrder && ItemType != ItemTypeInventoryTransfer.Assembly)
                return;

            ContainerWithQuantity container = ItemType == ItemTypeInventoryTransfer.Assembly
                ? m_oDataAccess.GetContainerByAssemblyInstanceID(ItemID)
                : m_oDataAccess.GetContainerByWorkOrderID(ItemID);

            // No current container, or ID 0, means the item is not loaded anywhere.
            if (container == null || container.ContainerID == 0)
                return;

            // The total is read before deletion, and the new total is recorded as one less,
            // matching the quantity 1 these items are loaded with.
            double quantityBefore = m_oDataAccess.GetTotalQuantityOnHandOfContainer(container.ContainerID);

            // Get Previous/Other Container Parents
            var alParents = m_oDataAccess.GetContainerAndAllParents(container.ParentContainerID);
            m_oDataAccess.DeleteContainerItem(container.ContainerID, ItemID, 0, null, ItemType);
            // Get New/Target Container Parents
            var alParents2 = m_oDataAccess.GetContainerAndAllParents(container.ParentContainerID);
            // The title prefix follows the type, for example "Unload Sequence #" followed by the
            // code.
            string itemTypeText = ItemType == ItemTypeInventoryTransfer.Assembly ? "Sequence #" 
                : ItemType == ItemTypeInventoryTransfer.WorkOrder ? "Workorder #": "";

            ContainerTransaction ct = new ContainerTransaction();
            // This transaction uses the data layer's user, where the other transactions here use
            // the application user.
            ct.UserID = m_oDataAccess.User.UserID;
            ct.MachineID = m_oDataAccess.User.MachineID;
            ct.ContainerID = container.ContainerID;
            ct.ContainerType = container.ContainerTypeID;
            ct.Message = "";
            ct.PrevOnHandQuantity = quantityBefore;
            ct.OnHandQuantity = quantityBefore - 1;
            // Branch and parent are recorded as unchanged, since only the contents changed.
            ct.PrevParentBranchID = container.LocationID;
            ct.ParentBranchID = container.LocationID;
            ct.PrevParentContainerID = container.ParentContainerID;
            ct.ParentContainerID = container.ParentContainerID;
            ct.Title = "Unload " + itemTypeText + Code;
            m_oDataAccess.SaveContainerTransaction(ct);

            // Update quantity of Previous/Other Container Item in parents
            m_oDataAccess.BubbleUpContainerTransaction(container.ContainerID,
                ct.Title + " from container " + container.ContainerCode, alParents, alParents2);

        }

        /// <summary>
        /// Replaces the working list from the database and rebuilds every row in the same order, so
        /// row i matches m_lItemContainer[i].
        /// </summary>
        private void RefreshItems()
        {
            m_lItemContainer = m_oDataAccess.GetAllItemsForContainer(m_oCurrentContainer.ContainerID);

            // BeginUpdate suspends repainting while all rows are cleared and re-added.
            lstItems.BeginUpdate();
            lstItems.Items.Clear();
            ContainerWithQuantity containerTemp = null;
            for (int i = 0; i < m_lItemContainer.Count; i++)
            {
                ItemContainer temp = (ItemContainer)m_lItemContainer[i];
                ListViewItem lvi = new ListViewItem(temp.Code);
                lvi.SubItems.Add(temp.ItemType.ToString());
                // Nested containers show the total of their contents rather than their own
                // quantity of 1.
                if (temp.ItemType == ItemTypeInventoryTransfer.Container)
                {
                    lvi.SubItems.Add(m_oDataAccess.GetTotalQuantityOnHandOfContainer(temp.ItemID).ToString());
                }
                else
                {
                    lvi.SubItems.Add(temp.QtyOnHand.ToString());
                }
                lvi.SubItems.Add(temp.LocationName);
                lvi.SubItems.Add(temp.LocationBranchName);
                lvi.Tag = temp;
                // Inactive nested containers are shaded so they stand out in the list.
                if (temp.ItemType == ItemTypeInventoryTransfer.Container)
                {
                    containerTemp = m_oDataAccess.GetContainer(temp.ItemID);
                    if (containerTemp != null)
                    {
                        if (!containerTemp.IsActive)
                        {
                            lvi.BackColor = System.Drawing.Color.WhiteSmoke;
                        }
                    }
                }
                lstItems.Items.Add(lvi);
            }
            lstItems.EndUpdate();
        }
   
        /// <summary>
        /// For editing existing container qty.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void lstItems_DoubleClick(object sender, System.EventArgs e)
        {
            // Only parts are edited here, and only when editing is allowed and the container is
            // active. The selected row is read through m_lItemContainer by index, so a row must be
            // selected.
            if (tbbEdit.Enabled == true && chbIsActive.Checked == true &&
                m_lItemContainer[lstItems.SelectedItems[0].Index].ItemType == ItemTypeInventoryTransfer.Part)
            {
                // item is the working-list entry itself, so the changes below show up in
                // m_lItemContainer.
                ItemContainer item = m_lItemContainer[lstItems.SelectedItems[0].Index];
                using (FormEditItemContainer newForm = new FormEditItemContainer(item, lstItems.SelectedItems[0].SubItems[0].Text))
                {
                    if (newForm.ShowDialog(this) == DialogResult.OK)
                    {
                        string containerTransactionTitle = string.Empty;
                        if (item.ItemType == ItemTypeInventoryTransfer.Part)
                            containerTransactionTitle = "Part ";
                        else if (item.ItemType == ItemTypeInventoryTransfer.Assembly)
                            containerTransactionTitle = "Sequence #";
                        else if (item.ItemType == ItemTypeInventoryTransfer.WorkOrder)
                            containerTransactionTitle = "Workorder #";
                        else if (item.ItemType == ItemTypeInventoryTransfer.Container)
                            containerTransactionTitle = "Container ";

                        // For example, raising a part from 2 to 5 titles the record "Load Part "
                        // followed by the code, and lowering it gives "Unload Part ". Equal
                        // quantities keep just the type prefix.
                        if (item.QtyOnHand < newForm.myItem.QtyOnHand)
                            containerTransactionTitle = "Load " + containerTransactionTitle + item.Code;
                        else if (item.QtyOnHand > newForm.myItem.QtyOnHand)
                            containerTransactionTitle = "Unload " + containerTransactionTitle + item.Code;

                        // Save new child item to item container
                        ItemContainer c = new ItemContainer();
                        c.ItemID = item.ItemID;
                        c.ItemType = item.ItemType;
                        c.ContainerID = item.ContainerID;
                        c.LocationID = item.LocationID;
                        c.QtyOnHand = newForm.myItem.QtyOnHand - item.QtyOnHand;

                        // The remaining availability is the form's maximum less the new quantity;
                        // a maximum of 8 and a quantity of 5 leave 3.
                        item.QtyOnHand = newForm.myItem.QtyOnHand;
                        item.MaxQtyOnHand = newForm.myItem.MaxQtyOnHand - newForm.myItem.QtyOnHand;

                        // item is updated first, so m_lItemContainer carries the new quantity when
                        // its total is compared against the baseline.
                        CreateContainerTransaction(containerTransactionTitle, item);

                        // Get the parents of the container to be recalculated for its quantity
                        var alOrg = m_oDataAccess.GetContainerAndAllParents(m_oCurrentContainer.ParentContainerID);

                        // The new absolute quantity is saved, not the difference.
                        m_oDataAccess.UpdateAddContainerToItems(item.ItemID, item.ContainerID,
                            item.ItemType, item.QtyOnHand, item.LocationID, item.Code);

                        // Update the item container list so that they know the last update
                        m_lOriginalItemContainer = m_oDataAccess.GetAllItemsForContainer(m_oCurrentContainer.ContainerID);

                        var alCurr = m_oDataAccess.GetContainerAndAllParents(m_oCurrentContainer.ParentContainerID);

                        // Bubble-up the transaction caused by moving item to another branch
                        m_oDataAccess.BubbleUpContainerTransaction(m_oCurrentContainer.ContainerID, containerTransactionTitle
                            + " in container " + m_oCurrentContainer.ContainerCode, alOrg, alCurr);

                    }
                }
                // The list is rebuilt even when the edit dialog was cancelled.
                RefreshItems();
            }
        }

        /// <summary>
        /// Fills the baseline before the working list, so both start equal and the first change is
        /// measured from the loaded state.
        /// </summary>
        private void LoadItemContainers()
        {
            m_lOriginalItemContainer = m_oDataAccess.GetAllItemsForContainer(m_oCurrentContainer.ContainerID);
            RefreshItems();
        }
        /// <summary>
        /// Opens the type editor. Afterwards the type list is reloaded, and the current type stays
        /// selected.
        /// </summary>
        private void btnEdit_Click(object sender, System.EventArgs e)
        {

            ShowFormContainerType();
        }
        /// <summary>
        /// Loads sequences picked in the selector. IDs already listed are passed as text, for
        /// example "12,15".
        /// </summary>
        private void btnAddAssembly_Click(object sender, System.EventArgs e)
        {
            string currentItems = string.Join(",", m_lItemContainer.Where(x => x.ItemType == ItemTypeInventoryTransfer.Assembly).Select(x => x.ItemID));
            FormSelectAssemblyWO newForm = null;
            // Add mode passes container ID 0 to the selector.
            if (m_eStatus == Status.Edit)
            {
                newForm = new FormSelectAssemblyWO(m_oCurrentContainer.ContainerID, m_oDataAccess, currentItems);
            }
            else if (m_eStatus == Status.Add)
            {
                newForm = new FormSelectAssemblyWO(0, m_oDataAccess, currentItems);
            }

            newForm.SetupAssemblyView(false);
            if (newForm.ShowDialog(this) == DialogResult.OK)
            {
                for (var i = 0; i < newForm.myAssmWO.Count; i++)
                {
                    var addedItem = (ItemContainer)newForm.myAssmWO[i];
                    // A duplicate matches ID, code and type together; only new sequences are
                    // loaded.
                    var itemToAdd = m_lItemContainer.Any(x => x.ItemID.Equals(addedItem.ItemID)
                        && (x.Code.Equals(addedItem.Code) && x.ItemType.Equals(addedItem.ItemType)));

                    //Do not add duplicates
                    if (!itemToAdd)
                    {
                        // Disassociate item to its current container (if any)
                        UnloadItemFromExistingContainer(addedItem.ItemID, addedItem.Code, addedItem.ItemType);

                        // The row shows only code, type and quantity, so the location columns stay
                        // blank for sequences.
                        ListViewItem lvi = new ListViewItem(addedItem.Code);
                        lvi.SubItems.Add(addedItem.ItemType.ToString());
                        lvi.SubItems.Add(addedItem.QtyOnHand.ToString());
                        lvi.Tag = addedItem;
                        lstItems.Items.Add(lvi);
                        m_lItemContainer.Add(addedItem);

                        string containerTransactionTitle = "Load Sequence #" + addedItem.Code;

                        // Runs before the baseline reload, so the quantity difference produces the
                        // "Load Sequence #" title.
                        CreateContainerTransaction(containerTransactionTitle, addedItem);

                        // Get the parents of the container to be recalculated for its quantity
                        var alOrg = m_oDataAccess.GetContainerAndAllParents(m_oCurrentContainer.ParentContainerID);
                        // Sequences are saved with quantity 1 at the container's branch, whatever
                        // QtyOnHand the selector returned.
                        m_oDataAccess.SaveContainerToItem(addedItem.ItemID, m_oCurrentContainer.ContainerID,
                            ItemTypeInventoryTransfer.Assembly, 1, m_oCurrentContainer.LocationID);


                        m_lOriginalItemContainer = m_oDataAccess.GetAllItemsForContainer(m_oCurrentContainer.ContainerID);
                        var alCurr = m_oDataAccess.GetContainerAndAllParents(m_oCurrentContainer.ParentContainerID);
                        m_oDataAccess.BubbleUpContainerTransaction(m_oCurrentContainer.ContainerID, containerTransactionTitle
                            + " in container " + m_oCurrentContainer.ContainerCode, alOrg, alCurr);

                    }
                }
            }
            // The selector is released on every path, including a cancelled dialog.
            newForm.Hide();
            newForm.Dispose();
        }
        /// <summary>
        /// Same steps as btnAddAssembly_Click but for work orders, using the work order view and
        /// the "Load Workorder #" title.
        /// </summary>
        private void btnAddWorkorder_Click(object sender, System.EventArgs e)
        {
            string currentItems = String.Join(",", m_lItemContainer.Where(x => x.ItemType == ItemTypeInventoryTransfer.WorkOrder).Select(x => x.ItemID));

            FormSelectAssemblyWO newForm = null;
            if (m_eStatus == Status.Edit)
            {
                newForm = new FormSelectAssemblyWO(m_oCurrentContainer.ContainerID, m_oDataAccess, currentItems);
            }
            else if (m_eStatus == Status.Add)
            {
                newForm = new FormSelectAssemblyWO(0, m_oDataAccess, currentItems);
            }

            newForm.SetupWorkorderView(false);
            if (newForm.ShowDialog(this) == DialogResult.OK)
            {
                for (var i = 0; i < newForm.myAssmWO.Count; i++)
                {
                    var addedItem = (ItemContainer)newForm.myAssmWO[i];

                    var itemToAdd = m_lItemContainer.Any(x => x.ItemID.Equals(addedItem.ItemID)
                        && (x.Code.Equals(addedItem.Code) && x.ItemType.Equals(addedItem.ItemType)));

                    //Do not add duplicates
                    if (!itemToAdd)
                    {
                        // Disassociate item to its current container (if any)
                        UnloadItemFromExistingContainer(addedItem.ItemID, addedItem.Code, addedItem.ItemType);

                        ListViewItem lvi = new ListViewItem(addedItem.Code);
                        lvi.SubItems.Add(addedItem.ItemType.ToString());
                        lvi.SubItems.Add(addedItem.QtyOnHand.ToString());
                        lvi.Tag = addedItem;
                        lstItems.Items.Add(lvi);
                        m_lItemContainer.Add(addedItem);

                        string containerTransactionTitle = "Load Workorder #" + addedItem.Code;

                        CreateContainerTransaction(containerTransactionTitle, addedItem);

                        // Get the parents of the container to be recalculated for its quantity
                        var alOrg = m_oDataAccess.GetContainerAndAllParents(m_oCurrentContainer.ParentContainerID);
                        // Work orders are saved with quantity 1 at the container's branch.
                        m_oDataAccess.SaveContainerToItem(addedItem.ItemID, m_oCurrentContainer.ContainerID,
                            ItemTypeInventoryTransfer.WorkOrder, 1, m_oCurrentContainer.LocationID);

                        m_lOriginalItemContainer = m_oDataAccess.GetAllItemsForContainer(m_oCurrentContainer.ContainerID);
                        var alCurr = m_oDataAccess.GetContainerAndAllParents(m_oCurrentContainer.ParentContainerID);
                        m_oDataAccess.BubbleUpContainerTransaction(m_oCurrentContainer.ContainerID, containerTransactionTitle
                            + " in container " + m_oCurrentContainer.ContainerCode, alOrg, alCurr);
                    }
                }
            }
            newForm.Hide();
            newForm.Dispose();
        }
        /// <summary>
        /// Loads nested containers picked in FormSelectContainer. Containers already in the list
        /// are skipped, and the rest are recorded and bubbled up like other loads.
        /// </summary>
        private void AddContainer()
        {
            FormSelectContainer newForm = new FormSelectContainer();
            // All containers from GetContainerList go to the selector together with the current
            // container.
            List<Container> containers = m_oDataAccess.GetContainerList(null, null, true);
            newForm.Initialize(containers, m_oDataAccess, m_oCurrentContainer);

            if (newForm.ShowDialog(this) == DialogResult.OK)
            {
                foreach (Container c in newForm.SelectedContainers)
                {
                    bool itemExist = false;
                    foreach (ListViewItem lvitem in lstItems.Items)
                    {
                        // Existing nested containers are found by the Type column text and then by
                        // ItemID.
                        if (lvitem.SubItems[1].Text == ItemTypeInventoryTransfer.Container.ToString())
                        {
                            ItemContainer temp = (ItemContainer)lvitem.Tag;
                            if (c.ContainerID == temp.ItemID)
                            {
                                itemExist = true;
                                break;
                            }
                        }
                    }
                    if (!itemExist)
                    {
                        ItemContainer itemContainer = new ItemContainer();
                        itemContainer.ItemID = c.ContainerID;
                        itemContainer.ContainerID = m_oCurrentContainer.ContainerID;
                        itemContainer.ItemType = ItemTypeInventoryTransfer.Container;
                        itemContainer.QtyOnHand = 1;
                        itemContainer.Code = c.ContainerCode;
                        // Nested containers have no location of their own, so LocationID is 0 and
                        // the names are empty.
                        itemContainer.LocationID = 0;
                        itemContainer.LocationName = string.Empty;
                        itemContainer.LocationBranchName = string.Empty;

                        ListViewItem lvi = new ListViewItem(itemContainer.Code);
                        lvi.SubItems.Add(itemContainer.ItemType.ToString());
                        // The row shows the nested container's full contents, matching
                        // RefreshItems.
                        lvi.SubItems.Add(m_oDataAccess.GetTotalQuantityOnHandOfContainer(itemContainer.ItemID).ToString());
                        lvi.Tag = itemContainer;
                        if (!c.IsActive)
                        {
                            lvi.BackColor = System.Drawing.Color.WhiteSmoke;
                        }

                        lstItems.Items.Add(lvi);
                        m_lItemContainer.Add(itemContainer);

                        string containerTransactionTitle = "Load Container " + itemContainer.Code;

                        CreateContainerTransaction(containerTransactionTitle, itemContainer);

                        // Get the parents of the container to be recalculated for its quantity
                        var alOrg = m_oDataAccess.GetContainerAndAllParents(m_oCurrentContainer.ParentContainerID);
                        // Nested containers are saved with quantity 1 at the parent's branch.
                        m_oDataAccess.SaveContainerToItem(c.ContainerID, m_oCurrentContainer.ContainerID,
                            ItemTypeInventoryTransfer.Container, 1, m_oCurrentContainer.LocationID);

                        m_lOriginalItemContainer = m_oDataAccess.GetAllItemsForContainer(m_oCurrentContainer.ContainerID);
                        var alCurr = m_oDataAccess.GetContainerAndAllParents(m_oCurrentContainer.ParentContainerID);
                        m_oDataAccess.BubbleUpContainerTransaction(m_oCurrentContainer.ContainerID, containerTransactionTitle
                            + " in container " + m_oCurrentContainer.ContainerCode, alOrg, alCurr);
                    }
                }
            }
        }
        /// <summary>
        /// Opens the container type editor and then reloads the type list. The current container's
        /// type is reselected, or the first type when there is no container.
        /// </summary>
        private void ShowFormContainerType()
        {
            using (FormContainerType formContainerType = new FormContainerType(this.Icon, m_oDataAccess, m_oAppObject))
            {
                if (this.cboType.Items.Count == 0)
                {
                    // With no types yet, the editor opens straight into adding one.
                    formContainerType.btnAddClick();
                }
                formContainerType.ShowDialog(this);
            }

            // Refresh Container Type
            this.cboType.Items.Clear();
            this.m_lContainerTypes = m_oDataAccess.GetAllContainerTypes();
            for (int i = 0; i < m_lContainerTypes.Count; i++)
            {
                this.cboType.Items.Add(m_lContainerTypes[i]);
                // The loop sets the index each time a matching type is added, so the last match
                // wins.
                if (m_oCurrentContainer != null && m_lContainerTypes[i].ContainerTypeID == this.m_oCurrentContainer.ContainerTypeID)
                {
                    this.cboType.SelectedIndex = i;
                }
            }

            if (m_oCurrentContainer == null && this.cboType.Items.Count > 0)
            {
                // Setting the index raises cboType_SelectedIndexChanged, which in Add mode
                // regenerates the code for the type.
                this.cboType.SelectedIndex = 0;
            }
        }
        /// <summary>
        /// Only new containers get generated codes; an existing container's code is left as it is.
        /// </summary>
        private void cboType_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            if (m_eStatus == Status.Add)
            {
                FillContainerCode();
            }
        }
        /// <summary>
        /// Writes the proposed code for the selected type, selecting the first type if none is
        /// selected. With no types it warns and opens the type editor.
        /// </summary>
        private void FillContainerCode()
        {
            if (cboType.Items.Count > 0)
            {
                if (cboType.SelectedIndex < 0)
                {
                    cboType.SelectedIndex = 0;
                }
                ContainerType ct = (ContainerType)cboType.Items[cboType.SelectedIndex];
                // ToString("000") pads to at least three digits: Number 7 gives BOX-008, and
                // Number 999 gives BOX-1000.
                txtContainerCode.Text = ct.Prefix + "-" + (ct.Number + 1).ToString("000");
            }
            else
            {
                ZALDETIABox.Show("No Container Type has been defined, please add new Container Type", 
                    "Warning", MessageBoxButtons.OK);
                ShowFormContainerType();
            }
        }

        /// <summary>
        /// Routes each toolbar button to its handler. Edit and Unload need a selected row, and
        /// Unload All needs at least one row.
        /// </summary>
        private void toolBar1_ButtonClick(object sender, System.Windows.Forms.ToolBarButtonClickEventArgs e)
        {
            if (e.Button == this.tbbAdd)
            {
                this.btnAddItem_Click(null, EventArgs.Empty);
            }
            else if (e.Button == this.tbbEdit)
            {
                if (lstItems.SelectedItems.Count > 0)
                {
                    this.lstItems_DoubleClick(null, EventArgs.Empty);
                }
            }
            else if (e.Button == this.tbbDelete)
            {
                if (lstItems.SelectedItems.Count > 0)
                {
                    this.btnRemoveItem_Click(null, EventArgs.Empty);
                }
            }
            else if (e.Button == this.tbbPrint)
            {
                // The Print button itself prints a label; the report is reached through the
                // dropdown.
                this.mnuPrintLabel_Click(null, EventArgs.Empty);
            }
            else if (e.Button == this.tbbUnloadAll)
            {
                if (lstItems.Items.Count > 0)
                {
                    // The dialog is built up front but shown only if some row is a container.
                    // Otherwise isConfirmed stays true, and child unloading keeps the default of
                    // checked.
                    bool isConfirmed = true;
                    var newDialog = new FormConfirmationDialog();                     
                    newDialog.lblMessage.Text = "Are you sure you want to unload all items?";
                    newDialog.chkInclude.Text = "Also unload child container(s)";
                    newDialog.chkInclude.Checked = true;

                    foreach (object item in lstItems.Items)
                    {
                        if (((ItemContainer)((ListViewItem)item).Tag).ItemType == ItemTypeInventoryTransfer.Container)
                        {
                            newDialog.ShowDialog(this);
                            isConfirmed = (newDialog.DialogResult == DialogResult.OK);
                            break;
                        }
                    }

                    bool isUnloadChildren = newDialog.chkInclude.Checked;
                    newDialog.Dispose();

                    if (isConfirmed)
                    {
                        this.Cursor = Cursors.WaitCursor;
                        ItemContainer item;
                        // A branch is asked for only when some part's parent branch differs from
                        // the container's branch. Otherwise every row is unloaded with a null
                        // branch, which skips location transactions.
                        bool isLocationChanged = false;
                        foreach (object obj in lstItems.Items)
                        {
                            item = (ItemContainer)((ListViewItem)obj).Tag;
                            if (item.ItemType == ItemTypeInventoryTransfer.Part && this.m_oCurrentContainer.LocationID !=
                                this.m_oDataAccess.GetParentBranchID(item.LocationID, true))
                            {
                                isLocationChanged = true;
                                break;
                            }
                        }
                        if (isLocationChanged)
                        {
                            BranchList allLocations = m_oDataAccess.GetAllLocation(this.m_oCurrentContainer.LocationID);
                            FormUnloadItemContainer selectBranch = new FormUnloadItemContainer(this.txtContainerCode.Text,
                                ((Container)m_oCurrentContainer).BranchName, allLocations);
                            // Cancelling the branch dialog leaves every item loaded, but the list
                            // is still refreshed.
                            if (selectBranch.ShowDialog(this) == DialogResult.OK)
                            {
                                foreach (ListViewItem obj in lstItems.Items)
                                {
                                    this.UnloadContainer((ItemContainer)obj.Tag, selectBranch.SelectedBranch, isUnloadChildren);
                                }
                            }
                            selectBranch.Dispose();
                        }
                        else
                        {
                            foreach (ListViewItem obj in lstItems.Items)
                            {
                                this.UnloadContainer((ItemContainer)obj.Tag, null, isUnloadChildren);
                            }
                        }

                        // Rows are unloaded before the view is rebuilt, so the loop above walks
                        // the list as it was.
                        RefreshItems();
                        this.Cursor = Cursors.Default;
                    }
                }
            }
        }

        /// <summary>
        /// Allows caller to specified which container to unload and containerItems
        /// </summary>
        /// <param name="containerId"></param>
        /// <param name="items"></param>
        public void UnloadContainerByID(int containerId, List<ItemContainer> items)
        {
            // Unloads a list of items supplied by the caller for any container, with the same
            // branch rule as Unload All, but the confirmation always appears. DialogResult starts
            // as Cancel and becomes OK only after items are unloaded; an empty list or a declined
            // dialog leaves Cancel.
            List<ItemContainer> containerItems = items;
            ContainerWithQuantity container = m_oDataAccess.GetContainer(containerId);
            DialogResult = DialogResult.Cancel;

            if (containerItems.Count > 0)
            {
                FormConfirmationDialog newDialog = new FormConfirmationDialog();
                newDialog.lblMessage.Text = "Are you sure you want to unload selected container?";
                newDialog.chkInclude.Text = "Also unload child container(s)";
                newDialog.chkInclude.Checked = true;
                newDialog.ShowDialog(this);
                if (newDialog.DialogResult == DialogResult.OK)
                {
                    this.Cursor = Cursors.WaitCursor;
                    bool isLocationChanged = false;
                    bool isUnloadChildren = newDialog.chkInclude.Checked;
                    foreach (ItemContainer item in containerItems)
                    {
                        // The branch comparison uses the given container's location, not the
                        // form's.
                        if (item.ItemType == ItemTypeInventoryTransfer.Part && container.LocationID !=
                            this.m_oDataAccess.GetParentBranchID(item.LocationID, true))
                        {
                            isLocationChanged = true;
                            break;
                        }
                    }

                    if (isLocationChanged)
                    {
                        BranchList allLocations = m_oDataAccess.GetAllLocation(container.LocationID);
                        FormUnloadItemContainer selectBranch = new FormUnloadItemContainer(container.ContainerCode,
                            container.BranchName, allLocations);
                        if (selectBranch.ShowDialog(this) == DialogResult.OK)
                        {
                            foreach (ItemContainer item in containerItems)
                            {
                                this.UnloadContainer(item, selectBranch.SelectedBranch, isUnloadChildren);
                            }
                            DialogResult = DialogResult.OK;
                        }
                        selectBranch.Dispose();
                    }
                    else
                    {
                        foreach (ItemContainer item in containerItems)
                        {
                            this.UnloadContainer(item, null, isUnloadChildren);
                        }

                        DialogResult = DialogResult.OK;
                    }

                    this.Cursor = Cursors.Default;
                }
                newDialog.Dispose();
            }
        }
        #endregion

        /// <summary>
        /// Menu entry for loading parts; same as the Load toolbar button.
        /// </summary>
        private void miPart_Click(object sender, System.EventArgs e)
        {
            btnAddItem_Click(sender, e);
        }

        /// <summary>
        /// Menu entry for loading sequences.
        /// </summary>
        private void miAssembly_Click(object sender, System.EventArgs e)
        {
            btnAddAssembly_Click(sender, e);
        }

        /// <summary>
        /// Menu entry for loading work orders.
        /// </summary>
        private void miWorkorder_Click(object sender, System.EventArgs e)
        {
            btnAddWorkorder_Click(sender, e);
        }

        /// <summary>
        /// Keeps the branch consistent with the parent: "None" unlocks the branch and restores the
        /// original location, while a real parent locks the branch to the parent's.
        /// </summary>
        private void cboParent_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            if (cboParent.SelectedIndex == 0)
            {
                this.cboLocation.Enabled = true;
                // added so when edit mode is chosen more than once no null value is assigned to the position index >-1, set based on m_oOriginalContainer like in SaveContainer logic
                cboLocation.SelectedIndex = -1;
                for (int i = 0; i < cboLocation.Items.Count; i++)
                {
                    // In Add mode there is no original container, so no branch ends up selected
                    // here.
                    if (m_oOriginalContainer != null && ((Branch)cboLocation.Items[i]).BranchID == m_oOriginalContainer.LocationID)
                    {
                        cboLocation.SelectedIndex = i;
                        break;
                    }
                }
            }
            else
            {            
                // The branch becomes the one GetParentBranch returns for the parent's LocationID,
                // assigned through SelectedItem.
                cboLocation.Enabled = false;
                this.cboLocation.SelectedItem = this.m_oDataAccess.GetParentBranch(
                    ((Container)cboParent.SelectedItem).LocationID, false);
            }
        }
        /// <summary>
        /// Enables or disables the editing controls. Read-only mode disables them all, and
        /// otherwise each control still needs its permission.
        /// </summary>
        private void SetReadonly(bool readOnly)
        {
            cboLocation.Enabled = !readOnly;
            txtDescription.ReadOnly = readOnly;
            cboType.Enabled = !readOnly;
            // canEdit uses the same mode-specific key as Initialize, for example
            // "TPContainerEdit"; the type editor button needs "TPContainerTypeView".
            bool canEdit = BaseDataAccess.GetUserSecurity(m_oAppObject.User, "TPContainer" + m_eStatus.ToString());
            btnEdit.Enabled = !readOnly && BaseDataAccess.GetUserSecurity(m_oAppObject.User, "TPContainerTypeView");
            cboParent.Enabled = !readOnly;
            chkInternal.Enabled = !readOnly;
            btnSave.Enabled = !readOnly && canEdit;
            tbbAdd.Enabled = !readOnly && canEdit;
            tbbEdit.Enabled = !readOnly && canEdit;
            tbbDelete.Enabled = !readOnly && canEdit;
            tbbUnloadAll.Enabled = !readOnly && canEdit;
        }
        /// <summary>
        /// Prints labels for the saved container; does nothing in Add mode. The container and its
        /// items go to the reports through a temporary XML file.
        /// </summary>
        private void mnuPrintLabel_Click(object sender, System.EventArgs e)
        {
            string rootFolder;
            string fileName;

            if (this.m_oOriginalContainer != null)
            {
                rootFolder = typeof(FormContainer).Assembly.Location;
                rootFolder = Path.GetDirectoryName(rootFolder);
                // The GUID-named file sits in the folder of the executing assembly and is deleted
                // once the chooser closes.
                fileName = Path.Combine(rootFolder, System.Guid.NewGuid().ToString() + ".xml");
                using (StreamWriter writer = new StreamWriter(fileName, false))
                {
                    var alItems = m_oDataAccess.GetAllItemsForContainer(this.m_oOriginalContainer.ContainerID);
                    // The serialized container and items are wrapped in a Containers root element.
                    writer.Write("<Containers>" + this.m_oOriginalContainer.GetSerialization(alItems, true) + "</Containers>");
                    writer.Flush();
                    writer.Close();
                }

                var userName = this.GetUserOrCreateNewUserWithNameAndMachineID();
                // Label reports of this type are listed for the user that
                // GetUserOrCreateNewUserWithNameAndMachineID resolves.
                ArrayList alReport = m_oDataAccess.GetReports(SchedulerActiveReportTypes.LabelByContainerSequence, userName);
                var newReport = new TransactionControl.Reporting(m_oDataAccess, fileName, userName);
                using (ReportChooser newForm = new ReportChooser(alReport))
                {
                    // The chooser raises PrintReports and ViewReport, which the Reporting object
                    // handles with the XML file.
                    newForm.PrintReports += newReport.PrintReports;
                    newForm.ViewReport += newReport.ViewReport;
                    newForm.ShowDialog(this);
                }

                // The file is removed only after the chooser has been closed.
                File.Delete(fileName);
            }
        }
        /// <summary>
        /// Returns the m_oAppObject.User, then returns the m_oDataAccess.User (note this is for printing reports).
        /// If both are null, then it returns a new user with the username of the known (either one) and the machine name of the known (either one).
        /// </summary>
        /// <returns></returns>
        private clsUser GetUserOrCreateNewUserWithNameAndMachineID()
        {
            // Picks a user for reporting. The application user is used when it has both a name and
            // a machine ID, then the data layer's user under the same test; otherwise the fields
            // are combined. For example, an application user with a name but no machine ID, and a
            // data user with a machine ID, give a new user with that name and machine ID.
            clsUser user = null;
            var applicationObjectUserExists = m_oAppObject != null && m_oAppObject.User != null && !String.IsNullOrWhiteSpace(m_oAppObject.User.UserName);
            var applicationObjectUserMachineIDExists = m_oAppObject != null && m_oAppObject.User != null && m_oAppObject.User.MachineID != null;

            var userExists = m_oDataAccess != null && m_oDataAccess.User != null && !String.IsNullOrWhiteSpace(m_oDataAccess.User.UserName);
            var userMachineIDExists = m_oDataAccess != null && m_oDataAccess.User != null && m_oDataAccess.User.MachineID != null;

            var userNameExists = applicationObjectUserExists | userExists;
            var userMachineIDExists2 = applicationObjectUserMachineIDExists | userMachineIDExists;

            // The single-bar operators above are plain boolean ORs; both sides are already
            // computed.
            if (applicationObjectUserExists && applicationObjectUserMachineIDExists)
                user = m_oAppObject.User;
            else if (userExists && userMachineIDExists)
                user = m_oDataAccess.User;
            else
            {
                // With neither a name nor a machine ID anywhere, no user is created and null is
                // returned.
                if (userNameExists || userMachineIDExists2)
                    user = new clsUser();
                if (applicationObjectUserExists)
                    user.UserName = m_oAppObject.User.UserName;
                else if (userExists)
                    user.UserName = m_oDataAccess.User.UserName;
                if (applicationObjectUserMachineIDExists)
                    user.MachineID = m_oAppObject.User.MachineID;
                else if (userMachineIDExists)
                    user.MachineID = m_oDataAccess.User.MachineID;
            }

            return user;
        }
        /// <summary>
        /// Builds report XML for the saved container and offers the report type that matches its
        /// Internal flag, then deletes the temporary file.
        /// </summary>
        private void mnuPrintReport_Click(object sender, System.EventArgs e)
        {
            // Without an original container the XML and the folder stay empty, so an empty file is
            // written under a relative name.
            string xmlTest = "";
            string rootFolder = string.Empty;

            // The timer wraps the whole report run, including the time the chooser stays open.
            using (var timer = new ViewPerformanceTimer("mnuPrintReport_Click", "Finished generating report XML for container"))
            {

                if (this.m_oOriginalContainer != null)
                {
                    xmlTest = "<ContainerReport>";
                    var alItems = m_oDataAccess.GetAllItemsForContainer(this.m_oOriginalContainer.ContainerID);
                    xmlTest += this.m_oOriginalContainer.GetSerialization(alItems, true);
                    xmlTest += "</ContainerReport>";

                    rootFolder = typeof(FormContainer).Assembly.Location;
                    rootFolder = Path.GetDirectoryName(rootFolder);
                }

                var fileName = Path.Combine(rootFolder, System.Guid.NewGuid().ToString() + ".xml");

                using (StreamWriter writer = new StreamWriter(fileName, false))
                {
                    writer.Write(xmlTest);
                    writer.Flush();
                    writer.Close();
                }

                var alReport = new ArrayList();
                var user = this.GetUserOrCreateNewUserWithNameAndMachineID();

                // The Internal flag chooses between the internal and external container reports.
                var rpt = this.m_oCurrentContainer.Internal == true ?
                    SchedulerActiveReportTypes.ContainerAndMaterialInternal : SchedulerActiveReportTypes.ContainerAndMaterialExternal;
                alReport.AddRange(m_oDataAccess.GetReports(rpt, user));
                // The user's own reports and the default reports of that type are listed together.
                alReport.AddRange(m_oDataAccess.GetDefaultReports(rpt, user));

                var newReport = new TransactionControl.Reporting(m_oDataAccess, fileName, user);
                using (ReportChooser newForm = new ReportChooser(alReport))
                {
                    newForm.PrintReports += newReport.PrintReports;
                    newForm.ViewReport += newReport.ViewReport;
                    newForm.ShowDialog(this);
                }

                File.Delete(fileName);
            }
        }

        /// <summary>
        /// Menu entry for loading nested containers.
        /// </summary>
        private void miContainer_Click(object sender, System.EventArgs e)
        {
            AddContainer();
        }

        /// <summary>
        /// The container link is enabled only for a selected container row. When the selection
        /// clears, the link keeps its last state.
        /// </summary>
        private void lstItems_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            if (lstItems.SelectedItems.Count > 0)
            {
                if (((ItemContainer)lstItems.SelectedItems[0].Tag).ItemType == ItemTypeInventoryTransfer.Container)
                {
                    lnkContainer.Enabled = true;
                }
                else
                {
                    lnkContainer.Enabled = false;
                }
            }
        }

        /// <summary>
        /// Only checking Active unlocks the form; unchecking it changes nothing here.
        /// </summary>
        private void chbIsActive_CheckedChanged(object sender, System.EventArgs e)
        {
            if (chbIsActive.Checked == true)
            {
                SetReadonly(false);
            }
        }

        /// <summary>
        /// Shares the Edit Quantity path with double-click.
        /// </summary>
        private void mnuEditQuantity_Click(object sender, System.EventArgs e)
        {
            lstItems_DoubleClick(sender, e);
        }

        /// <summary>
        /// mnuListView_Popup enables this entry only for a single selected container, whose ItemID
        /// names the container to open.
        /// </summary>
        private void mnuDrillDown_Click(object sender, System.EventArgs e)
        {
            FormViewContainer frmViewContainer = new FormViewContainer(((ItemContainer)lstItems.SelectedItems[0].Tag).ItemID, m_oDataAccess);
            frmViewContainer.ShowDialog(this);
        }

        /// <summary>
        /// Enables the context menu entries according to the selected row, and disables both when
        /// nothing is selected.
        /// </summary>
        private void mnuListView_Popup(object sender, System.EventArgs e)
        {
            if (lstItems.Items.Count > 0 && lstItems.SelectedItems.Count > 0)
            {
                ItemContainer item = (ItemContainer)lstItems.SelectedItems[0].Tag;
                if (item.ItemType == ItemTypeInventoryTransfer.Container && lstItems.SelectedItems.Count == 1)
                {
                    mnuDrillDown.Enabled = true;
                }
                else
                {
                    mnuDrillDown.Enabled = false;
                }
                // Edit Quantity is enabled for parts and for rows with quantity above 1.
                if (item.QtyOnHand > 1 || item.ItemType == ItemTypeInventoryTransfer.Part)
                {
                    mnuEditQuantity.Enabled = true;
                }
                else
                {
                    mnuEditQuantity.Enabled = false;
                }
            }
            else
            {
                mnuEditQuantity.Enabled = false;
                mnuDrillDown.Enabled = false;
            }
        }

        /// <summary>
        /// Shows per-type totals for a selected container row; any other selection, or none, resets
        /// them to dashes.
        /// </summary>
        private void lstItems_Click(object sender, System.EventArgs e)
        {
            if (lstItems.SelectedItems.Count > 0)
            {
                ItemContainer item = (ItemContainer)lstItems.SelectedItems[0].Tag;
                if (item.ItemType == ItemTypeInventoryTransfer.Container)
                {
                    ShowTotalQuantityOnHand(item.ItemID);
                }
                else
                {
                    ClearQtyOnHandInfo();
                }
            }
            else
            {
                ClearQtyOnHandInfo();
            }
        }

        /// <summary>
        /// Resets all four totals to the dash placeholder the designer uses.
        /// </summary>
        private void ClearQtyOnHandInfo()
        {
            lblAssembly.Text = "-";
            lblWorkOrder.Text = "-";
            lblPart.Text = "-";
            lblContainer.Text = "-";
        }

        /// <summary>
        /// Sums the nested container's items by type. Nested containers inside it add their full
        /// contents. For example, parts of 2 and 3 plus one work order show Part 5 and WorkOrder 1.
        /// A null or empty list shows zeros.
        /// </summary>
        private void ShowTotalQuantityOnHand(int containerId)
        {
            List<ItemContainer> items = m_oDataAccess.GetAllItemsForContainer(containerId);
            double partTotalQty = 0;
            double woTotalQty = 0;
            double containerTotalQty = 0;
            double assemblyTotalQty = 0;

            if (items != null && items.Count > 0)
            {
                foreach (ItemContainer item in items)
                {
                    switch (item.ItemType)
                    {
                        case ItemTypeInventoryTransfer.Assembly:
                            assemblyTotalQty += item.QtyOnHand;
                            break;
                        case ItemTypeInventoryTransfer.WorkOrder:
                            woTotalQty += item.QtyOnHand;
                            break;
                        case ItemTypeInventoryTransfer.Container:
                            containerTotalQty += m_oDataAccess.GetTotalQuantityOnHandOfContainer(item.ItemID);
                            break;
                        case ItemTypeInventoryTransfer.Part:
                            partTotalQty += item.QtyOnHand;
                            break;
                    }
                }
            }

            lblAssembly.Text = assemblyTotalQty.ToString();
            lblWorkOrder.Text = woTotalQty.ToString();
            lblPart.Text = partTotalQty.ToString();
            lblContainer.Text = containerTotalQty.ToString();
        }

        /// <summary>
        /// Opens the selected nested container in a read-only view, or tells the user that nothing
        /// is selected.
        /// </summary>
        private void lnkContainer_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
        {
            if (lstItems.SelectedItems.Count > 0)
            {
                FormViewContainer frmViewContainer = new FormViewContainer(((ItemContainer)lstItems.SelectedItems[0].Tag).ItemID, m_oDataAccess);
                frmViewContainer.ShowDialog(this);
            }
            else
            {
                ZALDETIABox.Show("No item is selected", "Information", MessageBoxButtons.OK);
            }
        }
    }
}
