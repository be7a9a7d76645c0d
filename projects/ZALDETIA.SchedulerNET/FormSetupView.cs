/*
 * Dialog that creates, edits or copies a view definition: name, description, view type, data type,
 * optimization method, security setting, associated users and an ordered list of fields with
 * width, sort, group, filter and summary settings. The constructor fills the combo boxes and the
 * tree of available fields, then Initialize and PopulateGrid copy the view into the grid, whose
 * row order and row Tags mirror m_oView.Fields. Adds, removes and moves go through helpers that
 * change grid rows and the field list together, and cell edits write straight into the ViewField
 * objects. On OK the sort indices and other rules are checked, the form values are written to the
 * view and SaveView stores it with its users; a failed check or save keeps the dialog open.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using ZALDETIA.SchedulerNET.ToUser;
using ZALDETIA.User;
using ZALDETIA.View;
using TormeVex;
using System.Drawing;
using System.Data;
using System.Text;

namespace ZALDETIA.SchedulerNET
{
	/// <summary>
	/// This form is used primarily for a data viewer, but is also used for setting up various other public views.
	/// </summary>
	public partial class FormSetupView : System.Windows.Forms.Form
	{
		private HelpProvider hpHelpProvider;
		private const string HELP_FILE_NAME = "CalnoVio.chm";
		private const string HELP_FILE_TOPIC = "CalnoVio/Views/New_View_Form.htm";
		/// <summary>
		/// The view being edited; in copy mode the constructor replaces it with a clone after
		/// Initialize. Its Fields list is kept in grid row order, because row i's Tag is Fields[i]
		/// after PopulateGrid and the add, move and remove helpers update both.
		/// </summary>
		private IView m_oView = null;
		private BaseDataAccess m_oDA = null;
		/// <summary>
		/// ID given to a view built in btnOK_Click; the constructor sets it to 0.
		/// </summary>
		private int m_ID = 0;
		private bool m_bCopy = false;
		/// <summary>
		/// Area around a left mouse-down point that the pointer must leave before a row drag
		/// starts; Rectangle.Empty when the press was not on a row, which turns row dragging off.
		/// </summary>
		private Rectangle m_dragBox;
		/// <summary>
		/// Grid row index under the last left mouse-down; dgvSelected_MouseMove drags this row.
		/// </summary>
		private int m_iDragRowIndex;
		/// <summary>
		/// Column index of chWidth, the third grid column; right clicks and row drops select this
		/// cell in the target row.
		/// </summary>
		private const int WIDTH_COLUMN = 2;
		/// <summary>
		/// Read from the user's MPCannotEditDataViews right; when true the data type is locked to
		/// ScheduleView and OK is disabled for views of any other data type.
		/// </summary>
		private bool m_bCannotEditDataViews;
		#region controls

		private System.Windows.Forms.Label lblViewName;
		private System.Windows.Forms.TextBox textBoxName;
		private System.Windows.Forms.GroupBox groupBox1;
		private System.Windows.Forms.Button btnMoveDown;
		private System.Windows.Forms.Button btnMoveUp;
		private System.Windows.Forms.Button buttonOK;
		private System.Windows.Forms.Button buttonCancel;
		private System.Windows.Forms.Label lblDescription;
		private System.Windows.Forms.TextBox textBoxDescription;
		private System.Windows.Forms.Label lblViewType;
		private System.Windows.Forms.ComboBox comboBoxViewType;
		private System.Windows.Forms.Label lblDataType;
		private System.Windows.Forms.ComboBox comboBoxDataType;
		private System.Windows.Forms.Button btnFilter;
		private ZALDETIA.User.clsUser m_User;
		private ItemsToUserList m_oAssociatedUsers;
		private LinkLabel lnkUsers;
		private GroupBox grpAvailable;
		private TreeView tvAvailable;
		private DataGridView dgvSelected;
		private Button btnAdd;
		private Button btnRemove;
		private ContextMenuStrip cmsFields;
		private ToolStripMenuItem mnuMoveUp;
		private ToolStripMenuItem mnuMoveDown;
		private ToolStripMenuItem mnuFilter;
		private Button btnMoveToTop;
		private Button btnMoveToBottom;
		private ToolStripMenuItem mnuMoveToTop;
		private ToolStripMenuItem mnuMoveToBottom;
		private Button btnMoveSummariesToTop;
		private DataGridViewTextBoxColumn dataGridViewTextBoxColumn1;
		private DataGridViewTextBoxColumn dataGridViewTextBoxColumn2;
		private DataGridViewTextBoxColumn dataGridViewTextBoxColumn3;
		private DataGridViewTextBoxColumn dataGridViewTextBoxColumn4;
		private DataGridViewTextBoxColumn dataGridViewTextBoxColumn5;
		private Button btnFixSortErrors;

        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.Container components = null;
        private DataGidViewEnumComboBoxColumn<ViewFieldSummaryType> chSummaryType;
		private ToolTip ttInformation;
		private DataGridViewTextBoxColumn chName;
		private DataGridViewTextBoxColumn chType;
		private DataGridViewTextBoxColumn chWidth;
		private DataGridViewTextBoxColumn chSortOrder;
		private DataGridViewComboBoxColumn chSortDirection;
		private DataGridViewCheckBoxColumn chGroup;
		private DataGridViewTextBoxColumn chFilter;
		private Label lblSecurityPermission;
		private TextBox txtSecurityPermission;
		private Label lblUsers;
		private ComboBox ComboBoxOptimizationMethod;
		private Label lblOptimizationMethod;
		private CheckBox chkUseIndexedView;
		/// <summary>
		/// True while PopulateGrid clears and re-adds rows, so dgvSelected_SelectionChanged does
		/// not toggle buttons during the rebuild.
		/// </summary>
		private bool m_bLoadingData;

		/// <summary>
		/// Gets or sets the associated users for this object.
		/// This accessor is also responsible for updating the link text associated with displaying this information.
		/// </summary>
		private ItemsToUserList AssociatedUsers
		{
			get
			{
				return m_oAssociatedUsers;
			}
			set
			{
				// Setting the list also refreshes the link text, so code assigns the property
				// rather than the field to keep the two in step.
				m_oAssociatedUsers = value;
				lnkUsers.Text = ItemsToUserList.GetLinkText(value);
			}
		}
		#endregion

		#region initialization

		/// <summary>
		/// Order matters here: the SummaryType column must exist before any row is added, the
		/// optimization items before a SelectedIndex is set, and m_bCannotEditDataViews before
		/// SetupDefaults or SetupShippingDefaults read it. For a null view an empty view of
		/// oViewTypes is created; with bCopy, Initialize first loads the original and the clone
		/// then takes its place with ID 0.
		/// </summary>
		public FormSetupView(IView oView, BaseDataAccess oDA, clsUser oUser, bool bCopy, ViewTypes oViewTypes)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			#region Help Provider

			hpHelpProvider = new HelpProvider();

			hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
			hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
			hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
			hpHelpProvider.SetShowHelp(this, true);

            this.HelpButton = true;
			#endregion

			// Added after the designer columns, so it is the eighth column and receives the eighth
			// value of each row array built in PopulateGrid and AddField.
			chSummaryType = new DataGidViewEnumComboBoxColumn<ViewFieldSummaryType>("SummaryType", "Summary Type");
            chSummaryType.Name = "SummaryType";
			chSummaryType.FlatStyle = FlatStyle.Flat;
			dgvSelected.Columns.Add(chSummaryType);

			m_oView = oView;

			// Index 0 becomes "Large Result Set" and 1 "Small Result Set"; the view's
			// OptimizationMethod is converted to and from this index as an int.
			LoadOptimizationMethods();

			if (null == m_oView)
			{
				CreateDefaultView(oViewTypes);
				m_oView.ID = 0;

				//Setup the defaults for new views.
				//Do it here so that the default values can be overridden later
				//by different forms.
				ComboBoxOptimizationMethod.SelectedIndex = 1;
				chkUseIndexedView.Checked = true;
			}
			else
			{
				// The enum value is used directly as an item index, so its integer values must
				// match the order in which LoadOptimizationMethods adds the items.
				ComboBoxOptimizationMethod.SelectedIndex = (int)m_oView.OptimizationMethod;
				// The checkbox shows the opposite of IgnoreIndexedView; btnOK_Click inverts it
				// back.
				chkUseIndexedView.Checked = !m_oView.IgnoreIndexedView;
			}
			m_oDA = oDA;
			m_User = oUser;
			m_bCopy = bCopy;

			m_bCannotEditDataViews = BaseDataAccess.GetUserSecurity(m_User, "MPCannotEditDataViews");
			// The checkbox starts hidden and is shown only when the configuration enables the
			// toggle; its value is still written to the view on OK while hidden.
			if (m_oDA.SchedulerConfiguration.EnableIndexedViewToggle)
			{
				chkUseIndexedView.Visible = true;
			}

			// Shipping views get a fixed view type and their own field tree; any other type gets
			// every non-Shipping view type and the full field tree.
			if (oViewTypes == ViewTypes.Shipping)
			{
				SetupShippingDefaults();
			}
			else
			{
				SetupDefaults();
				SetupAvailableFields();
			}

			// Runs after the combo boxes are filled, so the SelectedItem assignments in Initialize
			// find matching items.
			Initialize();

			if( m_bCopy )
			{
				// CloneMe gives a separate view to edit, and ID 0 is the same value a new view
				// gets.
				m_oView = oView.CloneMe();
				m_oView.ID = 0;
				// The grid is rebuilt so its rows hold the clone's fields.
				PopulateGrid();
			}
			m_ID = 0;

            // Every other grid row uses the configured AlternateRowColor.
            DataGridViewCellStyle cellStyle = new DataGridViewCellStyle();
            cellStyle.BackColor = m_oDA.SchedulerConfiguration.AlternateRowColor;
			dgvSelected.AlternatingRowsDefaultCellStyle = cellStyle;
        }

		/// <summary>
		/// Maps the requested view type to a new empty view of the matching class; for a value with
		/// no case it shows an error and leaves m_oView unchanged.
		/// </summary>
		private void CreateDefaultView(ViewTypes viewType)
		{
			switch (viewType)
			{
                case ViewTypes.WorkOrder:
                    m_oView = new WorkOrderView();
                    break;
                case ViewTypes.Assembly:
                    m_oView = new AssemblyView();
                    break;
                case ViewTypes.SpecialOrderPart:
                    m_oView = new SpecialOrderPartView();
                    break;
                case ViewTypes.LineItem:
                    m_oView = new LineItemView();
                    break;
                case ViewTypes.Part:
                    m_oView = new PartView();
                    break;
                case ViewTypes.Container:
                    m_oView = new ContainerView();
                    break;
                case ViewTypes.InternalRequisition:
                    m_oView = new InternalRequisitionView();
                    break;
                case ViewTypes.Shipping:
                    m_oView = new ShippingView();
                    break;
                default:
                    MessageBox.Show("Could not find ViewType of " + ((ViewTypes)comboBoxViewType.SelectedItem).ToString(), "Setup View", MessageBoxButtons.OK, MessageBoxIcon.Error);
					break;
			}
		}
		#endregion

		#region Cleanup

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            if( disposing )
            {
                if (components != null)
                    components.Dispose();
            }
            base.Dispose(disposing);
		}
		#endregion

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.lblViewName = new System.Windows.Forms.Label();
            this.textBoxName = new System.Windows.Forms.TextBox();
            this.buttonOK = new System.Windows.Forms.Button();
            this.buttonCancel = new System.Windows.Forms.Button();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.btnFixSortErrors = new System.Windows.Forms.Button();
            this.btnMoveSummariesToTop = new System.Windows.Forms.Button();
            this.btnMoveToBottom = new System.Windows.Forms.Button();
            this.btnMoveToTop = new System.Windows.Forms.Button();
            this.dgvSelected = new System.Windows.Forms.DataGridView();
            this.chName = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chType = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chWidth = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chSortOrder = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chSortDirection = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.chGroup = new System.Windows.Forms.DataGridViewCheckBoxColumn();
            this.chFilter = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.cmsFields = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.mnuMoveToTop = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuMoveUp = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuMoveDown = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuMoveToBottom = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuFilter = new System.Windows.Forms.ToolStripMenuItem();
            this.btnFilter = new System.Windows.Forms.Button();
            this.btnMoveDown = new System.Windows.Forms.Button();
            this.btnMoveUp = new System.Windows.Forms.Button();
            this.chkUseIndexedView = new System.Windows.Forms.CheckBox();
            this.ComboBoxOptimizationMethod = new System.Windows.Forms.ComboBox();
            this.lnkUsers = new System.Windows.Forms.LinkLabel();
            this.textBoxDescription = new System.Windows.Forms.TextBox();
            this.lblDescription = new System.Windows.Forms.Label();
            this.lblViewType = new System.Windows.Forms.Label();
            this.comboBoxViewType = new System.Windows.Forms.ComboBox();
            this.lblDataType = new System.Windows.Forms.Label();
            this.comboBoxDataType = new System.Windows.Forms.ComboBox();
            this.grpAvailable = new System.Windows.Forms.GroupBox();
            this.tvAvailable = new System.Windows.Forms.TreeView();
            this.btnAdd = new System.Windows.Forms.Button();
            this.btnRemove = new System.Windows.Forms.Button();
            this.dataGridViewTextBoxColumn1 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.dataGridViewTextBoxColumn2 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.dataGridViewTextBoxColumn3 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.dataGridViewTextBoxColumn4 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.dataGridViewTextBoxColumn5 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.ttInformation = new System.Windows.Forms.ToolTip(this.components);
            this.lblSecurityPermission = new System.Windows.Forms.Label();
            this.txtSecurityPermission = new System.Windows.Forms.TextBox();
            this.lblUsers = new System.Windows.Forms.Label();
            this.lblOptimizationMethod = new System.Windows.Forms.Label();
			this.groupBox1.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.dgvSelected)).BeginInit();
			this.cmsFields.SuspendLayout();
			this.grpAvailable.SuspendLayout();
			this.SuspendLayout();
			// 
			// lblViewName
			// 
			this.lblViewName.AutoSize = true;
			this.lblViewName.Location = new System.Drawing.Point(12, 11);
			this.lblViewName.Name = "lblViewName";
			this.lblViewName.Size = new System.Drawing.Size(38, 13);
			this.lblViewName.TabIndex = 0;
			this.lblViewName.Text = "Name:";
            // 
            // textBoxName
            // 
            this.textBoxName.Location = new System.Drawing.Point(72, 7);
			this.textBoxName.MaxLength = 50;
            this.textBoxName.Name = "textBoxName";
            this.textBoxName.Size = new System.Drawing.Size(196, 20);
			this.textBoxName.TabIndex = 1;
			// 
			// buttonOK
			// 
			this.buttonOK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.buttonOK.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.buttonOK.Location = new System.Drawing.Point(881, 585);
			this.buttonOK.Name = "buttonOK";
			this.buttonOK.Size = new System.Drawing.Size(75, 23);
			this.buttonOK.TabIndex = 16;
			this.buttonOK.Text = "OK";
			this.buttonOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// buttonCancel
			// 
			this.buttonCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.buttonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.buttonCancel.Location = new System.Drawing.Point(963, 585);
			this.buttonCancel.Name = "buttonCancel";
			this.buttonCancel.Size = new System.Drawing.Size(75, 23);
			this.buttonCancel.TabIndex = 17;
			this.buttonCancel.Text = "Cancel";
			// 
			// groupBox1
			// 
			this.groupBox1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.groupBox1.Controls.Add(this.btnFixSortErrors);
            this.groupBox1.Controls.Add(this.btnMoveSummariesToTop);
            this.groupBox1.Controls.Add(this.btnMoveToBottom);
            this.groupBox1.Controls.Add(this.btnMoveToTop);
            this.groupBox1.Controls.Add(this.dgvSelected);
            this.groupBox1.Controls.Add(this.btnFilter);
            this.groupBox1.Controls.Add(this.btnMoveDown);
            this.groupBox1.Controls.Add(this.btnMoveUp);
            this.groupBox1.Location = new System.Drawing.Point(332, 142);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(703, 439);
            this.groupBox1.TabIndex = 15;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "Selected Fields";
            // 
            // btnFixSortErrors
            // 
            this.btnFixSortErrors.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnFixSortErrors.Location = new System.Drawing.Point(583, 198);
            this.btnFixSortErrors.Margin = new System.Windows.Forms.Padding(3, 3, 3, 0);
            this.btnFixSortErrors.Name = "btnFixSortErrors";
            this.btnFixSortErrors.Size = new System.Drawing.Size(114, 23);
            this.btnFixSortErrors.TabIndex = 6;
            this.btnFixSortErrors.Text = "Fix sort errors";
            this.ttInformation.SetToolTip(this.btnFixSortErrors, "Corrects any validation errors by assigning a new sort order to fields based upon" + 
        " group status, existing sort order, and location in the list.");
            this.btnFixSortErrors.Click += new System.EventHandler(this.btnFixSortErrors_Click);
            // 
            // btnMoveSummariesToTop
            // 
            this.btnMoveSummariesToTop.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnMoveSummariesToTop.Location = new System.Drawing.Point(583, 224);
            this.btnMoveSummariesToTop.Margin = new System.Windows.Forms.Padding(3, 3, 3, 0);
            this.btnMoveSummariesToTop.Name = "btnMoveSummariesToTop";
            this.btnMoveSummariesToTop.Size = new System.Drawing.Size(114, 23);
            this.btnMoveSummariesToTop.TabIndex = 7;
            this.btnMoveSummariesToTop.Text = "Move summaries";
            this.ttInformation.SetToolTip(this.btnMoveSummariesToTop, "Moves grouped and summarized fields to the top of the list. ");
            this.btnMoveSummariesToTop.Click += new System.EventHandler(this.btnMoveSummariesToTop_Click);
            // 
            // btnMoveToBottom
            // 
            this.btnMoveToBottom.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnMoveToBottom.Location = new System.Drawing.Point(583, 94);
            this.btnMoveToBottom.Margin = new System.Windows.Forms.Padding(3, 3, 3, 0);
            this.btnMoveToBottom.Name = "btnMoveToBottom";
            this.btnMoveToBottom.Size = new System.Drawing.Size(114, 23);
            this.btnMoveToBottom.TabIndex = 4;
            this.btnMoveToBottom.Text = "Move to bottom";
            this.btnMoveToBottom.Click += new System.EventHandler(this.btnMoveToBottom_Click);
            // 
            // btnMoveToTop
            // 
            this.btnMoveToTop.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnMoveToTop.Location = new System.Drawing.Point(583, 16);
            this.btnMoveToTop.Margin = new System.Windows.Forms.Padding(3, 3, 3, 0);
            this.btnMoveToTop.Name = "btnMoveToTop";
            this.btnMoveToTop.Size = new System.Drawing.Size(114, 23);
            this.btnMoveToTop.TabIndex = 1;
            this.btnMoveToTop.Text = "Move to top";
            this.btnMoveToTop.Click += new System.EventHandler(this.btnMoveToTop_Click);
            // 
            // dgvSelected
            // 
            this.dgvSelected.AllowDrop = true;
            this.dgvSelected.AllowUserToAddRows = false;
            this.dgvSelected.AllowUserToDeleteRows = false;
            this.dgvSelected.AllowUserToResizeRows = false;
            this.dgvSelected.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.dgvSelected.BackgroundColor = System.Drawing.SystemColors.Window;
            this.dgvSelected.ColumnHeadersHeight = 36;
            this.dgvSelected.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing;
            this.dgvSelected.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.chName,
            this.chType,
            this.chWidth,
            this.chSortOrder,
            this.chSortDirection,
            this.chGroup,
            this.chFilter});
            this.dgvSelected.ContextMenuStrip = this.cmsFields;
            this.dgvSelected.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter;
            this.dgvSelected.Location = new System.Drawing.Point(4, 33);
            this.dgvSelected.MultiSelect = false;
            this.dgvSelected.Name = "dgvSelected";
            this.dgvSelected.RowHeadersVisible = false;
            this.dgvSelected.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.dgvSelected.Size = new System.Drawing.Size(573, 402);
			this.dgvSelected.TabIndex = 0;
            this.dgvSelected.CellContentClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvSelected_CellContentClick);
			this.dgvSelected.CellEndEdit += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvSelected_CellEndEdit);
			this.dgvSelected.CellFormatting += new System.Windows.Forms.DataGridViewCellFormattingEventHandler(this.dgvSelected_CellFormatting);
			this.dgvSelected.SelectionChanged += new System.EventHandler(this.dgvSelected_SelectionChanged);
			this.dgvSelected.SortCompare += new System.Windows.Forms.DataGridViewSortCompareEventHandler(this.dgvSelected_SortCompare);
			this.dgvSelected.DragDrop += new System.Windows.Forms.DragEventHandler(this.dgvSelected_DragDrop);
			this.dgvSelected.DragEnter += new System.Windows.Forms.DragEventHandler(this.dgvSelected_DragEnter);
			this.dgvSelected.DragOver += new System.Windows.Forms.DragEventHandler(this.dgvSelected_DragOver);
			this.dgvSelected.MouseDown += new System.Windows.Forms.MouseEventHandler(this.dgvSelected_MouseDown);
			this.dgvSelected.MouseMove += new System.Windows.Forms.MouseEventHandler(this.dgvSelected_MouseMove);
			// 
			// chName
			// 
			this.chName.HeaderText = "Name";
			this.chName.Name = "chName";
			this.chName.ReadOnly = true;
			this.chName.Width = 60;
			// 
			// chType
			// 
			this.chType.HeaderText = "Type";
			this.chType.Name = "chType";
			this.chType.ReadOnly = true;
			this.chType.Width = 56;
			// 
			// chWidth
			// 
			this.chWidth.HeaderText = "Width";
			this.chWidth.Name = "chWidth";
			this.chWidth.ToolTipText = "Enter a width for the column";
			this.chWidth.Width = 60;
			// 
			// chSortOrder
			// 
			this.chSortOrder.HeaderText = "Sort Order";
			this.chSortOrder.Name = "chSortOrder";
			this.chSortOrder.Resizable = System.Windows.Forms.DataGridViewTriState.True;
			this.chSortOrder.ToolTipText = "Select a value for this columns sort order";
			this.chSortOrder.Width = 40;
			// 
			// chSortDirection
			// 
			this.chSortDirection.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.chSortDirection.HeaderText = "Sort Direction";
			this.chSortDirection.Items.AddRange(new object[] {
            "Asc",
            "Desc",
            "None"});
			this.chSortDirection.Name = "chSortDirection";
			this.chSortDirection.Width = 69;
			// 
			// chGroup
			// 
			this.chGroup.HeaderText = "Group";
			this.chGroup.Name = "chGroup";
			this.chGroup.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
			this.chGroup.Width = 40;
			// 
			// chFilter
			// 
			this.chFilter.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
			this.chFilter.HeaderText = "Filter";
			this.chFilter.Name = "chFilter";
			this.chFilter.ReadOnly = true;
			this.chFilter.ToolTipText = "Enter a filter for this field";
			// 
			// cmsFields
			// 
			this.cmsFields.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mnuMoveToTop,
            this.mnuMoveUp,
            this.mnuMoveDown,
            this.mnuMoveToBottom,
            this.mnuFilter});
			this.cmsFields.Name = "cmsFields";
			this.cmsFields.Size = new System.Drawing.Size(162, 114);
			// 
			// mnuMoveToTop
			// 
			this.mnuMoveToTop.Name = "mnuMoveToTop";
			this.mnuMoveToTop.Size = new System.Drawing.Size(161, 22);
			this.mnuMoveToTop.Text = "Move to top";
			this.mnuMoveToTop.Click += new System.EventHandler(this.btnMoveToTop_Click);
			// 
			// mnuMoveUp
			// 
			this.mnuMoveUp.Name = "mnuMoveUp";
			this.mnuMoveUp.Size = new System.Drawing.Size(161, 22);
			this.mnuMoveUp.Text = "Move up";
			this.mnuMoveUp.Click += new System.EventHandler(this.btnMoveUp_Click);
			// 
			// mnuMoveDown
			// 
			this.mnuMoveDown.Name = "mnuMoveDown";
			this.mnuMoveDown.Size = new System.Drawing.Size(161, 22);
			this.mnuMoveDown.Text = "Move down";
			this.mnuMoveDown.Click += new System.EventHandler(this.btnMoveDown_Click);
			// 
			// mnuMoveToBottom
			// 
			this.mnuMoveToBottom.Name = "mnuMoveToBottom";
			this.mnuMoveToBottom.Size = new System.Drawing.Size(161, 22);
			this.mnuMoveToBottom.Text = "Move to bottom";
			this.mnuMoveToBottom.Click += new System.EventHandler(this.btnMoveToBottom_Click);
			// 
			// mnuFilter
			// 
			this.mnuFilter.Name = "mnuFilter";
			this.mnuFilter.Size = new System.Drawing.Size(161, 22);
			this.mnuFilter.Text = "Filter...";
			this.mnuFilter.Click += new System.EventHandler(this.btnFilter_Click);
			// 
			// btnFilter
			// 
			this.btnFilter.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.btnFilter.Location = new System.Drawing.Point(583, 146);
			this.btnFilter.Margin = new System.Windows.Forms.Padding(3, 3, 3, 0);
			this.btnFilter.Name = "btnFilter";
			this.btnFilter.Size = new System.Drawing.Size(114, 23);
			this.btnFilter.TabIndex = 5;
			this.btnFilter.Text = "Filter...";
			this.btnFilter.Click += new System.EventHandler(this.btnFilter_Click);
			// 
			// btnMoveDown
			// 
			this.btnMoveDown.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.btnMoveDown.Location = new System.Drawing.Point(583, 68);
			this.btnMoveDown.Margin = new System.Windows.Forms.Padding(3, 3, 3, 0);
			this.btnMoveDown.Name = "btnMoveDown";
			this.btnMoveDown.Size = new System.Drawing.Size(114, 23);
			this.btnMoveDown.TabIndex = 3;
			this.btnMoveDown.Text = "Move down";
			this.btnMoveDown.Click += new System.EventHandler(this.btnMoveDown_Click);
			// 
			// btnMoveUp
			// 
			this.btnMoveUp.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.btnMoveUp.Location = new System.Drawing.Point(583, 42);
			this.btnMoveUp.Margin = new System.Windows.Forms.Padding(3, 3, 3, 0);
			this.btnMoveUp.Name = "btnMoveUp";
			this.btnMoveUp.Size = new System.Drawing.Size(114, 23);
			this.btnMoveUp.TabIndex = 2;
			this.btnMoveUp.Text = "Move up";
			this.btnMoveUp.Click += new System.EventHandler(this.btnMoveUp_Click);

			// 
			// chkUseIndexedView
			// 
			this.chkUseIndexedView.AutoSize = true;
			this.chkUseIndexedView.Location = new System.Drawing.Point(747, 60);
			this.chkUseIndexedView.Name = "chkUseIndexedView";
			this.chkUseIndexedView.Size = new System.Drawing.Size(184, 17);
			this.chkUseIndexedView.TabIndex = 10;
			this.chkUseIndexedView.Text = "Use indexed view when available";
			this.ttInformation.SetToolTip(this.chkUseIndexedView, "This controls whether the indexed view is used when it is available");
			this.chkUseIndexedView.UseVisualStyleBackColor = true;
			this.chkUseIndexedView.Visible = false;
			// 
			// ComboBoxOptimizationMethod
			// 
			this.ComboBoxOptimizationMethod.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.ComboBoxOptimizationMethod.Location = new System.Drawing.Point(747, 27);
			this.ComboBoxOptimizationMethod.Name = "ComboBoxOptimizationMethod";
			this.ComboBoxOptimizationMethod.Size = new System.Drawing.Size(185, 21);
			this.ComboBoxOptimizationMethod.TabIndex = 8;
			// 
			// lnkUsers
			// 
			this.lnkUsers.Location = new System.Drawing.Point(442, 107);
			this.lnkUsers.Name = "lnkUsers";
			this.lnkUsers.Size = new System.Drawing.Size(132, 16);
			this.lnkUsers.TabIndex = 11;
			this.lnkUsers.TabStop = true;
			this.lnkUsers.Text = "Users Security Setting";
			this.lnkUsers.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lnkUsers_LinkClicked);
			// 
			// textBoxDescription
			// 
			this.textBoxDescription.Location = new System.Drawing.Point(445, 4);
			this.textBoxDescription.MaxLength = 50;
			this.textBoxDescription.Name = "textBoxDescription";
			this.textBoxDescription.Size = new System.Drawing.Size(487, 20);
			this.textBoxDescription.TabIndex = 5;
			// 
			// lblDescription
			// 
			this.lblDescription.AutoSize = true;
			this.lblDescription.Location = new System.Drawing.Point(333, 7);
			this.lblDescription.Name = "lblDescription";
			this.lblDescription.Size = new System.Drawing.Size(63, 13);
			this.lblDescription.TabIndex = 4;
			this.lblDescription.Text = "Description:";
			// 
			// lblViewType
			// 
			this.lblViewType.AutoSize = true;
			this.lblViewType.Location = new System.Drawing.Point(12, 35);
			this.lblViewType.Name = "lblViewType";
			this.lblViewType.Size = new System.Drawing.Size(56, 13);
			this.lblViewType.TabIndex = 2;
			this.lblViewType.Text = "View type:";
			// 
			// comboBoxViewType
			// 
			this.comboBoxViewType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxViewType.Location = new System.Drawing.Point(72, 31);
			this.comboBoxViewType.Name = "comboBoxViewType";
			this.comboBoxViewType.Size = new System.Drawing.Size(196, 21);
			this.comboBoxViewType.TabIndex = 3;
			// 
			// lblDataType
			// 
			this.lblDataType.AutoSize = true;
			this.lblDataType.Location = new System.Drawing.Point(333, 29);
			this.lblDataType.Name = "lblDataType";
			this.lblDataType.Size = new System.Drawing.Size(56, 13);
			this.lblDataType.TabIndex = 6;
			this.lblDataType.Text = "Data type:";
			// 
			// comboBoxDataType
			// 
			this.comboBoxDataType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.comboBoxDataType.Location = new System.Drawing.Point(445, 26);
			this.comboBoxDataType.Name = "comboBoxDataType";
			this.comboBoxDataType.Size = new System.Drawing.Size(185, 21);
			this.comboBoxDataType.TabIndex = 7;
			// 
			// grpAvailable
			// 
			this.grpAvailable.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left)));
			this.grpAvailable.Controls.Add(this.tvAvailable);
			this.grpAvailable.Location = new System.Drawing.Point(12, 60);
			this.grpAvailable.Name = "grpAvailable";
			this.grpAvailable.Size = new System.Drawing.Size(256, 521);
			this.grpAvailable.TabIndex = 12;
			this.grpAvailable.TabStop = false;
			this.grpAvailable.Text = "Available Fields";
			// 
			// tvAvailable
			// 
			this.tvAvailable.AllowDrop = true;
			this.tvAvailable.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.tvAvailable.Location = new System.Drawing.Point(4, 16);
			this.tvAvailable.Name = "tvAvailable";
			this.tvAvailable.Size = new System.Drawing.Size(248, 501);
			this.tvAvailable.TabIndex = 0;
			this.tvAvailable.ItemDrag += new System.Windows.Forms.ItemDragEventHandler(this.tvAvailable_ItemDrag);
			this.tvAvailable.DragDrop += new System.Windows.Forms.DragEventHandler(this.tvAvailable_DragDrop);
			this.tvAvailable.DragEnter += new System.Windows.Forms.DragEventHandler(this.tvAvailable_DragEnter);
			// 
			// btnAdd
			// 
			this.btnAdd.Location = new System.Drawing.Point(276, 228);
			this.btnAdd.Name = "btnAdd";
			this.btnAdd.Size = new System.Drawing.Size(52, 36);
			this.btnAdd.TabIndex = 13;
			this.btnAdd.Text = ">";
			this.btnAdd.UseVisualStyleBackColor = true;
			this.btnAdd.Click += new System.EventHandler(this.btnAdd_Click);
			// 
			// btnRemove
			// 
			this.btnRemove.Location = new System.Drawing.Point(276, 272);
			this.btnRemove.Name = "btnRemove";
			this.btnRemove.Size = new System.Drawing.Size(52, 36);
			this.btnRemove.TabIndex = 14;
			this.btnRemove.Text = "<";
			this.btnRemove.UseVisualStyleBackColor = true;
			this.btnRemove.Click += new System.EventHandler(this.btnRemove_Click);
			// 
			// dataGridViewTextBoxColumn1
			// 
			this.dataGridViewTextBoxColumn1.HeaderText = "Name";
			this.dataGridViewTextBoxColumn1.Name = "dataGridViewTextBoxColumn1";
			this.dataGridViewTextBoxColumn1.ReadOnly = true;
			// 
			// dataGridViewTextBoxColumn2
			// 
			this.dataGridViewTextBoxColumn2.HeaderText = "Type";
			this.dataGridViewTextBoxColumn2.Name = "dataGridViewTextBoxColumn2";
			this.dataGridViewTextBoxColumn2.ReadOnly = true;
			this.dataGridViewTextBoxColumn2.Width = 70;
			// 
			// dataGridViewTextBoxColumn3
			// 
			this.dataGridViewTextBoxColumn3.HeaderText = "Width";
			this.dataGridViewTextBoxColumn3.Name = "dataGridViewTextBoxColumn3";
			this.dataGridViewTextBoxColumn3.ToolTipText = "Enter a width for the column";
			this.dataGridViewTextBoxColumn3.Width = 70;
			// 
			// dataGridViewTextBoxColumn4
			// 
			this.dataGridViewTextBoxColumn4.HeaderText = "Sort Order";
			this.dataGridViewTextBoxColumn4.Name = "dataGridViewTextBoxColumn4";
			this.dataGridViewTextBoxColumn4.ReadOnly = true;
			this.dataGridViewTextBoxColumn4.Resizable = System.Windows.Forms.DataGridViewTriState.True;
			this.dataGridViewTextBoxColumn4.ToolTipText = "Select a value for this columns sort order";
			this.dataGridViewTextBoxColumn4.Width = 35;
			// 
			// dataGridViewTextBoxColumn5
			// 
			this.dataGridViewTextBoxColumn5.HeaderText = "Filter";
			this.dataGridViewTextBoxColumn5.Name = "dataGridViewTextBoxColumn5";
			this.dataGridViewTextBoxColumn5.ReadOnly = true;
			this.dataGridViewTextBoxColumn5.ToolTipText = "Enter a filter for this field";
			// 
			// lblSecurityPermission
			// 
			this.lblSecurityPermission.AutoSize = true;
			this.lblSecurityPermission.Location = new System.Drawing.Point(333, 53);
			this.lblSecurityPermission.Name = "lblSecurityPermission";
			this.lblSecurityPermission.Size = new System.Drawing.Size(82, 13);
			this.lblSecurityPermission.TabIndex = 8;
			this.lblSecurityPermission.Text = "Security setting:";
			// 
			// txtSecurityPermission
			// 
			this.txtSecurityPermission.Location = new System.Drawing.Point(445, 53);
			this.txtSecurityPermission.MaxLength = 100;
			this.txtSecurityPermission.Name = "txtSecurityPermission";
			this.txtSecurityPermission.Size = new System.Drawing.Size(185, 20);
			this.txtSecurityPermission.TabIndex = 9;
			// 
			// lblUsers
			// 
			this.lblUsers.AutoSize = true;
			this.lblUsers.Location = new System.Drawing.Point(333, 107);
			this.lblUsers.Name = "lblUsers";
			this.lblUsers.Size = new System.Drawing.Size(37, 13);
			this.lblUsers.TabIndex = 10;
			this.lblUsers.Text = "Users:";
			// 
			// lblOptimizationMethod
			// 
			this.lblOptimizationMethod.AutoSize = true;
			this.lblOptimizationMethod.Location = new System.Drawing.Point(636, 29);
			this.lblOptimizationMethod.Name = "lblOptimizationMethod";
			this.lblOptimizationMethod.Size = new System.Drawing.Size(105, 13);
			this.lblOptimizationMethod.TabIndex = 18;
			this.lblOptimizationMethod.Text = "Optimization method:";
			// 
			// FormSetupView
			// 
			this.AcceptButton = this.buttonOK;
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.CancelButton = this.buttonCancel;
			this.ClientSize = new System.Drawing.Size(1046, 616);
			this.Controls.Add(this.chkUseIndexedView);
			this.Controls.Add(this.lblOptimizationMethod);
			this.Controls.Add(this.ComboBoxOptimizationMethod);
			this.Controls.Add(this.lblUsers);
			this.Controls.Add(this.txtSecurityPermission);
			this.Controls.Add(this.lblSecurityPermission);
			this.Controls.Add(this.btnRemove);
			this.Controls.Add(this.btnAdd);
			this.Controls.Add(this.grpAvailable);
			this.Controls.Add(this.textBoxDescription);
			this.Controls.Add(this.comboBoxDataType);
			this.Controls.Add(this.groupBox1);
			this.Controls.Add(this.buttonCancel);
			this.Controls.Add(this.comboBoxViewType);
			this.Controls.Add(this.lnkUsers);
			this.Controls.Add(this.lblDataType);
			this.Controls.Add(this.buttonOK);
			this.Controls.Add(this.lblDescription);
			this.Controls.Add(this.lblViewType);
			this.Controls.Add(this.textBoxName);
			this.Controls.Add(this.lblViewName);
			this.MinimizeBox = false;
			this.MinimumSize = new System.Drawing.Size(870, 400);
			this.Name = "FormSetupView";
			this.ShowIcon = false;
			this.ShowInTaskbar = false;
			this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Setup View";
			this.groupBox1.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.dgvSelected)).EndInit();
			this.cmsFields.ResumeLayout(false);
			this.grpAvailable.ResumeLayout(false);
			this.ResumeLayout(false);
			this.PerformLayout();

        }
		#endregion

		#region View types and defaults

		/// <summary>
		/// Fills the controls for a shipping view: the view type is fixed to Shipping, the data
		/// type list is filled as in SetupDefaults, and the tree lists shipping, work order extra,
		/// quote header, image, assembly instruction and line item extra data fields, plus the
		/// split assembly field when split assemblies are allowed.
		/// </summary>
		private void SetupShippingDefaults()
		{
			TreeNode node = null;
			TreeNode childNode = null;
			
			comboBoxViewType.Items.Clear();
			comboBoxViewType.Items.Add(ViewTypes.Shipping);
			comboBoxViewType.SelectedIndex = 0;
			comboBoxViewType.Enabled = false;

			comboBoxDataType.BeginUpdate();
			comboBoxDataType.Items.Clear();

			foreach (ViewDataType ov in System.Enum.GetValues(typeof(ViewDataType)))
			{
				comboBoxDataType.Items.Add(ov);
			}
			comboBoxDataType.EndUpdate();
			if (comboBoxDataType.Items.Count > 0)
			{
				comboBoxDataType.SelectedIndex = 0;
			}
			if (m_bCannotEditDataViews)
			{
				// Forcing ScheduleView and disabling the combo means a restricted user can only
				// produce schedule views.
				comboBoxDataType.SelectedItem = ViewDataType.ScheduleView;
				comboBoxDataType.Enabled = false;
			}

			#region available fields

			tvAvailable.Nodes.Clear();

			ViewFieldCustomizer vfCustomizer = m_oDA.GetViewFieldCustomizer();

			List<ViewField> fields = ShippingView.GetAvailableFields(m_oDA.SchedulerConfiguration, m_oDA.ApplicationConfig);
						
			fields.AddRange(vfCustomizer.GetAdditionalViewFields(ViewTypes.WorkOrder)); 
			
			fields.AddRange(GetCustomQuoteHeaderViewFields());
			fields.AddRange(m_oDA.GetWorkOrderImageFields());
			
            if (m_oDA.SchedulerConfiguration.AllowSplitAssemblies)
            {
                fields.Add(TableWorkOrders.SplitAssembly());
            }
			fields.AddRange(m_oDA.GetAssemblyInstructionViewFields());
			fields.AddRange(GetCustomLineItemExtraDataViewFields());
			// Sorting by name first makes children enter each category in name order;
			// tvAvailable.Sort later orders by text as well.
			fields.Sort(new ViewField.FieldComparerByName());

			for(int i = 0; i < fields.Count; i++)
			{
                ViewField field = fields[i];

				// Top-level nodes are categories keyed and labelled by FieldType.ToString(); the
				// lookup by key finds a category made earlier in the loop, so each type gets one
				// node. Hidden fields are left out of this tree.
				node = tvAvailable.Nodes[field.FieldType.ToString()];
				if (!field.FieldType.Equals(ViewFieldType.Hidden))
				{
					if (node == null)
					{
						tvAvailable.Nodes.Add(field.FieldType.ToString(), field.FieldType.ToString());
						node = tvAvailable.Nodes[field.FieldType.ToString()];
					}

					string sName = field.Name;
					// The suffix tells line item extra data fields apart from other fields of the
					// same name; PopulateGrid and AddField add it the same way.
					if (field.DBTable == ViewFieldDBTable.ViewFieldExtraData)
					{
						sName += " (Extra Data)";
					}
					childNode = new TreeNode(sName);
					// The Tag carries the ViewField; category nodes have no Tag, which
					// btnAdd_Click and tvAvailable_ItemDrag use to ignore them.
					childNode.Tag = field;
					node.Nodes.Add(childNode);
				}
			}
		
			tvAvailable.Sort();
			#endregion

			
		}
        private void LoadOptimizationMethods()
		{
			this.ComboBoxOptimizationMethod.Items.Add("Large Result Set");
			this.ComboBoxOptimizationMethod.Items.Add("Small Result Set");
		}
		/// <summary>
		/// Lists every view type except Shipping and every data type, selecting the first of each;
		/// Initialize later selects the view's own values.
		/// </summary>
		private void SetupDefaults()
		{
			comboBoxViewType.BeginUpdate();
			comboBoxViewType.Items.Clear();

			foreach (ViewTypes ov in System.Enum.GetValues(typeof(ViewTypes)))			
			{
				if (ov != ViewTypes.Shipping)
					comboBoxViewType.Items.Add(ov);
			}
			comboBoxViewType.EndUpdate();
			if (comboBoxViewType.Items.Count > 0)
			{
				comboBoxViewType.SelectedIndex = 0;
			}

			comboBoxDataType.BeginUpdate();
			comboBoxDataType.Items.Clear();

			foreach (ViewDataType ov in System.Enum.GetValues(typeof(ViewDataType)))
			{
				comboBoxDataType.Items.Add(ov);
			}
			comboBoxDataType.EndUpdate();
			if (comboBoxDataType.Items.Count > 0)
			{
				comboBoxDataType.SelectedIndex = 0;
			}
			if (m_bCannotEditDataViews)
			{
				comboBoxDataType.SelectedItem = ViewDataType.ScheduleView;
				comboBoxDataType.Enabled = false;
			}
		}

		/// <summary>
		/// Builds the general tree from the static field lists of the view classes and the data
		/// access field sources, grouped by field type. Unlike the shipping tree, Hidden fields are
		/// kept here, and entries with the same text are removed afterwards.
		/// </summary>
		private void SetupAvailableFields()
		{
			TreeNode node = null;
			TreeNode childNode = null;
			ViewField field = null;
			List<ViewField> fields = null;

			ViewFieldCustomizer vfCustomizer = m_oDA.GetViewFieldCustomizer();

			fields = BaseView.GetAvailableFields(m_oDA.SchedulerConfiguration, m_oDA.ApplicationConfig);
			fields.AddRange(WorkOrderView.GetAvailableFields(m_oDA.SchedulerConfiguration.ReturnDisplayName));

			fields.AddRange(vfCustomizer.GetAdditionalViewFields(ViewTypes.WorkOrder)); 
			fields.AddRange(LineItemView.GetAvailableFields());
			fields.AddRange(AssemblyView.GetAvailableFields());
			fields.AddRange(SpecialOrderPartView.GetAvailableFields());
			fields.AddRange(m_oDA.GetWorkOrderImageFields());
			fields.AddRange(m_oDA.GetSchedulerViewFields());
			fields.AddRange(m_oDA.GetAssemblyInstructionViewFields());
			fields.AddRange(m_oDA.GetPartInstructionViewFields());
			fields.AddRange(PartView.GetAvailableFields());
			fields.AddRange(ContainerView.GetAvailableFields());
			fields.AddRange(InternalRequisitionView.GetAvailableFields());
			fields.AddRange(GetPurchasedPartsViewFields());
			fields.AddRange(GetCustomQuoteHeaderViewFields());
			fields.AddRange(GetCustomLineItemExtraDataViewFields());
			fields.Sort(new ViewField.FieldComparerByName());

			for(int i = 0; i < fields.Count; i++)
			{
				field = fields[i];

				node = tvAvailable.Nodes[field.FieldType.ToString()];
				if (node == null)
				{
					tvAvailable.Nodes.Add(field.FieldType.ToString(), field.FieldType.ToString());
					node = tvAvailable.Nodes[field.FieldType.ToString()];
				}

				string sName = field.Name;
				if (field.DBTable == ViewFieldDBTable.ViewFieldExtraData)
				{
					sName += " (Extra Data)";
				}
				childNode = new TreeNode(sName);
				childNode.Tag = field;
				node.Nodes.Add(childNode);
			}

            // Must run before duplicate removal, which only compares neighbouring nodes.
            tvAvailable.Sort();

            //remove duplicate entries
            RemoveDuplicateAvailableEntries();
            
        }

		/// <summary>
		/// Builds view fields for the custom quote header XML fields.
		/// </summary>
		private List<ViewField> GetCustomQuoteHeaderViewFields()
		{
			// Each row supplies FieldID, Name and XPath; the XPath also serves as BackendName, and
			// every field reads the QuoteHeader column as XmlData, a table btnFilter_Click refuses
			// to filter.
			List<ViewField> fields = new List<ViewField>();

			DataTable customDui = m_oDA.GetCustomQuoteHeaderViewFields();
			foreach (DataRow row in customDui.Rows)
			{
				XmlViewField field = new XmlViewField();
				
				field.ID = Convert.ToInt32(row["FieldID"]);
				field.Name = row["Name"].ToString();
				field.XPath = row["XPath"].ToString();
				
				field.BackendName = field.XPath;
				field.DBColumnName = "QuoteHeader";
				field.DBTable = ViewFieldDBTable.QuoteHeader;
				field.FieldType = ViewFieldType.XmlData;

				fields.Add(field);
			}

			return fields;
		}

		/// <summary>
		/// Same shape as the quote header fields, but reading the ExtraDataComp column of
		/// ViewFieldExtraData as ExtraData; that DBTable gives these fields the " (Extra Data)"
		/// suffix in tree and grid and blocks filters on them.
		/// </summary>
		private List<ViewField> GetCustomLineItemExtraDataViewFields()
		{
			List<ViewField> vfs = new List<ViewField>();

			DataTable customDui = m_oDA.GetCustomLineItemExtraDataViewFields();
			foreach (DataRow row in customDui.Rows)
			{
				XmlViewField field = new XmlViewField();
				field.ID = Convert.ToInt32(row["FieldID"]);
				field.Name = row["Name"].ToString();
				field.XPath = row["XPath"].ToString();
				field.BackendName = field.XPath;
				field.DBColumnName = "ExtraDataComp";
				field.DBTable = ViewFieldDBTable.ViewFieldExtraData;
				field.FieldType = ViewFieldType.ExtraData;
				vfs.Add(field);
			}
  			return vfs;
		}

        /// <summary>
        /// Retrieves all Purchased Part view fields and converts them to ViewFields.
        /// </summary>
        /// <returns>A list of Purchased Part ViewFields.</returns>
		private List<ViewField> GetPurchasedPartsViewFields()
		{
            List<PurchasedPartViewField> ppviewfields = m_oDA.LoadPurchasedPartViewFields();

            List<ViewField> fields = new List<ViewField>();

            foreach (PurchasedPartViewField ppfield in ppviewfields)
            {
                ViewField vf = new ViewField();
                vf.BackendName = ppfield.Name;
                vf.DBColumnName = "PurchasedPartValue";
                vf.Name = ppfield.Name;
                vf.ID = ppfield.PurchasedPartsViewFieldID;
                vf.DBTable = ViewFieldDBTable.PurchasedPartViewFields;
                vf.FieldType = ViewFieldType.PurchasedPart;
                // The column type follows the purchased part field type: YesNo and ExpediteDate
                // become DateTime, Dollar, ProductionDays and Quantity become Int32, and any other
                // type String.
                if (ppfield.FieldType == PurchasedPartViewFieldType.YesNo ||
                    ppfield.FieldType == PurchasedPartViewFieldType.ExpediteDate)
                {
                    vf.ColumnType = typeof(DateTime);
                }
                else if(ppfield.FieldType == PurchasedPartViewFieldType.Dollar ||
                    ppfield.FieldType == PurchasedPartViewFieldType.ProductionDays ||
                    ppfield.FieldType == PurchasedPartViewFieldType.Quantity)
                {
                    vf.ColumnType = typeof(Int32);
                }
                else
                {
                    vf.ColumnType = typeof(String);
                }
                vf.PartCode = ppfield.PartCode;
                vf.PurchasedPartViewFieldType = ppfield.FieldType;
                vf.PullFrom = ppfield.PullFrom;
                vf.AssemblyName = ppfield.AssemblyName;
                fields.Add(vf);
            }
			
			return fields;
		}

		/// <summary>
		/// Cycle through the treeview and find duplicate name entries
		/// </summary>
		private void RemoveDuplicateAvailableEntries()
		{
			// Walks each category's children in sorted order, with tnFirst as the last node kept.
			// A node whose text equals tnFirst's is removed and i is stepped back, because removal
			// shifts the next node into slot i. For children A, A, B: i=0 keeps A; i=1 removes the
			// second A and i becomes 0; the loop then reaches i=1, B, which differs and is kept.
			// Only adjacent equal texts are caught, and the first of them survives.
			TreeNode tnFirst = null;
			TreeNode tnSecond = null;
			foreach (TreeNode tnItem in tvAvailable.Nodes)
			{
				for (int i = 0; i < tnItem.Nodes.Count; i++)
				{
					tnSecond = tnItem.Nodes[i];
					if (tnFirst != null && tnFirst.Tag != null)
					{
						if (tnSecond.Text == tnFirst.Text)
						{
							tnItem.Nodes.Remove(tnSecond);
							i--;
						}
						else
						{
							tnFirst = tnSecond;
						}
					}
					else
					{
						tnFirst = tnSecond;
					}
				}
				// Reset per category so a name in one category is never compared with a name in
				// the next.
				tnFirst = null;
			}
		}
		#endregion

		#region Load Data
		private void Initialize()
		{
			if (m_oView != null)
			{
				// Users are loaded with the view's current ID; for a copy that is still the
				// original's ID, and btnOK_Click later rewrites each ItemId to the saved view's
				// ID.
				AssociatedUsers = m_oDA.GetAllUsersByItemID(new List<int> {m_oView.ID}, ItemType.View);

				textBoxName.Text = m_oView.Name;
				if( m_bCopy )
				{
					// Trim keeps stray spaces of the original name out of the copy's name.
					textBoxName.Text = "Copy of " + textBoxName.Text.Trim();
				}
				textBoxDescription.Text = m_oView.Description;
				comboBoxDataType.SelectedItem = m_oView.DataType;
				txtSecurityPermission.Text = m_oView.SecurityPermission;
				// A restricted user may open a view of another data type but cannot save it.
				if (m_bCannotEditDataViews && m_oView.DataType != ViewDataType.ScheduleView)
				{
					buttonOK.Enabled = false;
				}

				PopulateGrid();

				// Selects the view's type by value; if it is not in the list, such as a Shipping
				// view opened without the shipping setup, the first item chosen by SetupDefaults
				// stays selected.
				for (int i = 0; i < comboBoxViewType.Items.Count; i++)
				{
					if ((ViewTypes) comboBoxViewType.Items[i] == m_oView.ViewType)
					{
						comboBoxViewType.SelectedIndex = i;
						break;
					}
				}
			}
		}

		/// <summary>
		/// Populate the grid based on the provided <see cref="IView"/> object.
		/// </summary>
		private void PopulateGrid()
		{
			// Rebuilds all rows from m_oView.Fields, keeping the selected row position. Row i's
			// Tag is Fields[i], which MoveRow, RemoveRow and the cell handlers rely on.
			m_bLoadingData = true;
			int? selectIndex = null;
			if (dgvSelected.SelectedRows.Count > 0)
			{
				selectIndex = dgvSelected.SelectedRows[0].Index;
			}

			dgvSelected.Rows.Clear();

			ViewField field = null;
			object[] arrRow = null;
			string sSortIndex = "";
			for(int i = 0; i < m_oView.Fields.Count; i++)
			{
				field = m_oView.Fields[i];

				// A negative DefaultSortIndex means the field is not sorted and is shown as a
				// blank cell.
				if (field.DefaultSortIndex >= 0)
				{
					sSortIndex = field.DefaultSortIndex.ToString();
				}
				else
				{
					sSortIndex = "";
				}
				string sFilter = string.Empty;
				// Filters are shown as one line, each trimmed and followed by a space: ["x", " y
				// "] becomes "x y ".
				for (int j = 0; j < field.Filters.Count; j++)
				{
					string sLine = field.Filters[j];
					sFilter += sLine.Trim() + " ";
				}

				string sName = field.Name;
				if (field.DBTable == ViewFieldDBTable.ViewFieldExtraData)
				{
					sName += " (Extra Data)";
				}

				// Values follow column order: Name, Type, Width, Sort Order, Sort Direction,
				// Group, Filter, then the SummaryType column added in the constructor.
				arrRow = new object[] { sName, field.FieldType.ToString(), field.ColumnWidth.ToString(), sSortIndex, GetFieldSortDirection(field), field.IsGroup, sFilter, field.SummaryType };

				dgvSelected.Rows.Add(arrRow);
				dgvSelected.Rows[i].Tag = field;
			}

			// The old index is reapplied to the rebuilt rows, so after a reorder the same position
			// stays selected, not necessarily the same field.
			if (selectIndex.HasValue)
			{
				dgvSelected.Rows[selectIndex.Value].Selected = true;
			}

			// ValidateSortIndices enables this button again when it finds errors.
			btnFixSortErrors.Enabled = false;
			dgvSelected.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.DisplayedCells);
			// AutoResizeColumns sizes to content; these two narrow columns are then pinned back to
			// 40.
			chSortOrder.Width = 40;
			chGroup.Width = 40;
			m_bLoadingData = false;
		}

		/// <summary>
		/// Convert a grid row into the proper string for the <see cref="ViewField"/> sort direction.
		/// </summary>
		/// <param name="oField">The <see cref="ViewField"/> whose sort order should be retrieved.</param>
		/// <returns>A <see cref="string"/> representing the ViewField's sort order.</returns>
		private static string GetFieldSortDirection(ViewField oField)
		{
			// Returns one of the three chSortDirection items so the combo cell can display it; any
			// other SortOrder value gives an empty string.
			string sSortOrder = string.Empty;

			switch (oField.DefaultSortOrder)
			{
				case SortOrder.Ascending:
					sSortOrder = "Asc";
					break;
				case SortOrder.Descending:
					sSortOrder = "Desc";
					break;
				case SortOrder.None:
					sSortOrder = "None";
					break;
				default:
					break;
			}

			return sSortOrder;
		}

		/// <summary>
        /// Take a <see cref="ViewField"/> and display its properties in the proper cells in the given row.
        /// </summary>
		/// <param name="row">The grid row whose cells should be affected.</param>
        /// <param name="field">The <see cref="ViewField"/> whose properties should be used.</param>
        private void SetSortAndFilterColumns(DataGridViewRow row, ViewField field)
		{
			// Called after edits and filter changes so these cells show the field's stored values.
			// The sort order cell gets the raw int, possibly -1, which dgvSelected_CellFormatting
			// shows as blank.
			row.Cells[chSortDirection.Index].Value = GetFieldSortDirection(field);
			row.Cells[chSortOrder.Index].Value = field.DefaultSortIndex;
			string sFilter = string.Empty;
			for (int j = 0; j < field.Filters.Count; j++)
			{
				string sLine = field.Filters[j];
				sFilter += sLine.Trim() + " ";
			}
			row.Cells[chFilter.Index].Value = sFilter;
		}
		#endregion

		#region Button Handling
		private void btnMoveDown_Click(object sender, System.EventArgs e)
		{
			// Targets the row below; MoveRow ignores a target past the last row, so the last row
			// stays put.
			DataGridViewCell selectedCell = dgvSelected.SelectedCells.Count > 0 ? dgvSelected.SelectedCells[0] : null;
			if (selectedCell == null)
			{
				MessageBox.Show("Please select a row first.", "Setup View", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				return;
			}
			this.MoveRow(dgvSelected.Rows[selectedCell.RowIndex], selectedCell.RowIndex + 1, selectedCell.ColumnIndex);
		}

		private void btnMoveUp_Click(object sender, System.EventArgs e)
		{
			DataGridViewCell selectedCell = dgvSelected.SelectedCells.Count > 0 ? dgvSelected.SelectedCells[0] : null;
			if (selectedCell == null)
			{
				MessageBox.Show("Please select a row first.", "Setup View", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				return;
			}
			// For the first row the target is -1, which MoveRow rejects.
			this.MoveRow(dgvSelected.Rows[selectedCell.RowIndex], selectedCell.RowIndex - 1, selectedCell.ColumnIndex);
		}

		private void btnMoveToTop_Click(object sender, System.EventArgs e)
		{
			DataGridViewCell selectedCell = dgvSelected.SelectedCells.Count > 0 ? dgvSelected.SelectedCells[0] : null;
			if (selectedCell == null)
			{
				MessageBox.Show("Please select a row first.", "Setup View", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				return;
			}
			this.MoveRow(dgvSelected.Rows[selectedCell.RowIndex], 0, selectedCell.ColumnIndex);
		}

		private void btnMoveToBottom_Click(object sender, System.EventArgs e)
		{
			DataGridViewCell selectedCell = dgvSelected.SelectedCells.Count > 0 ? dgvSelected.SelectedCells[0] : null;
			if (selectedCell == null)
			{
				MessageBox.Show("Please select a row first.", "Setup View", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				return;
			}
			this.MoveRow(dgvSelected.Rows[selectedCell.RowIndex], dgvSelected.Rows.Count - 1, selectedCell.ColumnIndex);
		}

		/// <summary>
		/// Grid row and field are removed and reinserted at the same index so grid and
		/// m_oView.Fields keep one order. After removal there is one row fewer, so a target equal
		/// to the old last index appends: with 5 rows, moving row 1 to index 4 leaves Count 4, 4
		/// &gt;= 4, and both are added at the end. The cell in column colIndex of the moved row is
		/// then selected.
		/// </summary>
		private void MoveRow(DataGridViewRow row, int newIndex,  int colIndex)
		{
			if( newIndex >= 0 && newIndex < dgvSelected.Rows.Count)
			{
				ViewField field = (ZALDETIA.View.ViewField)row.Tag;
				dgvSelected.Rows.Remove(row);
				m_oView.Fields.Remove(field);
				if( newIndex >= dgvSelected.Rows.Count)
				{
					dgvSelected.Rows.Add(row);
					m_oView.Fields.Add(field);
				}
				else
				{
					dgvSelected.Rows.Insert(newIndex, row);
					m_oView.Fields.Insert(newIndex, field);
				}
				dgvSelected.Rows[newIndex].Cells[colIndex].Selected = true;
			}
		}

		/// <summary>
		/// Move, filter and summary buttons are usable only with a selected row; btnFixSortErrors
		/// is driven by validation instead.
		/// </summary>
		private void dgvSelected_SelectionChanged(object sender, System.EventArgs e)
		{
			if (!m_bLoadingData)
			{
				bool bSelected = dgvSelected.SelectedRows.Count > 0;
				btnMoveToTop.Enabled = bSelected;
				btnMoveToBottom.Enabled = bSelected;
				btnMoveUp.Enabled = bSelected;
				btnMoveDown.Enabled = bSelected;
				btnFilter.Enabled = bSelected;
				btnMoveSummariesToTop.Enabled = bSelected;
			}
		}

		/// <summary>
		/// buttonOK carries DialogResult OK, so the dialog closes after this handler unless it sets
		/// DialogResult to None, which it does when checks or saving fail.
		/// </summary>
		private void btnOK_Click(object sender, System.EventArgs e)
		{
			if (CheckRequiredInfo())
			{
				// The constructor normally fills m_oView; this branch builds an empty view of the
				// selected type only when it is still null.
				if (null == m_oView)
				{
					ViewTypes ovViewType = (ViewTypes) this.comboBoxViewType.SelectedItem;
					switch (ovViewType)
					{
						case ViewTypes.WorkOrder:
							m_oView = new WorkOrderView();
							break;
						case ViewTypes.Assembly:
							m_oView = new AssemblyView();
							break;
						case ViewTypes.SpecialOrderPart:
							m_oView = new SpecialOrderPartView();
							break;
						case ViewTypes.LineItem:
							m_oView = new LineItemView();
							break;
						case ViewTypes.Part:
							m_oView = new PartView();
							break;
						case ViewTypes.Container:
							m_oView = new ContainerView();
							break;
						case ViewTypes.InternalRequisition:
							m_oView = new InternalRequisitionView();
							break;
						case ViewTypes.Shipping:
							m_oView = new ShippingView();
							break;
						default:
							MessageBox.Show("Could not find ViewType of " + ((ViewTypes)comboBoxViewType.SelectedItem).ToString(), "Setup View", MessageBoxButtons.OK, MessageBoxIcon.Error);
							return;
					}
					m_oView.ID = m_ID;
				}

				// Each user link is pointed at the view's ID before saving; for new and copied
				// views that ID is 0 at this point.
				if (null != AssociatedUsers)
				{
					foreach (ItemsToUser itu in AssociatedUsers)
					{
						itu.ItemId = m_oView.ID;
					}
				}

				m_oView.SecurityPermission = txtSecurityPermission.Text.Trim();
				m_oView.Name = this.textBoxName.Text;
				m_oView.Description = this.textBoxDescription.Text;
				// FilterType is written as OuterJoin whatever the view held before.
				m_oView.FilterType = WorkOrderViewFilterType.OuterJoin;
				m_oView.ViewType = (ViewTypes) this.comboBoxViewType.SelectedItem;
				m_oView.DataType = (ViewDataType) this.comboBoxDataType.SelectedItem;
				// The combo index is cast back to the enum, the reverse of the constructor's cast.
				m_oView.OptimizationMethod = (ViewOptimizationMethod) this.ComboBoxOptimizationMethod.SelectedIndex;
				m_oView.IgnoreIndexedView = !chkUseIndexedView.Checked;

				// Reordering happens before the loop so FieldIndexInView numbers the fields in
				// their final order, 0 to Count - 1.
				this.MoveGroupsToTop();
				for(int i = 0; i < m_oView.Fields.Count; i++)
				{
					m_oView.Fields[i].FieldIndexInView = i;
				}

				if (!m_oDA.SaveView(m_oView, AssociatedUsers))
				{
 					this.DialogResult = DialogResult.None;
				}
			}
			else
			{
				this.DialogResult = DialogResult.None;
			}
		}

		/// <summary>
		/// Writes the edited cell back into the row's ViewField, then refreshes the sort and filter
		/// cells from the field, so a rejected entry is replaced by the stored value; sort-related
		/// edits are revalidated.
		/// </summary>
		private void dgvSelected_CellEndEdit(object sender, DataGridViewCellEventArgs e)
		{
			if (e.RowIndex >= 0)
			{
				DataGridViewCell cell = dgvSelected.Rows[e.RowIndex].Cells[e.ColumnIndex];
				if (cell != null)
				{
					ViewField field = (ViewField)dgvSelected.Rows[e.RowIndex].Tag;
					if (e.ColumnIndex == chWidth.Index)
					{
						// A missing value counts as "0" and text that is not a number leaves width
						// at 0, so both store a zero width; only a negative number is refused and
						// the old width restored. For example "abc" stores 0 while "-5" shows the
						// message.
						int width = 0;
						string sWidth = "0";
						if( cell.Value != null )
						{
							sWidth = cell.Value.ToString();
						}
						try
						{
							width = Convert.ToInt32(sWidth);
						}
						catch( FormatException ) {  }
						
						if(width >= 0)
						{
							field.ColumnWidth = width;
							cell.Value = width;
						}
						else
						{
							MessageBox.Show("Please input a valid width.", "Setup View", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
							cell.Value = field.ColumnWidth.ToString();
						}
					}
					else if (e.ColumnIndex == chGroup.Index)
					{
						field.IsGroup = (bool)cell.Value;
					}
					else if (e.ColumnIndex == chSortOrder.Index)
					{
						if (cell.Value != null)
						{
							int iValue;
							// Typing -1 turns sorting off; any other number on an unsorted field
							// switches it to ascending. Text that does not parse leaves the field
							// unchanged, and the refresh below puts the old index back.
							if (int.TryParse(cell.Value.ToString(), out iValue))
							{
								field.DefaultSortIndex = iValue;
								if (iValue == -1)
								{
									field.DefaultSortOrder = SortOrder.None;
								}
								else if (field.DefaultSortOrder == SortOrder.None)
								{
									field.DefaultSortOrder = SortOrder.Ascending;
								}
							}
						}
						else
						{
							// An emptied cell clears both index and direction.
							field.DefaultSortIndex = -1;
							field.DefaultSortOrder = SortOrder.None;
						}
					}
					else if (e.ColumnIndex == chSortDirection.Index)
					{
						// Choosing Asc or Desc on an unsorted field also gives it the next free
						// sort index; choosing None clears the index.
						string sValue = cell.Value.ToString();
						switch (sValue)
						{
							case "Asc":
								field.DefaultSortOrder = SortOrder.Ascending;
                                if (field.DefaultSortIndex == -1)
                                {
                                	field.DefaultSortIndex = this.GetNextAvailableSortIndex();
                                }
								break;
							case "Desc":
                                field.DefaultSortOrder = SortOrder.Descending;
                                if (field.DefaultSortIndex == -1)
                                {
                                	field.DefaultSortIndex = this.GetNextAvailableSortIndex();
                                }
								break;
							case "None":
								field.DefaultSortOrder = SortOrder.None;
								field.DefaultSortIndex = -1;
                                SetSortAndFilterColumns(dgvSelected.Rows[e.RowIndex], field);
								break;
							default:
								break;
						}
					}
					else if (e.ColumnIndex == chSummaryType.Index)
					{
						// The cell's text is parsed back to the enum by name.
						field.SummaryType = (ViewFieldSummaryType)Enum.Parse(typeof(ViewFieldSummaryType), cell.Value.ToString());
					}
						
					SetSortAndFilterColumns(dgvSelected.Rows[e.RowIndex], field);
					// Width and summary edits cannot break sort rules, so only these three columns
					// trigger validation.
					if (e.ColumnIndex == chSortOrder.Index || e.ColumnIndex == chGroup.Index || e.ColumnIndex == chSortDirection.Index)
					{
						ValidateSortIndices();
					}

				}
			}
		}

		/// <summary>
		/// Returns one more than the highest DefaultSortIndex among grouped or sorted fields, or 0
		/// if there are none. With indices 0 and 2 plus a group at -1, the sorted list is -1, 0, 2
		/// and the result is 3.
		/// </summary>
		private int GetNextAvailableSortIndex()
		{
			int iSortIndex = 0;
			List<ViewField> lstGroups = new List<ViewField>();

            lstGroups.AddRange(Array.FindAll(m_oView.Fields.ToArray(), delegate(ViewField m) { return m.IsGroup || m.DefaultSortIndex >= 0; }));

			if (lstGroups.Count > 0)
			{
                lstGroups.Sort(delegate(ViewField a, ViewField b) { return a.DefaultSortIndex.CompareTo(b.DefaultSortIndex); });
				iSortIndex = lstGroups[lstGroups.Count - 1].DefaultSortIndex + 1;
			}
			return iSortIndex;
		}

        /// <summary>
        /// Reorder field indexes
		/// to the position where they were
        /// </summary>
        public void ResortFields()
        {
			// Renumbers sort indices of grouped or sorted fields so they strictly increase,
			// without moving fields in m_oView.Fields. The comparer orders by group, then sort
			// index, then position in the view. Each index that is negative or not above the
			// previous one becomes previous + 1: indices -1, 0, 0, 5 in that order become 0, 1, 2,
			// 5. Fields left with SortOrder.None become Ascending.
			ViewField.ComplexFieldComparer fc = new ViewField.ComplexFieldComparer(
				new ViewField.FieldComparerByGroup(),
                new ViewField.FieldComparerBySortIndex(),
                new FieldCompareByColumnIndex(m_oView));

			List<ViewField> fields = new List<ViewField>();

            fields.AddRange(Array.FindAll(m_oView.Fields.ToArray(), delegate(ViewField m) { return m.IsGroup || m.DefaultSortIndex >= 0; }));

			fields.Sort(fc.Comparison);
			int iSortIndex = -1;

			for (int i = 0; i < fields.Count; i++)
			{
				//Remove sorting on Description layer
                if (fields[i].DBTable == ViewFieldDBTable.TableWorkOrders && fields[i].DBColumnName == "Description")
				{
                    // The work order Description field may not be sorted or grouped, so its sort
                    // is cleared and it does not advance iSortIndex.
                    fields[i].DefaultSortIndex = -1;
                    fields[i].DefaultSortOrder = SortOrder.None;
				}
				else
				{
					if (fields[i].DefaultSortIndex < 0 || (i >= 0 && fields[i].DefaultSortIndex <= iSortIndex))
					{
						fields[i].DefaultSortIndex = iSortIndex + 1;
                    }
					iSortIndex = fields[i].DefaultSortIndex;

                    if (fields[i].DefaultSortOrder == SortOrder.None)
                    {
                        fields[i].DefaultSortOrder = SortOrder.Ascending;
                    }
				}
			}
        }

		/// <summary>
		/// Moves fields matching fieldPredicate to the front, sorted by fieldSorter when given,
		/// keeping the rest in order. Inserting the reversed list one by one at index 0 leaves the
		/// matches in forward order: for A, B*, C, D* the matches B, D reverse to D, B; inserting D
		/// gives D, A, B, C, then B gives B, D, A, C. Matches are read from view but moved in
		/// m_oView.
		/// </summary>
		private void MoveFieldsToTop(IView view, Predicate<ViewField> fieldPredicate, Comparison<ViewField> fieldSorter)
		{
			if (fieldPredicate != null)
			{
				List<ViewField> lstFields = new List<ViewField>(Array.FindAll(view.Fields.ToArray(), fieldPredicate));

				if (fieldSorter != null)
				{
					lstFields.Sort(fieldSorter);
				}
				lstFields.Reverse();
				foreach (ViewField field in lstFields)
				{
					m_oView.Fields.Remove(field);
					m_oView.Fields.Insert(0, field);
				}
			}
		}

		private void MoveSummariesToTop()
		{
            // A null sorter keeps summarized fields in their current relative order.
            MoveFieldsToTop(m_oView, delegate(ZALDETIA.View.ViewField m) { return m.SummaryType != ViewFieldSummaryType.None; }, null);
		}

       
        /// <summary>
        /// Checks run in this order and stop at the first failure, each with its own message: sort
        /// indices, a non-blank name, no Image or ReportOnly fields unless the data type is Data or
        /// the view is Shipping, and a security setting that is blank or exists.
        /// </summary>
        private bool CheckRequiredInfo()
        {
            if (!ValidateSortIndices())
            {
                StringBuilder validationErrors = new StringBuilder("The view fields\' sort indices have the following errors:");
                validationErrors.AppendLine();
                // A duplicate-index error is written to both rows involved, so the dictionary acts
                // as a set to list each message once.
                Dictionary<string, string> uniqueErrors = new Dictionary<string, string>();
                foreach (DataGridViewRow row in dgvSelected.Rows)
                {
                    if (row.ErrorText != string.Empty && row.Tag != null && row.Tag is ViewField && !uniqueErrors.ContainsKey(row.ErrorText))
                    {
                        uniqueErrors.Add(row.ErrorText, row.ErrorText);
                        validationErrors.AppendLine().Append(row.ErrorText);
                    }
                }
                MessageBox.Show(validationErrors.ToString(), "Setup View", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return false;
            }
			if( this.textBoxName.Text.Trim().Length == 0 )
			{
				MessageBox.Show("You must give the View a name.", "Setup View", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				return false;
			}

			if (((ViewDataType)comboBoxDataType.SelectedItem != ViewDataType.Data) && (m_oView.ViewType != ViewTypes.Shipping))
			{
				foreach(DataGridViewRow row in dgvSelected.Rows)
				{
					ViewField field = (ViewField)row.Tag;
					if( field != null )
					{
						if (field.FieldType == ViewFieldType.Image)
						{
							MessageBox.Show("Image fields are only allowed on data views", "Setup View", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
							return false;
						}
						else if( field.FieldType == ViewFieldType.ReportOnly )
						{
							MessageBox.Show("ReportOnly fields are only allowed on data views", "Setup View", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
							return false;
						}
					}
				}
			}

			// The ?. chain treats a null text like a blank one, which skips the existence check.
			if (!string.IsNullOrEmpty(txtSecurityPermission?.Text?.Trim()) && 
				!m_oDA.DoesSecuritySettingExist(txtSecurityPermission.Text.Trim()))
			{
				MessageBox.Show("Security setting is invalid. Enter a security setting that exists or leave it blank.", "Invalid security setting", MessageBoxButtons.OK, MessageBoxIcon.Error);
				return false;
			}


			return true;
		}

		/// <summary>
		/// Fields of the listed tables, and the work order Description column, cannot take a
		/// filter. For others FormAddViewFieldFilter edits the field's filters and operand, which
		/// are written back and shown in the grid only when it returns OK.
		/// </summary>
		private void btnFilter_Click(object sender, System.EventArgs e)
		{
			DataGridViewCell selectedCell = dgvSelected.SelectedCells.Count > 0 ? dgvSelected.SelectedCells[0] : null;
			if (selectedCell != null)
			{
				ViewField field = (ZALDETIA.View.ViewField)dgvSelected.Rows[selectedCell.RowIndex].Tag;
				if ( field.DBTable == ViewFieldDBTable.QuoteHeader ||
					field.DBTable == ViewFieldDBTable.NN_WO_LI_Vendor ||
					field.DBTable == ViewFieldDBTable.TableAccounts  ||
					field.DBTable == ViewFieldDBTable.TableJobs ||
					field.DBTable == ViewFieldDBTable.TableItemImages ||
					(field.DBTable == ViewFieldDBTable.TableWorkOrders &&
					field.DBColumnName == "Description") ||
					(field.DBTable == ViewFieldDBTable.AssemblyFinishingUsers) ||
					(field.DBTable == ViewFieldDBTable.AssemblyReportingGroupsCurrent) ||
					(field.DBTable == ViewFieldDBTable.ViewFieldExtraData))
				{
					ZALDETIABox.Show("You cannot apply a filter to this field.", "Warning", MessageBoxButtons.OK);
				}
				else
				{
					FormAddViewFieldFilter frmFilter = new FormAddViewFieldFilter(field);
					frmFilter.Filters = field.Filters;
					frmFilter.FilterOperand = field.FilterOperand;
					frmFilter.ShowDialog(this);
					if (frmFilter.DialogResult == DialogResult.OK)
					{
						field.Filters = frmFilter.Filters;
						field.FilterOperand = frmFilter.FilterOperand;
						SetSortAndFilterColumns(dgvSelected.Rows[selectedCell.RowIndex], field);
					}
				}
			}
			else
			{
				MessageBox.Show("Please select a field.", "Setup View", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
			}
        }

		/// <summary>
		/// Assigning through the property refreshes the link text; Cancel leaves the current list.
		/// </summary>
		private void lnkUsers_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
		{
			using (FormItemsToUser oForm = new FormItemsToUser(m_oDA, ItemType.View, AssociatedUsers))
			{
				if (oForm.ShowDialog(this) == DialogResult.OK)
				{
					AssociatedUsers = oForm.ItemsToUserList;
				}
			}
		}
		#endregion

		#region Changing Available Fields
		/// <summary>
		/// Appends a field to the grid and to m_oView.Fields, refusing one already present with the
		/// same name, field type and table. The ViewField from the tree node's Tag is added itself,
		/// so grid edits change that same object.
		/// </summary>
		private void AddField(ViewField selField)
		{
			if (this.CheckForDuplicateField(selField))
			{
				MessageBox.Show("This field is already in the view so it will not be added.", "Setup View", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				return;
			}else
			{
				DataGridViewRow dgvr = new DataGridViewRow();
				string sSortIndex = "";
				string sFilter = "";

				if (selField.DefaultSortIndex >= 0)
				{
					sSortIndex = selField.DefaultSortIndex.ToString();
				}
				else
				{
					sSortIndex = "";
				}
				for (int j = 0; j < selField.Filters.Count; j++)
				{
					string sLine = selField.Filters[j];
					sFilter += sLine.Trim() + " ";
				}

				string sName = selField.Name;
				if (selField.DBTable == ViewFieldDBTable.ViewFieldExtraData)
				{
					sName += " (Extra Data)";
				}


                object[] arrRow = new object[] { sName, selField.FieldType.ToString(), selField.ColumnWidth.ToString(), sSortIndex, GetFieldSortDirection(selField), selField.IsGroup, sFilter, selField.SummaryType };

                this.dgvSelected.Rows.Add(arrRow);
                this.dgvSelected.Rows[dgvSelected.Rows.Count - 1].Tag = selField;
				// Work order Description may not be sorted or grouped, so those cells are made
				// read-only on add.
				if (selField.DBTable == ViewFieldDBTable.TableWorkOrders && selField.DBColumnName == "Description")
				{
					dgvSelected.Rows[dgvSelected.Rows.Count - 1].Cells[chSortOrder.Index].ReadOnly = true;
					dgvSelected.Rows[dgvSelected.Rows.Count - 1].Cells[chSortDirection.Index].ReadOnly = true;
					dgvSelected.Rows[dgvSelected.Rows.Count - 1].Cells[chGroup.Index].ReadOnly = true;
				}
  				m_oView.Fields.Add(selField);
            }
        }

        /// <summary>
        /// Two fields count as the same only when name, field type and DBTable all match; the same
        /// name under another table is allowed.
        /// </summary>
        private bool CheckForDuplicateField(ViewField checkField)
		{
			if (null != m_oView)
			{
				foreach (ViewField field in m_oView.Fields)
				{
					if (field.Name == checkField.Name && field.FieldType == checkField.FieldType 
                            && field.DBTable == checkField.DBTable)
					{
						return true;
					}
				}
			}
			return false;
        }

        /// <summary>
		/// Move selected node into view
		/// </summary>
		private void btnAdd_Click(object sender, System.EventArgs e)
		{
			TreeNode node = this.tvAvailable.SelectedNode;
			ViewField selField = null;

			if (node != null)
			{
				// Category nodes have a null Tag, so selecting one adds nothing.
				selField = (ViewField)node.Tag;
				if (selField != null)
				{
					AddField(selField);
                    //select the next item in this batch
                    if (tvAvailable.Nodes[node.Parent.Index].Nodes.Count-1 > node.Index)
                    {
                        // Selects the next sibling in the same category so a run of fields can be
                        // added by repeated clicks; at the last child the selection stays.
                        tvAvailable.SelectedNode = tvAvailable.Nodes[node.Parent.Index].Nodes[node.Index +1];
                    }
                    tvAvailable.Focus();
				}
			}
			else
			{
				MessageBox.Show("Please select a field to add to the view.", "Setup View", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
			}
		}

		/// <summary>
		/// Removes the selected node from the view
		/// </summary>
		private void btnRemove_Click(object sender, System.EventArgs e)
		{
			
			DataGridViewCell selectedCell = null;
			// SelectedCells[0] throws ArgumentOutOfRangeException when nothing is selected; the
			// catch turns that into doing nothing.
			try
			{
				selectedCell = dgvSelected.SelectedCells[0];
			}catch (System.ArgumentOutOfRangeException)
			{
				//ignore . . .
			}
			if (selectedCell != null)
			{
				DataGridViewRow node = dgvSelected.Rows[selectedCell.RowIndex];
				if (node != null)
				{
					this.RemoveRow(node);
				}
			}
		}

        /// <summary>
        /// Removes the row and its field together so grid and list stay aligned; the field stays in
        /// the tree and can be added again.
        /// </summary>
        private void RemoveRow(DataGridViewRow row)
        {
			ViewField field = (ViewField)row.Tag;
			dgvSelected.Rows.Remove(row);
            m_oView.Fields.Remove(field);
        }
		#endregion

		#region Drag and drop
		/// <summary>
		/// Starts a drag whose data is the ViewField itself, which dgvSelected_DragDrop adds; a
		/// category node carries no field and starts nothing.
		/// </summary>
		private void tvAvailable_ItemDrag(object sender, ItemDragEventArgs e)
		{
			if (e.Item != null)
			{
				TreeNode oNode = (TreeNode)e.Item;
				if (oNode != null)
				{
					ViewField field = (ViewField)oNode.Tag;
					if (field != null)
					{
						this.DoDragDrop(field, DragDropEffects.Move);
					}
				}
			}
		}

		/// <summary>
		/// A grid row dropped on the tree removes that field from the view.
		/// </summary>
		private void tvAvailable_DragDrop(object sender, DragEventArgs e)
		{
			if (e.Data.GetDataPresent(typeof(DataGridViewRow)))
			{
				DataGridViewRow data = (DataGridViewRow)e.Data.GetData(typeof(DataGridViewRow));
                if (data != null)
				{
					this.RemoveRow(data);
				}
			}
		}

		private void tvAvailable_DragEnter(object sender, DragEventArgs e)
		{
			e.Effect = DragDropEffects.Move;
		}

		/// <summary>
		/// A ViewField from the tree is appended; a grid row dropped on another row moves there.
		/// Drop coordinates are screen-based and are converted to client coordinates for HitTest;
		/// drops off the rows or onto the dragged row itself do nothing.
		/// </summary>
		private void dgvSelected_DragDrop(object sender, DragEventArgs e)
		{
			if (e.Data.GetDataPresent(typeof(ViewField)))
			{
				ViewField field = (ViewField)e.Data.GetData(typeof(ViewField));
				if (field != null)
				{
					this.AddField(field);
				}
			}else if (e.Data.GetDataPresent(typeof(DataGridViewRow)))
			{
				DataGridViewRow row = (DataGridViewRow)e.Data.GetData(typeof(DataGridViewRow));
				Point clientPoint = dgvSelected.PointToClient(new Point(e.X, e.Y));
				DataGridView.HitTestInfo hitInfo = dgvSelected.HitTest(clientPoint.X, clientPoint.Y);
				if (hitInfo.RowIndex >= 0 && hitInfo.RowIndex != row.Index)
				{
					MoveRow(row, hitInfo.RowIndex, WIDTH_COLUMN);
				}
			}
		}

		private void dgvSelected_DragEnter(object sender, DragEventArgs e)
		{
			e.Effect = DragDropEffects.Move;
		}

		private void dgvSelected_DragOver(object sender, DragEventArgs e)
		{
			e.Effect = DragDropEffects.Move;
		}

		/// <summary>
		/// A left press on a row records a DragSize box centred on the point, so with a 4 by 4
		/// DragSize a press at (100, 50) gives a box from (98, 48). A right press on a row selects
		/// its width cell so the context menu acts on that row; elsewhere the menu is disabled.
		/// </summary>
		private void dgvSelected_MouseDown(object sender, MouseEventArgs e)
		{
			int iRowIndex = dgvSelected.HitTest(e.X, e.Y).RowIndex;
			if (e.Button == MouseButtons.Left)
			{
				m_iDragRowIndex = iRowIndex;
				if (m_iDragRowIndex >= 0)
				{
					System.Drawing.Size dragSize = SystemInformation.DragSize;
					m_dragBox = new System.Drawing.Rectangle(new System.Drawing.Point(e.X - (dragSize.Width / 2), e.Y - (dragSize.Height / 2)), dragSize);
				}
				else
				{
					m_dragBox = Rectangle.Empty;
				}
			}
			else if (e.Button == MouseButtons.Right)
			{
				if (iRowIndex >= 0)
				{
					dgvSelected.Rows[iRowIndex].Cells[WIDTH_COLUMN].Selected = true;
					cmsFields.Enabled = true;
				}
				else
				{
					cmsFields.Enabled = false;
				}
			}
		}

		/// <summary>
		/// The row drag starts only once the held pointer leaves the box, so ordinary clicks and
		/// small jitters still select and edit cells.
		/// </summary>
		private void dgvSelected_MouseMove(object sender, MouseEventArgs e)
		{
			if (e.Button == MouseButtons.Left && m_dragBox != Rectangle.Empty)
			{
				if (!m_dragBox.Contains(e.X, e.Y))
				{
					dgvSelected.DoDragDrop(dgvSelected.Rows[m_iDragRowIndex], DragDropEffects.Move);
				}
			}
		}

		#endregion

		/// <summary>
		/// The list is reordered in m_oView.Fields, so the grid is rebuilt from it and revalidated,
		/// which also sets the fix button's state.
		/// </summary>
		private void btnMoveSummariesToTop_Click(object sender, EventArgs e)
		{
			MoveSummariesToTop();
			MoveGroupsToTop();
			PopulateGrid();
			ValidateSortIndices();
		}

		/// <summary>
		/// The sort order cell always displays the field's DefaultSortIndex, or blank when
		/// negative, whatever value the cell stores.
		/// </summary>
		private void dgvSelected_CellFormatting(object sender, DataGridViewCellFormattingEventArgs e)
		{
			if (e.ColumnIndex == chSortOrder.Index)
			{
				ViewField field = (ViewField)dgvSelected.Rows[e.RowIndex].Tag;

				if (field.DefaultSortIndex >= 0)
				{
					e.Value = field.DefaultSortIndex;
				}
				else
				{
					e.Value = "";
				}
			}
			// Formatting the Group cell also updates the row's SummaryType cell: grouped fields
			// show None in gray and cannot get a summary, others show and may edit the field's
			// summary. Only the cell value is set here, not field.SummaryType.
			if (e.ColumnIndex == chGroup.Index)
			{
				DataGridViewCell cell = dgvSelected.Rows[e.RowIndex].Cells["SummaryType"];
				ViewField field = (ViewField)dgvSelected.Rows[e.RowIndex].Tag;
				if (field.IsGroup)
				{
					cell.Style.ForeColor = Color.Gray;
					cell.Value = ViewFieldSummaryType.None;
					cell.ReadOnly = true;
				}
				else
				{
					cell.Style.ForeColor = dgvSelected.ForeColor;
					cell.Value = field.SummaryType;
					cell.ReadOnly = false;
				}
			}
		}

		/// <summary>
		/// Clears old errors, checks each row, marks failing rows on the sort order cell and the
		/// row, enables btnFixSortErrors when any error exists and returns whether none was found.
		/// Rules in order, first failure per row recorded: Description cannot be sorted or grouped;
		/// a non-group sort index must exceed the highest group index; a group row needs a sort
		/// order; rows with the same group flag cannot share a sort index.
		/// </summary>
		private bool ValidateSortIndices()
		{
			Dictionary<int, string> invalidEntries = new Dictionary<int, string>();

			// With groups at indices 0 and 1 this is 1, so a non-group row sorted at 1 fails and
			// at 2 passes; with no groups it is -1 and that rule never fires.
			int groupIndex = GetHighestGroupSortIndex();

			foreach (DataGridViewRow row in dgvSelected.Rows)
			{
				row.ErrorText = null;
				row.Cells[chSortOrder.Index].ErrorText = null;
				row.Cells[chSortOrder.Index].ToolTipText = string.Empty;
                // A row already flagged as the later partner of an earlier duplicate is skipped.
                if (!invalidEntries.ContainsKey(row.Index))
                {
                    int index;

                    //test 1, ensure Description is not used for sorting or grouping
                    if ((bool)row.Cells[chGroup.Index].Value ||
                        (int.TryParse(row.Cells[chSortOrder.Index].Value.ToString(), out index) && index >=0))
                    {
                        ViewField field = (ViewField)row.Tag;
                        if (field.DBTable == ViewFieldDBTable.TableWorkOrders &&
                            field.DBColumnName == "Description")
                        {
                            if (!invalidEntries.ContainsKey(row.Index))
                            {
								invalidEntries.Add(row.Index, string.Format("You cannot sort or group by view field {0}.", row.Cells[chName.Index].Value.ToString()));
                                continue;
                            }
							else
							{
								continue;
							}
                        }
                    }

                    //validation: all non-group rows must have a sort index that is greater than the groupIndex
                    if (!(bool)row.Cells[chGroup.Index].Value && 
						int.TryParse(row.Cells[chSortOrder.Index].Value.ToString(), out index) &&
						index >= 0 && index <= groupIndex)
                    {
                        if (!invalidEntries.ContainsKey(row.Index))
                        {
							invalidEntries.Add(row.Index, string.Format("View Field {0}'s sort index must be greater than {1}.", row.Cells[chName.Index].Value.ToString(), groupIndex));
                            continue;
                        }
						else
						{
							continue;
						}
                    }
                    else if ((bool)row.Cells[chGroup.Index].Value &&
						(row.Cells[chSortOrder.Index].Value == null || row.Cells[chSortOrder.Index].Value.ToString() == "-1"))
                    {
						if (!invalidEntries.ContainsKey(row.Index))
						{
							invalidEntries.Add(row.Index, string.Format("View Field {0} is grouped and must have both a sort order and sort direction.", row.Cells[chName.Index].Value.ToString()));
							continue;
						}
						else
						{
							continue;
						}
					}


					//validation: ensure no other row has the same sort index
					if (row.Cells[chSortOrder.Index].Value != null && row.Cells[chSortOrder.Index].Value.ToString() != string.Empty &&
						row.Cells[chSortOrder.Index].Value.ToString() != "-1")
					{
						// Sort order values are compared as text, and an error found here is
						// recorded on both rows.
						foreach (DataGridViewRow compareRow in dgvSelected.Rows)
						{
							if (row.Index != compareRow.Index && compareRow.Cells[chSortOrder.Index].Value != null && 
								compareRow.Cells[chSortOrder.Index].Value.ToString() != string.Empty && compareRow.Cells[chSortOrder.Index].Value.ToString() != "-1" &&
								(bool)row.Cells[chGroup.Index].Value == (bool)compareRow.Cells[chGroup.Index].Value &&
								row.Cells[chSortOrder.Index].Value.ToString().Equals(compareRow.Cells[chSortOrder.Index].Value.ToString()))
							{
								string strError = string.Format("Fields {0} and {1} have the same sort index.", row.Cells[chName.Index].Value.ToString(), compareRow.Cells[chName.Index].Value.ToString());
								if (!invalidEntries.ContainsKey(row.Index))
								{
									invalidEntries.Add(row.Index, strError);
								}
								if (!invalidEntries.ContainsKey(compareRow.Index))
								{
									invalidEntries.Add(compareRow.Index, strError);
								}
							}
						}
					}
                }
			}

            foreach (int key in invalidEntries.Keys)
			{
				dgvSelected[chSortOrder.Index, key].ErrorText = invalidEntries[key];
				dgvSelected[chSortOrder.Index, key].ToolTipText = invalidEntries[key];
				dgvSelected.Rows[key].ErrorText = invalidEntries[key];
			}

			this.btnFixSortErrors.Enabled = invalidEntries.Count > 0;
			return (invalidEntries.Count == 0);
		}

		/// <summary>
		/// Returns the highest DefaultSortIndex among grouped fields, or -1 when none is grouped.
		/// </summary>
		private int GetHighestGroupSortIndex()
		{
			List<ViewField> fields = new List<ViewField>();

			fields.AddRange(Array.FindAll(m_oView.Fields.ToArray(), delegate(ViewField m) { return m.IsGroup; }));

			if (fields.Count > 0)
            {
				fields.Sort(delegate(ViewField a, ViewField b) { return a.DefaultSortIndex.CompareTo(b.DefaultSortIndex); });
				return fields[fields.Count - 1].DefaultSortIndex;
            }

			return -1;
        }

		/// <summary>
		/// Only renumbers indices; PopulateGrid then shows them and disables the button until the
		/// next validation.
		/// </summary>
		private void btnFixSortErrors_Click(object sender, EventArgs e)
		{
			ResortFields();
			PopulateGrid();
		}

		/// <summary>
		/// The sort order column can hold ints from edits and strings from PopulateGrid; when two
		/// values differ in type they are compared as text, so 10 sorts before "2". Same-type pairs
		/// use the grid's default comparison.
		/// </summary>
		private void dgvSelected_SortCompare(object sender, DataGridViewSortCompareEventArgs e)
		{
			//We do this because we can sort by direction "Incorrectly" as long as they are Strings.  If it's not a string,
			//Sorting causes the records to disappear. If it's not equal, we sort it as strings
			if (e.CellValue1.GetType() != e.CellValue2.GetType())
			{
				e.SortResult = e.CellValue1.ToString().CompareTo(e.CellValue2.ToString());
				e.Handled = true;
			}
		}

        /// <summary>
        /// Last tie-breaker for ResortFields: orders fields by their position in the view's field
        /// list, where a field not in the list has index -1 and comes first.
        /// </summary>
        class FieldCompareByColumnIndex : ViewField.AFieldComparer
        {
            IView m_oView;
            public FieldCompareByColumnIndex(IView view)
            {
                m_oView = view;
            }

            public override int Comparison(ViewField a, ViewField b)
            {
                return (m_oView.Fields.IndexOf(a).CompareTo(m_oView.Fields.IndexOf(b)));
            }
        }

		/// <summary>
		/// EndEdit commits the checkbox click at once, so the group flag and validation reflect it
		/// without the user leaving the cell.
		/// </summary>
		private void dgvSelected_CellContentClick(object sender, DataGridViewCellEventArgs e)
		{
			if (e.ColumnIndex == chGroup.Index)
			{
				dgvSelected.EndEdit();
				ValidateSortIndices();
			}
		}
	}
}
