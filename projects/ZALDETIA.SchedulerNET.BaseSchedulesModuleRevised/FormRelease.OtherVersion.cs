/*
 * A modal release dialog. Initialize takes the shifts, four item lists and optional link data,
 * then fills the shift combo and four checkbox list views. The caller reads the chosen date,
 * shift, notes and checked items after OK. In each list view, row 0 is a "Select All" row and
 * every later row carries its item in Tag. Ticking a data row runs CheckAuto, which, when link
 * groups exist, applies the same state to linked rows and then syncs each category checkbox, whose
 * handler enables or disables its list. The flags m_SkipAction and mSkipCheck control how far that
 * propagation spreads through the nested ItemCheck events that each Checked assignment raises.
 */
namespace ZALDETIA.SchedulerNET
{
	using System;
	using System.Drawing;
	using System.Collections;
	using System.ComponentModel;
	using System.Windows.Forms;
	using TormeVex;
	using TormeVex.NameValue;


	/// <summary>
	/// Dialog that collects a start date, a shift, notes and the paperwork, cut-list, machine and
	/// label items to release. Call Initialize before showing it, and read the results from the
	/// public properties once it closes with DialogResult.OK.
	/// </summary>
	public class FormRelease : System.Windows.Forms.Form
	{
		#region member variables
		/// <summary>
		/// Text of the extra first row added to each non-empty list view. Every loop that reads
		/// item Tags starts at index 1 to skip this row, which has no Tag.
		/// </summary>
		private const string SELECT_ALL = "Select All";

		/// <summary>
		/// True while a "Select All" row is cascading through its list. CheckAllListView then skips
		/// linking within that same list, but the cross-list flipping still runs for every row.
		/// </summary>
		private bool m_SkipAction = false;
		
		/// <summary>
		/// Held as passed in; btnOK_Click picks the chosen shift from it using the combo's
		/// SelectedIndex.
		/// </summary>
		private NameGUIDList m_alShifts;
		/// <summary>
		/// Source arrays are held as passed in. PopulateListView casts paperwork, label and
		/// cut-list elements to ActiveReport and machine elements to TormeVex.Scheduling.Machine,
		/// so an element of another type throws InvalidCastException there.
		/// </summary>
		private ArrayList m_alPaperworks;
		private ArrayList m_alLabels;
		private ArrayList m_alMachines;
		private ArrayList m_alCutLists;
		private ZALDETIA.View.ViewTypes m_eViewType;
        /// <summary>
        /// Captured from the picker only when OK passes validation, so it keeps default(DateTime)
        /// until then.
        /// </summary>
        private DateTime m_dtStartDate;
        private string m_sNotes = String.Empty;
		/// <summary>
		/// Taken from m_alShifts on a successful OK; null before that.
		/// </summary>
		private NameGUID m_oShift;
		/// <summary>
		/// The four Selected lists stay null until OK passes validation.
		/// </summary>
		private ArrayList m_alSelectedPaperworks;
		private ArrayList m_alSelectedLabels;
		private ArrayList m_alSelectedMachines;
		private ArrayList m_alSelectedCutLists;
		/// <summary>
		/// References to each list's "Select All" row. PopulateListView assigns one only when the
		/// matching array has elements; otherwise the field is left unchanged.
		/// </summary>
		private System.Windows.Forms.ListViewItem m_oSelectedAllPaperworks;
		private System.Windows.Forms.ListViewItem m_oSelectedAllLabels;
		private System.Windows.Forms.ListViewItem m_oSelectedAllMachines;
		private System.Windows.Forms.ListViewItem m_oSelectedAllCutLists;
		#endregion

		#region controls
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.DateTimePicker dateTimePicker1;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.Button btnCancel;
        private CheckBox ckxLabel;
        private GroupBox gbxPaperwork;
        private GroupBox gbxMachine;
        private GroupBox gbxLabel;
        private CheckBox ckxPaperwork;
        private CheckBox ckxMachine;
        private CheckBox ckxReleaseAll;
        private ColumnHeader columnHeader1;
        private ColumnHeader columnHeader2;
        private ColumnHeader columnHeader3;
        private ColumnHeader columnHeader4;
        private ColumnHeader columnHeader5;
        private ColumnHeader columnHeader6;
        /// <summary>
        /// PopulateListView fixes the row order in these four lists, and the handlers depend on it:
        /// row 0 is "Select All" and data rows follow in array order.
        /// </summary>
        private ListView lvMachines;
        private ListView lvLabels;
        private ListView lvPaperworks;
        private ComboBox cbxShift;
        private ColumnHeader columnHeader8;
        private ColumnHeader columnHeader7;
        /// <summary>
        /// contextMenu1, 2 and 3 are attached to the paperwork, label and cut-list lists in
        /// InitializeComponent; lvMachines is given no context menu, so machine rows offer no
        /// quantity editor.
        /// </summary>
        private ContextMenu contextMenu1;
        private MenuItem miEditQuantity;
        private ContextMenu contextMenu2;
        private MenuItem miQuantityToPrintLabel;
        private Label label3;
        private Label lblBatch;
        private GroupBox gbxCutList;
        private CheckBox ckxCutlist;
        private ColumnHeader columnHeader9;
        private ColumnHeader columnHeader10;
        private ColumnHeader columnHeader11;
        private ListView lvCutList;
        private ContextMenu contextMenu3;
        private MenuItem miEditCutListQuantity;
        private Label label4;
        private TextBox txtNotes;
        private System.ComponentModel.Container components;
		#endregion
		
		#region constructors and init
		/// <summary>
		/// Only builds the controls; the lists stay empty and the shift combo unfilled until
		/// Initialize runs.
		/// </summary>
		public FormRelease()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
		}

        /// <summary>
        /// Managed components are released only when called with disposing true; the base Form then
        /// releases its own resources in either case.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                    components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// When null or empty, no linked items are selected automatically.
        /// </summary>
        private LinkToReportListGroupList mLinkToReportListGroupList;
		/// <summary>
		/// Every list argument must be non-null, since each Count is read. Shift names go into the
		/// combo in the same order as the shifts list, so SelectedIndex later indexes m_alShifts
		/// directly.
		/// </summary>
		public void Initialize(ZALDETIA.View.ViewTypes viewType,NameGUIDList shifts, ArrayList paperworkReports,ArrayList machines,ArrayList labelReports,ArrayList cutlistReports,string BatchName, LinkToReportListGroupList oLinkToReportListGroupList)
		{
            // Used by CheckAuto and CheckOnLinkToReportListGroupList; nothing in this dialog
            // modifies it.
            mLinkToReportListGroupList = oLinkToReportListGroupList;
            lblBatch.Text =  BatchName;
            
			m_eViewType = viewType;
			m_alShifts = shifts;
			m_alPaperworks = paperworkReports;
			m_alMachines = machines;
			m_alLabels = labelReports;
			m_alCutLists = cutlistReports;

			// Cleared first, so calling Initialize again on the same form does not append
			// duplicate shift names.
			cbxShift.Items.Clear();
			for (int i = 0; i < m_alShifts.Count; i++)
			{
				NameGUID shift = (NameGUID) m_alShifts[i] ;
				cbxShift.Items.Add(shift.Name);
			}

			// The first shift is preselected, so the shift check in ValidateInput passes whenever
			// at least one shift exists.
			if (cbxShift.Items.Count > 0)
				cbxShift.SelectedIndex = 0;
			//now populate the listviews with items
			PopulateListView();
		}
		#endregion
        /// <summary>
        /// Empty until OK is accepted.
        /// </summary>
        public string Notes
        {
            get { return m_sNotes; }
        }

        #region properties and methods
        public DateTime StartDate
		{
			get { return m_dtStartDate;}
		}

		public NameGUID Shift
		{
			get {return m_oShift;}
		}


		public ArrayList SelectedPaperwork
		{
			get {return m_alSelectedPaperworks ;}
		}

		public ArrayList SelectedCutList
		{
			get {return m_alSelectedCutLists ;}
		}


		public ArrayList SelectedMachines
		{
			get {return m_alSelectedMachines;}
		}


		public ArrayList SelectedLabels
		{
			get {return m_alSelectedLabels;}
		}


		/// <summary>
		/// These report the category checkboxes, not whether any row under them is checked.
		/// </summary>
		public bool ReleasePaperwork
		{
			get {return ckxPaperwork.Checked;}
		}

		public bool ReleaseMachines
		{
			get {return ckxMachine.Checked;}
		}

		public bool ReleaseLabels
		{
			get {return ckxLabel.Checked;}
		}

        #endregion
		#region private methods
		/// <summary>
		/// Rebuilds all four lists. In each one, row i+1 holds element i of the matching array,
		/// because row 0 is "Select All" whenever the array is not empty.
		/// </summary>
		private void PopulateListView()
		{
			// BeginUpdate and EndUpdate suspend repainting while rows are cleared and re-added;
			// the same pattern repeats for each of the four lists.
			lvPaperworks.BeginUpdate();
			lvPaperworks.Items.Clear();

			// The Select All row is added only when there is data, so an empty array leaves the
			// list with zero rows, and every loop that starts at index 1 then does nothing.
			if (m_alPaperworks.Count > 0)
			{
				m_oSelectedAllPaperworks = new ListViewItem(SELECT_ALL);
				lvPaperworks.Items.Add(m_oSelectedAllPaperworks);
			}

			for (int i = 0; i < m_alPaperworks.Count; i++)
			{
				ActiveReport paperwork = (ActiveReport) m_alPaperworks[i];
				ListViewItem item = new ListViewItem();
				item.Tag = paperwork;
				item.Text = paperwork.Name;
				item.SubItems.Add(paperwork.PrinterName);
				// Column 2 holds the quantity; the edit-quantity handlers rewrite SubItems[2].
				item.SubItems.Add(paperwork.QuantityToPrint.ToString());
				lvPaperworks.Items.Add(item);
			}
			lvPaperworks.EndUpdate();
			//
			//--cutlist
			lvCutList.BeginUpdate();
			lvCutList.Items.Clear();

			if (m_alCutLists.Count > 0)
			{
				m_oSelectedAllCutLists = new ListViewItem(SELECT_ALL);
				lvCutList.Items.Add(m_oSelectedAllCutLists);
			}

			for (int i = 0; i < m_alCutLists.Count; i++)
			{
				ActiveReport cutlist = (ActiveReport) m_alCutLists[i];
				ListViewItem item = new ListViewItem();
				item.Tag = cutlist;
				item.Text = cutlist.Name;
				item.SubItems.Add(cutlist.PrinterName);
				item.SubItems.Add(cutlist.QuantityToPrint.ToString());
				lvCutList.Items.Add(item);
			}
			lvCutList.EndUpdate();

			//--
			lvMachines.BeginUpdate();
			lvMachines.Items.Clear();

			if (m_alMachines.Count > 0)
			{
				m_oSelectedAllMachines = new ListViewItem(SELECT_ALL);
				lvMachines.Items.Add(m_oSelectedAllMachines);
			}

			for (int i = 0; i < m_alMachines.Count; i++)
			{
				// Machine rows store the Machine object in Tag. CheckAuto and CheckAllListView
				// identify machines by MachineID.ToString(), while report rows are identified by
				// their ID.
				TormeVex.Scheduling.Machine machine = (TormeVex.Scheduling.Machine) m_alMachines[i];
				ListViewItem item = new ListViewItem();
				item.Tag = machine;
				item.Text = machine.MachineName;
				// Fills the Description column so machine rows have a value in both columns.
				item.SubItems.Add("");
				lvMachines.Items.Add(item);
			}
			lvMachines.EndUpdate();

			lvLabels.BeginUpdate();
			lvLabels.Items.Clear();

			if (m_alLabels.Count > 0)
			{
				m_oSelectedAllLabels = new ListViewItem(SELECT_ALL);
				lvLabels.Items.Add(m_oSelectedAllLabels);
			}

			for (int i = 0; i < m_alLabels.Count; i++)
			{
				ActiveReport label = (ActiveReport) m_alLabels[i];
				ListViewItem item = new ListViewItem();
				item.Tag = label;
				item.Text = label.Name;
				item.SubItems.Add(label.PrinterName);
				item.SubItems.Add(label.QuantityToPrint.ToString());
				lvLabels.Items.Add(item);
			}
			lvLabels.EndUpdate();
		}

		/// <summary>
		/// Shows a warning and returns false at the first failing check, so at most one message
		/// appears per click.
		/// </summary>
		private bool ValidateInput()
		{
			bool isValid = true;
			// Checks run in order, date first and then shift.
			if (dateTimePicker1.Value == DateTime.MinValue)
			{
				isValid = false;
				ZALDETIABox.Show("Please select a valid start date to continue.","Warning");
				return isValid;
			}

			// With an empty shift list the combo has no items, SelectedIndex stays -1, and this
			// check fails on every OK click.
			if (cbxShift.SelectedIndex < 0)
			{
				isValid = false;
				ZALDETIABox.Show("Please select a valid shift number to continue.","Warning");
				return isValid;
			}
			
			return isValid;
		}

		/// <summary>
		/// An unchecked category yields an empty list even if rows under it are checked.
		/// </summary>
		private ArrayList GetCheckedPaperwork()
		{
			// The category checkbox decides, not the list's Enabled state; the two normally agree
			// because the checkbox handler sets Enabled.
			if (ckxPaperwork.Checked)
				return GetCheckedItems(lvPaperworks);
			return new ArrayList();
		}

		private ArrayList GetCheckedCutList()
		{
			if (ckxCutlist.Checked)
				return GetCheckedItems(lvCutList);
			return new ArrayList();
		}

		private ArrayList GetCheckedMachines()
		{
			if (ckxMachine.Checked)
				return GetCheckedItems(lvMachines);
			return new ArrayList();
		}

		private ArrayList GetCheckedLabels()
		{
			if (ckxLabel.Checked)
				return GetCheckedItems(lvLabels);
			return new ArrayList();
		}

		/// <summary>
		/// Returns the Tags of checked rows, never the "Select All" row.
		/// </summary>
		private ArrayList GetCheckedItems(ListView lv)
		{
			// The order follows the rows, which follow the source array. Example: rows 0 "Select
			// All", 1 A checked, 2 B unchecked, 3 C checked give [A, C].
			ArrayList alCheckedItems = new ArrayList();
			//do not check for "Select All" item;
			for (int i = 1; i < lv.Items.Count; i++)
			{
				ListViewItem item = lv.Items[i];
				if (item.Checked)
				{
					alCheckedItems.Add(item.Tag);
				}

			}
			return alCheckedItems;
		}

		/// <summary>
		/// Each assignment raises ItemCheck for that row, so linked-item handling runs once per
		/// row.
		/// </summary>
		private void MarkAllItems(ListView lv,bool isChecked)
		{
			//do not check for "Select All" item
			for (int i = 1; i < lv.Items.Count; i++)
			{
				ListViewItem item = lv.Items[i];
				// Called only from the Select All branch of the ItemCheck handlers, which set
				// m_SkipAction around this loop. Each per-row ItemCheck therefore reaches
				// CheckAuto with own-list linking turned off.
				item.Checked = isChecked;
                
			}
		}

		#endregion
		#region windows form designer

		#region "windows form designer"
		/// <summary>
		/// Lays out every control and wires the event handlers. Each list view starts disabled with
		/// checkboxes on, so its rows can be ticked only after its category checkbox is checked.
		/// AcceptButton and CancelButton map Enter and Esc to OK and Cancel.
		/// </summary>
		private void InitializeComponent()
		{
            this.label1 = new System.Windows.Forms.Label();
            this.dateTimePicker1 = new System.Windows.Forms.DateTimePicker();
            this.label2 = new System.Windows.Forms.Label();
            this.cbxShift = new System.Windows.Forms.ComboBox();
            this.ckxPaperwork = new System.Windows.Forms.CheckBox();
            this.ckxMachine = new System.Windows.Forms.CheckBox();
            this.ckxLabel = new System.Windows.Forms.CheckBox();
            this.btnOK = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.ckxReleaseAll = new System.Windows.Forms.CheckBox();
            this.gbxPaperwork = new System.Windows.Forms.GroupBox();
            this.lvPaperworks = new System.Windows.Forms.ListView();
            this.columnHeader1 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader2 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader8 = new System.Windows.Forms.ColumnHeader();
            this.contextMenu1 = new System.Windows.Forms.ContextMenu();
            this.miEditQuantity = new System.Windows.Forms.MenuItem();
            this.gbxMachine = new System.Windows.Forms.GroupBox();
            this.lvMachines = new System.Windows.Forms.ListView();
            this.columnHeader3 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader4 = new System.Windows.Forms.ColumnHeader();
            this.gbxLabel = new System.Windows.Forms.GroupBox();
            this.lvLabels = new System.Windows.Forms.ListView();
            this.columnHeader5 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader6 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader7 = new System.Windows.Forms.ColumnHeader();
            this.contextMenu2 = new System.Windows.Forms.ContextMenu();
            this.miQuantityToPrintLabel = new System.Windows.Forms.MenuItem();
            this.label3 = new System.Windows.Forms.Label();
            this.lblBatch = new System.Windows.Forms.Label();
            this.gbxCutList = new System.Windows.Forms.GroupBox();
            this.ckxCutlist = new System.Windows.Forms.CheckBox();
            this.lvCutList = new System.Windows.Forms.ListView();
            this.columnHeader9 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader10 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader11 = new System.Windows.Forms.ColumnHeader();
            this.contextMenu3 = new System.Windows.Forms.ContextMenu();
            this.miEditCutListQuantity = new System.Windows.Forms.MenuItem();
            this.label4 = new System.Windows.Forms.Label();
            this.txtNotes = new System.Windows.Forms.TextBox();
            this.gbxPaperwork.SuspendLayout();
            this.gbxMachine.SuspendLayout();
            this.gbxLabel.SuspendLayout();
            this.gbxCutList.SuspendLayout();
            this.SuspendLayout();
            // 
            // label1
            // 
            this.label1.Location = new System.Drawing.Point(24, 32);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(64, 16);
            this.label1.TabIndex = 0;
            this.label1.Text = "Start Date:";
            // 
            // dateTimePicker1
            // 
            this.dateTimePicker1.Location = new System.Drawing.Point(103, 32);
            this.dateTimePicker1.Name = "dateTimePicker1";
            this.dateTimePicker1.Size = new System.Drawing.Size(192, 20);
            this.dateTimePicker1.TabIndex = 1;
            // 
            // label2
            // 
            this.label2.Location = new System.Drawing.Point(24, 56);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(64, 16);
            this.label2.TabIndex = 2;
            this.label2.Text = "Shift #:";
            // 
            // cbxShift
            // 
            this.cbxShift.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxShift.Location = new System.Drawing.Point(103, 56);
            this.cbxShift.Name = "cbxShift";
            this.cbxShift.Size = new System.Drawing.Size(192, 21);
            this.cbxShift.TabIndex = 3;
            // 
            // ckxPaperwork
            // 
            this.ckxPaperwork.Location = new System.Drawing.Point(8, 16);
            this.ckxPaperwork.Name = "ckxPaperwork";
            this.ckxPaperwork.Size = new System.Drawing.Size(392, 24);
            this.ckxPaperwork.TabIndex = 4;
            this.ckxPaperwork.Text = "Paperwork Release";
            this.ckxPaperwork.CheckedChanged += new System.EventHandler(this.ckxPaperwork_CheckedChanged);
            // 
            // ckxMachine
            // 
            this.ckxMachine.Location = new System.Drawing.Point(8, 16);
            this.ckxMachine.Name = "ckxMachine";
            this.ckxMachine.Size = new System.Drawing.Size(392, 24);
            this.ckxMachine.TabIndex = 5;
            this.ckxMachine.Text = "Machine Release";
            this.ckxMachine.CheckedChanged += new System.EventHandler(this.ckxMachine_CheckedChanged);
            // 
            // ckxLabel
            // 
            this.ckxLabel.Location = new System.Drawing.Point(8, 16);
            this.ckxLabel.Name = "ckxLabel";
            this.ckxLabel.Size = new System.Drawing.Size(392, 24);
            this.ckxLabel.TabIndex = 6;
            this.ckxLabel.Text = "Label Release";
            this.ckxLabel.CheckedChanged += new System.EventHandler(this.ckxLabel_CheckedChanged);
            // 
            // btnOK
            // 
            this.btnOK.Location = new System.Drawing.Point(728, 444);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(96, 23);
            this.btnOK.TabIndex = 8;
            this.btnOK.Text = "OK";
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Location = new System.Drawing.Point(832, 444);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(96, 23);
            this.btnCancel.TabIndex = 9;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // ckxReleaseAll
            // 
            this.ckxReleaseAll.Location = new System.Drawing.Point(24, 87);
            this.ckxReleaseAll.Name = "ckxReleaseAll";
            this.ckxReleaseAll.Size = new System.Drawing.Size(192, 16);
            this.ckxReleaseAll.TabIndex = 5;
            this.ckxReleaseAll.Text = "Release All";
            this.ckxReleaseAll.CheckedChanged += new System.EventHandler(this.ckxReleaseAll_CheckedChanged);
            // 
            // gbxPaperwork
            // 
            this.gbxPaperwork.Controls.AddRange(new System.Windows.Forms.Control[] {
            this.ckxPaperwork,
            this.lvPaperworks});
            this.gbxPaperwork.Location = new System.Drawing.Point(16, 105);
            this.gbxPaperwork.Name = "gbxPaperwork";
            this.gbxPaperwork.Size = new System.Drawing.Size(448, 160);
            this.gbxPaperwork.TabIndex = 13;
            this.gbxPaperwork.TabStop = false;
            // 
            // lvPaperworks
            // 
            this.lvPaperworks.CheckBoxes = true;
            this.lvPaperworks.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader1,
            this.columnHeader2,
            this.columnHeader8});
            this.lvPaperworks.ContextMenu = this.contextMenu1;
            this.lvPaperworks.Enabled = false;
            this.lvPaperworks.FullRowSelect = true;
            this.lvPaperworks.Location = new System.Drawing.Point(8, 40);
            this.lvPaperworks.MultiSelect = false;
            this.lvPaperworks.Name = "lvPaperworks";
            this.lvPaperworks.Size = new System.Drawing.Size(432, 112);
            this.lvPaperworks.TabIndex = 16;
            this.lvPaperworks.View = System.Windows.Forms.View.Details;
            this.lvPaperworks.ItemCheck += new System.Windows.Forms.ItemCheckEventHandler(this.lvPaperworks_ItemCheck);
            // 
            // columnHeader1
            // 
            this.columnHeader1.Text = "Name";
            this.columnHeader1.Width = 150;
            // 
            // columnHeader2
            // 
            this.columnHeader2.Text = "Printer Name";
            this.columnHeader2.Width = 200;
            // 
            // columnHeader8
            // 
            this.columnHeader8.Text = "Qty";
            // 
            // contextMenu1
            // 
            this.contextMenu1.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
            this.miEditQuantity});
            // 
            // miEditQuantity
            // 
            this.miEditQuantity.Index = 0;
            this.miEditQuantity.Text = "Edit Quantity to Print...";
            this.miEditQuantity.Click += new System.EventHandler(this.miEditQuantity_Click);
            // 
            // gbxMachine
            // 
            this.gbxMachine.Controls.AddRange(new System.Windows.Forms.Control[] {
            this.ckxMachine,
            this.lvMachines});
            this.gbxMachine.Location = new System.Drawing.Point(480, 105);
            this.gbxMachine.Name = "gbxMachine";
            this.gbxMachine.Size = new System.Drawing.Size(448, 160);
            this.gbxMachine.TabIndex = 14;
            this.gbxMachine.TabStop = false;
            // 
            // lvMachines
            // 
            this.lvMachines.CheckBoxes = true;
            this.lvMachines.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader3,
            this.columnHeader4});
            this.lvMachines.Enabled = false;
            this.lvMachines.FullRowSelect = true;
            this.lvMachines.Location = new System.Drawing.Point(8, 40);
            this.lvMachines.MultiSelect = false;
            this.lvMachines.Name = "lvMachines";
            this.lvMachines.Size = new System.Drawing.Size(432, 112);
            this.lvMachines.TabIndex = 17;
            this.lvMachines.View = System.Windows.Forms.View.Details;
            this.lvMachines.ItemCheck += new System.Windows.Forms.ItemCheckEventHandler(this.lvMachines_ItemCheck);
            // 
            // columnHeader3
            // 
            this.columnHeader3.Text = "Name";
            this.columnHeader3.Width = 150;
            // 
            // columnHeader4
            // 
            this.columnHeader4.Text = "Description";
            this.columnHeader4.Width = 200;
            // 
            // gbxLabel
            // 
            this.gbxLabel.Controls.AddRange(new System.Windows.Forms.Control[] {
            this.ckxLabel,
            this.lvLabels});
            this.gbxLabel.Location = new System.Drawing.Point(16, 273);
            this.gbxLabel.Name = "gbxLabel";
            this.gbxLabel.Size = new System.Drawing.Size(448, 160);
            this.gbxLabel.TabIndex = 15;
            this.gbxLabel.TabStop = false;
            // 
            // lvLabels
            // 
            this.lvLabels.CheckBoxes = true;
            this.lvLabels.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader5,
            this.columnHeader6,
            this.columnHeader7});
            this.lvLabels.ContextMenu = this.contextMenu2;
            this.lvLabels.Enabled = false;
            this.lvLabels.FullRowSelect = true;
            this.lvLabels.Location = new System.Drawing.Point(8, 40);
            this.lvLabels.MultiSelect = false;
            this.lvLabels.Name = "lvLabels";
            this.lvLabels.Size = new System.Drawing.Size(432, 112);
            this.lvLabels.TabIndex = 18;
            this.lvLabels.View = System.Windows.Forms.View.Details;
            this.lvLabels.ItemCheck += new System.Windows.Forms.ItemCheckEventHandler(this.lvLabels_ItemCheck);
            // 
            // columnHeader5
            // 
            this.columnHeader5.Text = "Name";
            this.columnHeader5.Width = 150;
            // 
            // columnHeader6
            // 
            this.columnHeader6.Text = "Printer Name";
            this.columnHeader6.Width = 200;
            // 
            // columnHeader7
            // 
            this.columnHeader7.Text = "Qty";
            // 
            // contextMenu2
            // 
            this.contextMenu2.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
            this.miQuantityToPrintLabel});
            // 
            // miQuantityToPrintLabel
            // 
            this.miQuantityToPrintLabel.Index = 0;
            this.miQuantityToPrintLabel.Text = "Edit Quantity to Print Label...";
            this.miQuantityToPrintLabel.Click += new System.EventHandler(this.miQuantityToPrintLabel_Click);
            // 
            // label3
            // 
            this.label3.Location = new System.Drawing.Point(24, 8);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(64, 16);
            this.label3.TabIndex = 16;
            this.label3.Text = "Batch #:";
            // 
            // lblBatch
            // 
            this.lblBatch.Location = new System.Drawing.Point(103, 8);
            this.lblBatch.Name = "lblBatch";
            this.lblBatch.Size = new System.Drawing.Size(192, 16);
            this.lblBatch.TabIndex = 17;
            this.lblBatch.Text = "lblBatch";
            this.lblBatch.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // gbxCutList
            // 
            this.gbxCutList.Controls.AddRange(new System.Windows.Forms.Control[] {
            this.ckxCutlist,
            this.lvCutList});
            this.gbxCutList.Location = new System.Drawing.Point(480, 273);
            this.gbxCutList.Name = "gbxCutList";
            this.gbxCutList.Size = new System.Drawing.Size(448, 160);
            this.gbxCutList.TabIndex = 18;
            this.gbxCutList.TabStop = false;
            // 
            // ckxCutlist
            // 
            this.ckxCutlist.Location = new System.Drawing.Point(8, 16);
            this.ckxCutlist.Name = "ckxCutlist";
            this.ckxCutlist.Size = new System.Drawing.Size(392, 24);
            this.ckxCutlist.TabIndex = 4;
            this.ckxCutlist.Text = "CutList Release";
            this.ckxCutlist.CheckedChanged += new System.EventHandler(this.ckxCutlist_CheckedChanged);
            // 
            // lvCutList
            // 
            this.lvCutList.CheckBoxes = true;
            this.lvCutList.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader9,
            this.columnHeader10,
            this.columnHeader11});
            this.lvCutList.ContextMenu = this.contextMenu3;
            this.lvCutList.Enabled = false;
            this.lvCutList.FullRowSelect = true;
            this.lvCutList.Location = new System.Drawing.Point(8, 40);
            this.lvCutList.MultiSelect = false;
            this.lvCutList.Name = "lvCutList";
            this.lvCutList.Size = new System.Drawing.Size(432, 112);
            this.lvCutList.TabIndex = 16;
            this.lvCutList.View = System.Windows.Forms.View.Details;
            this.lvCutList.ItemCheck += new System.Windows.Forms.ItemCheckEventHandler(this.lvCutList_ItemCheck);
            // 
            // columnHeader9
            // 
            this.columnHeader9.Text = "Name";
            this.columnHeader9.Width = 150;
            // 
            // columnHeader10
            // 
            this.columnHeader10.Text = "Printer Name";
            this.columnHeader10.Width = 200;
            // 
            // columnHeader11
            // 
            this.columnHeader11.Text = "Qty";
            // 
            // contextMenu3
            // 
            this.contextMenu3.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
            this.miEditCutListQuantity});
            // 
            // miEditCutListQuantity
            // 
            this.miEditCutListQuantity.Index = 0;
            this.miEditCutListQuantity.Text = "Edit Quantity to Print...";
            this.miEditCutListQuantity.Click += new System.EventHandler(this.miEditCutListQuantity_Click);
            // 
            // label4
            // 
            this.label4.Location = new System.Drawing.Point(336, 8);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(64, 16);
            this.label4.TabIndex = 19;
            this.label4.Text = "Notes:";
            // 
            // txtNotes
            // 
            this.txtNotes.Location = new System.Drawing.Point(407, 8);
            this.txtNotes.Multiline = true;
            this.txtNotes.Name = "txtNotes";
            this.txtNotes.Size = new System.Drawing.Size(232, 72);
            this.txtNotes.TabIndex = 4;
            this.txtNotes.Text = "";
            // 
            // FormRelease
            // 
            this.AcceptButton = this.btnOK;
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(938, 479);
            this.Controls.AddRange(new System.Windows.Forms.Control[] {
            this.txtNotes,
            this.label4,
            this.gbxCutList,
            this.lblBatch,
            this.label3,
            this.gbxPaperwork,
            this.ckxReleaseAll,
            this.btnCancel,
            this.btnOK,
            this.cbxShift,
            this.label2,
            this.dateTimePicker1,
            this.label1,
            this.gbxMachine,
            this.gbxLabel});
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormRelease";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Release To WIP";
            this.gbxPaperwork.ResumeLayout(false);
            this.gbxMachine.ResumeLayout(false);
            this.gbxLabel.ResumeLayout(false);
            this.gbxCutList.ResumeLayout(false);
            this.ResumeLayout(false);

        }
        #endregion
		#endregion

		#region "event handlers"
		/// <summary>
		/// The OK button has no DialogResult of its own, so a failed validation keeps the dialog
		/// open. Results are captured only on success.
		/// </summary>
		private void btnOK_Click(object sender, System.EventArgs e)
		{
			if (ValidateInput())
			{
				m_dtStartDate = dateTimePicker1.Value;
				// Valid because the combo items mirror the order of m_alShifts.
				m_oShift = m_alShifts[cbxShift.SelectedIndex] ;
				
				// Each Get* call returns a new ArrayList, but its elements are the same objects
				// held in the source arrays, so quantity edits made in this dialog are visible to
				// the caller through both.
				m_alSelectedPaperworks = GetCheckedPaperwork();
				m_alSelectedMachines = GetCheckedMachines();
				m_alSelectedLabels = GetCheckedLabels();
				m_alSelectedCutLists = GetCheckedCutList();
                m_sNotes = txtNotes.Text;
				// Setting DialogResult on a modal form closes it and ends the caller's ShowDialog.
				this.DialogResult = DialogResult.OK;
			}
		}

		private void btnCancel_Click(object sender, System.EventArgs e)
		{
			// Closes the dialog without touching any result field, so the Selected lists stay null
			// for the caller.
			this.DialogResult = DialogResult.Cancel;
		}

		/// <summary>
		/// Setting each category checkbox also fires its CheckedChanged handler, which sets the
		/// same Enabled value on its list.
		/// </summary>
		private void ckxReleaseAll_CheckedChanged(object sender, System.EventArgs e)
		{
			// Only the category checkboxes and Enabled states change; no row gets checked, so with
			// no rows ticked OK still returns four empty selection lists.
			ckxPaperwork.Checked = ckxReleaseAll.Checked;
			lvPaperworks.Enabled = ckxReleaseAll.Checked;
			
			ckxMachine.Checked = ckxReleaseAll.Checked;
			lvMachines.Enabled = ckxReleaseAll.Checked;
			
			ckxLabel.Checked = ckxReleaseAll.Checked;
			lvLabels.Enabled = ckxReleaseAll.Checked;

			//--cutlist
			ckxCutlist.Checked = ckxReleaseAll.Checked;
			lvCutList.Enabled = ckxReleaseAll.Checked;
		}

		#endregion

		private void ckxPaperwork_CheckedChanged(object sender, System.EventArgs e)
		{
			// Unchecking disables the list but leaves its rows checked; GetCheckedPaperwork then
			// ignores those rows because the checkbox is off.
			lvPaperworks.Enabled = ckxPaperwork.Checked;
			
		}

		private void ckxMachine_CheckedChanged(object sender, System.EventArgs e)
		{
			lvMachines.Enabled = ckxMachine.Checked;
		}

		private void ckxLabel_CheckedChanged(object sender, System.EventArgs e)
		{
			lvLabels.Enabled = ckxLabel.Checked;
			
		}

		#region "automatic selection methods"
		#region normal checking module
		/// <summary>
		/// True when any group of the given link type holds a link from FromItemID to ToItemID.
		/// Direction matters: a link A to B does not match B to A. A null or empty group list gives
		/// false.
		/// </summary>
		private bool CheckOnLinkToReportListGroupList(ScheduleLinkType oScheduleLinkType, string FromItemID, string ToItemID)
		{
			// A linear scan: each call walks the groups and their links, and CheckAllListView
			// calls it once per row, so the cost grows with rows times links.
			bool IsCheck = false;
			if (mLinkToReportListGroupList != null)
			{
				if (mLinkToReportListGroupList.Count > 0)
				{
					foreach (LinkToReportListGroup oLinkToReportListGroup in mLinkToReportListGroupList)
					{
						// Only groups whose link type matches are searched; when several groups
						// share that type, each is searched until a match turns up.
						if (oLinkToReportListGroup.ScheduleLinkType == oScheduleLinkType)
						{
							foreach (LinkToReport oLinkToReport in oLinkToReportListGroup.LinkToReportList)
							{
								if (oLinkToReport.FromItemID == FromItemID && oLinkToReport.ToItemID == ToItemID)
								{
									IsCheck = true;
									break;
								}
							}
						}
						// Stops the outer loop too once the inner loop has found a match.
						if (IsCheck)
							break;
					}
				}
			}
			return IsCheck;
		}


		/// <summary>
		/// Applies one item's check change to linked items. In the item's own list, rows it links
		/// to (same link type, item as From) get the same state, unless m_SkipAction is set. In the
		/// other three lists, rows whose link points to the item (their own link type, item as To)
		/// are flipped, not set. So a linked row that was already checked becomes unchecked when
		/// the source is checked. Last, each category checkbox is set to whether any row in its
		/// list is checked.
		/// </summary>
		private void CheckAllListView(string ItemID, ScheduleLinkType oScheduleLinkType, bool Checked)
		{
			#region paperwork
			// Own-list step. Example: checking paperwork P1 with a COMPONENT_PAPERWORKREPORT link
			// P1 to P2 also checks P2, while a link P2 to P1 alone would leave P2 untouched.
			if (oScheduleLinkType == ScheduleLinkType.COMPONENT_PAPERWORKREPORT && !m_SkipAction)
			{
				for (int i = 1; i < lvPaperworks.Items.Count; i++)
				{
					ListViewItem item = lvPaperworks.Items[i];
					ActiveReport oActiveReport = (ActiveReport)item.Tag;
					// Skips the source item itself.
					if (ItemID != oActiveReport.ID)
					{
						if (CheckOnLinkToReportListGroupList(ScheduleLinkType.COMPONENT_PAPERWORKREPORT, ItemID, oActiveReport.ID))
						{
							item.Checked = Checked;
						}
					}
				}
			}
			#endregion
			#region Machine
			if (oScheduleLinkType == ScheduleLinkType.COMPONENT_MACHINEREPORT && !m_SkipAction)
			{
				for (int i = 1; i < lvMachines.Items.Count; i++)
				{
					ListViewItem item = lvMachines.Items[i];
					TormeVex.Scheduling.Machine oMachine = (TormeVex.Scheduling.Machine)item.Tag;
					// Machine IDs are compared as strings, the same form as report IDs in the link
					// data.
					if (ItemID != oMachine.MachineID.ToString())
					{
						if (CheckOnLinkToReportListGroupList(ScheduleLinkType.COMPONENT_MACHINEREPORT, ItemID, oMachine.MachineID.ToString()))
						{
							item.Checked = Checked;
						}
					}
				}
			}
			#endregion
			#region Label
			if (oScheduleLinkType == ScheduleLinkType.COMPONENT_LABELREPORT && !m_SkipAction)
			{
				for (int i = 1; i < lvLabels.Items.Count; i++)
				{
					ListViewItem item = lvLabels.Items[i];
					ActiveReport oActiveReport = (ActiveReport)item.Tag;
					if (ItemID != oActiveReport.ID)
					{
						if (CheckOnLinkToReportListGroupList(ScheduleLinkType.COMPONENT_LABELREPORT, ItemID, oActiveReport.ID))
						{
							item.Checked = Checked;
						}
					}
				}
			}
			#endregion
			#region CutList
			if (oScheduleLinkType == ScheduleLinkType.COMPONENT_CUTLISTREPORT && !m_SkipAction)
			{
				for (int i = 1; i < lvCutList.Items.Count; i++)
				{
					ListViewItem item = lvCutList.Items[i];
					ActiveReport oActiveReport = (ActiveReport)item.Tag;
					if (ItemID != oActiveReport.ID)
					{
						if (CheckOnLinkToReportListGroupList(ScheduleLinkType.COMPONENT_CUTLISTREPORT, ItemID, oActiveReport.ID))
						{
							item.Checked = Checked;
						}
					}
				}
			}
			#endregion
			#region to switch
			// Cross-list step for paperwork rows. It runs when the source comes from any other
			// list, and a paperwork row R changes when a COMPONENT_PAPERWORKREPORT link from R to
			// ItemID exists. Each matching row is assigned Checked, the same value the source
			// received. This step does not check m_SkipAction, so it also runs for every row
			// during a Select All cascade.
			if (oScheduleLinkType == ScheduleLinkType.COMPONENT_MACHINEREPORT ||
				oScheduleLinkType == ScheduleLinkType.COMPONENT_LABELREPORT ||
				oScheduleLinkType == ScheduleLinkType.COMPONENT_CUTLISTREPORT)
			{
				for (int i = 1; i < lvPaperworks.Items.Count; i++)
				{
					ListViewItem item = lvPaperworks.Items[i];
					ActiveReport oActiveReport = (ActiveReport)item.Tag;
					if (CheckOnLinkToReportListGroupList(ScheduleLinkType.COMPONENT_PAPERWORKREPORT, oActiveReport.ID, ItemID))
					{
						item.Checked = Checked;
					}
				}
			}

			// The same cross-list step for machine rows, matched by MachineID string as the link's
			// From side under COMPONENT_MACHINEREPORT.
			if (oScheduleLinkType == ScheduleLinkType.COMPONENT_PAPERWORKREPORT ||
				oScheduleLinkType == ScheduleLinkType.COMPONENT_LABELREPORT ||
				oScheduleLinkType == ScheduleLinkType.COMPONENT_CUTLISTREPORT)
			{
				for (int i = 1; i < lvMachines.Items.Count; i++)
				{
					ListViewItem item = lvMachines.Items[i];
					TormeVex.Scheduling.Machine oMachine = (TormeVex.Scheduling.Machine)item.Tag;
					if (CheckOnLinkToReportListGroupList(ScheduleLinkType.COMPONENT_MACHINEREPORT, oMachine.MachineID.ToString(), ItemID))
					{
						item.Checked = Checked;
					}
				}
			}

			// The same cross-list step for label rows under COMPONENT_LABELREPORT.
			if (oScheduleLinkType == ScheduleLinkType.COMPONENT_MACHINEREPORT ||
				oScheduleLinkType == ScheduleLinkType.COMPONENT_PAPERWORKREPORT ||
				oScheduleLinkType == ScheduleLinkType.COMPONENT_CUTLISTREPORT)
			{
				for (int i = 1; i < lvLabels.Items.Count; i++)
				{
					ListViewItem item = lvLabels.Items[i];
					ActiveReport oActiveReport = (ActiveReport)item.Tag;
					if (CheckOnLinkToReportListGroupList(ScheduleLinkType.COMPONENT_LABELREPORT, oActiveReport.ID, ItemID))
					{
						item.Checked = Checked;
					}
				}
			}

			// The same cross-list step for cut-list rows under COMPONENT_CUTLISTREPORT.
			if (oScheduleLinkType == ScheduleLinkType.COMPONENT_MACHINEREPORT ||
				oScheduleLinkType == ScheduleLinkType.COMPONENT_LABELREPORT ||
				oScheduleLinkType == ScheduleLinkType.COMPONENT_PAPERWORKREPORT)
			{
				for (int i = 1; i < lvCutList.Items.Count; i++)
				{
					ListViewItem item = lvCutList.Items[i];
					ActiveReport oActiveReport = (ActiveReport)item.Tag;
					if (CheckOnLinkToReportListGroupList(ScheduleLinkType.COMPONENT_CUTLISTREPORT, oActiveReport.ID, ItemID))
					{
						item.Checked = Checked;
					}
				}
			}
			#endregion
			#region if not checked on any selection
			// Scans from row 0, so a checked "Select All" row alone keeps the category checked.
			// Setting the category checkbox also enables or disables its list through its
			// CheckedChanged handler.
			int iPaperwork = 0;
			for (int i = 0; i < lvPaperworks.Items.Count; i++)
			{
				ListViewItem item = lvPaperworks.Items[i];
				if (item.Checked)
					iPaperwork++;
				if (iPaperwork > 0)
					break;
			}
			// The category follows the rows in both directions. Example: unchecking the only
			// checked paperwork row leaves iPaperwork at 0, which unchecks ckxPaperwork and,
			// through its handler, disables lvPaperworks.
			if (iPaperwork > 0)
				ckxPaperwork.Checked = true;
			else
				ckxPaperwork.Checked = false;

			int iMachine = 0;
			for (int i = 0; i < lvMachines.Items.Count; i++)
			{
				ListViewItem item = lvMachines.Items[i];
				if (item.Checked)
					iMachine++;
				if (iMachine > 0)
					break;
			}
			if (iMachine > 0)
				ckxMachine.Checked = true;
			else
				ckxMachine.Checked = false;

			int iLabel = 0;
			for (int i = 0; i < lvLabels.Items.Count; i++)
			{
				ListViewItem item = lvLabels.Items[i];
				if (item.Checked)
					iLabel++;
				if (iLabel > 0)
					break;
			}
			if (iLabel > 0)
				ckxLabel.Checked = true;
			else
				ckxLabel.Checked = false;

			int iCutList = 0;
			for (int i = 0; i < lvCutList.Items.Count; i++)
			{
				ListViewItem item = lvCutList.Items[i];
				if (item.Checked)
					iCutList++;
				if (iCutList > 0)
					break;
			}
			if (iCutList > 0)
				ckxCutlist.Checked = true;
			else
				ckxCutlist.Checked = false;

			#endregion
		}
		#endregion
		#region mainly call this
        /// <summary>
        /// True while CheckAuto runs. The ItemCheck handlers then ignore the nested ItemCheck
        /// events raised by Checked assignments made during propagation. So a change spreads one
        /// level only and never recurses.
        /// </summary>
        private bool mSkipCheck = false;

		/// <summary>
		/// Index is a list-view row index, so data rows start at 1 because row 0 is "Select All".
		/// With no link groups, neither the row nor any other item is changed here.
		/// </summary>
		private void CheckAuto(bool Checked,int Index,ScheduleLinkType oScheduleLinkType)
		{
            // Set before any Checked assignment so the ItemCheck handlers ignore the nested events
            // raised below; it is cleared at the end even when no link groups exist.
            mSkipCheck = true;
			// Stays the empty-Guid string when Index matches no row; CheckAllListView still runs
			// with that ID.
			string ItemID = Guid.Empty.ToString();
			if (mLinkToReportListGroupList != null)
			{
				if (mLinkToReportListGroupList.Count > 0)
				{
					// Exactly one of these four branches matches, because the link type names one
					// list.
					if (oScheduleLinkType == ScheduleLinkType.COMPONENT_MACHINEREPORT)
					{
						for (int i = 1; i < lvMachines.Items.Count; i++)
						{
							ListViewItem item = lvMachines.Items[i];

							TormeVex.Scheduling.Machine oMachine = (TormeVex.Scheduling.Machine)item.Tag;
							// Index is compared with the row counter, so it matches the
							// ItemCheckEventArgs.Index that the handler passed in.
							if (Index == i)
							{
								ItemID = oMachine.MachineID.ToString();
								// ItemCheck is raised before the state changes, so the row is set
								// here so that the scans in CheckAllListView already see its new
								// state.
								item.Checked = Checked;
								break;
							}
						}
					}
					if (oScheduleLinkType == ScheduleLinkType.COMPONENT_PAPERWORKREPORT)
					{
						for (int i = 1; i < lvPaperworks.Items.Count; i++)
						{
							ListViewItem item = lvPaperworks.Items[i];

							ActiveReport oActiveReport = (ActiveReport)item.Tag;
							if (Index == i)
							{
								ItemID = oActiveReport.ID;
								item.Checked = Checked;
								break;
							}
						}
					}
					if (oScheduleLinkType == ScheduleLinkType.COMPONENT_LABELREPORT)
					{
						for (int i = 1; i < lvLabels.Items.Count; i++)
						{
							ListViewItem item = lvLabels.Items[i];

							ActiveReport oActiveReport = (ActiveReport)item.Tag;
							if (Index == i)
							{
								ItemID = oActiveReport.ID;
								item.Checked = Checked;
								break;
							}
						}
					}
					if (oScheduleLinkType == ScheduleLinkType.COMPONENT_CUTLISTREPORT)
					{
						for (int i = 1; i < lvCutList.Items.Count; i++)
						{
							ListViewItem item = lvCutList.Items[i];

							ActiveReport oActiveReport = (ActiveReport)item.Tag;
							if (Index == i)
							{
								ItemID = oActiveReport.ID;
								item.Checked = Checked;
								break;
							}
						}
					}
					// Runs once for the matched row, and also when no row matched.
					CheckAllListView(ItemID, oScheduleLinkType, Checked);
				}
			}
			// Cleared only after CheckAllListView has finished, so every Checked change it made
			// was ignored by the ItemCheck handlers.
			mSkipCheck = false;
		}
		#endregion
		#endregion

		private void ckxCutlist_CheckedChanged(object sender, System.EventArgs e)
		{
			// Unchecking disables the list but leaves its rows checked, and GetCheckedCutList then
			// returns an empty list.
			lvCutList.Enabled = ckxCutlist.Checked;
			
		}

		#region "CheckedListView"
		private void lvPaperworks_ItemCheck(object sender, System.Windows.Forms.ItemCheckEventArgs e)
		{
			// Row 0 is "Select All": it checks or clears every row below it.
			if (e.Index == 0)
			{
				// Set before MarkAllItems so each per-row CheckAuto skips own-list linking, since
				// every row in this list is being set anyway.
				m_SkipAction = true;
				if (e.NewValue == CheckState.Checked)
					MarkAllItems(lvPaperworks,true);
				else
					MarkAllItems(lvPaperworks,false);

				// Cleared afterwards. The ListView applies the Select All row's own new state
				// after this handler returns.
				m_SkipAction = false;
			}
			else
			{
                // Changes made by CheckAuto itself are not propagated again.
                if (!mSkipCheck)
                {
                    // e.NewValue is the state the row is about to take; at this point the row's
                    // Checked property still holds the old value.
                    if (e.NewValue == CheckState.Checked)
                        CheckAuto(true, e.Index, ScheduleLinkType.COMPONENT_PAPERWORKREPORT);
                    else
                        CheckAuto(false, e.Index, ScheduleLinkType.COMPONENT_PAPERWORKREPORT);
                }
			}
		}

		private void lvMachines_ItemCheck(object sender, System.Windows.Forms.ItemCheckEventArgs e)
		{
			// Same structure as lvPaperworks_ItemCheck, using the machine list and
			// COMPONENT_MACHINEREPORT.
			if (e.Index == 0)
			{
				m_SkipAction = true;
				if (e.NewValue == CheckState.Checked)
					MarkAllItems(lvMachines,true);
				else
					MarkAllItems(lvMachines,false);
			
				m_SkipAction = false;
			}
			else
			{
                if (!mSkipCheck)
                {
                    if (e.NewValue == CheckState.Checked)
                        CheckAuto(true, e.Index, ScheduleLinkType.COMPONENT_MACHINEREPORT);
                    else
                        CheckAuto(false, e.Index, ScheduleLinkType.COMPONENT_MACHINEREPORT);
                }
			}
		}

		private void lvLabels_ItemCheck(object sender, System.Windows.Forms.ItemCheckEventArgs e)
		{
			// Same structure as lvPaperworks_ItemCheck, using the label list and
			// COMPONENT_LABELREPORT.
			if (e.Index == 0)
			{
				m_SkipAction = true;
				if (e.NewValue == CheckState.Checked)
					MarkAllItems(lvLabels,true);
				else
					MarkAllItems(lvLabels,false);
				
				m_SkipAction = false;
			}
			else
			{
                if (!mSkipCheck)
                {
                    if (e.NewValue == CheckState.Checked)
                        CheckAuto(true, e.Index, ScheduleLinkType.COMPONENT_LABELREPORT);
                    else
                        CheckAuto(false, e.Index, ScheduleLinkType.COMPONENT_LABELREPORT);
                }
			}
		}
		#endregion

		private void miEditQuantity_Click(object sender, System.EventArgs e)
		{
			// Does nothing when no row is selected, for example when the menu is opened over empty
			// space.
			if (lvPaperworks.SelectedItems.Count > 0)
			{
				// MultiSelect is off, so only the first selection matters; row 0 carries no
				// report.
				if (lvPaperworks.SelectedIndices[0] != 0) //exclude the SELECT_ALL item
				{
                    ListViewItem item =  lvPaperworks.SelectedItems[0];
                    ActiveReport actreport = (ActiveReport) item.Tag;

					// The editor is seeded with the current quantity, and its SelectedItems value
					// becomes the new quantity after OK.
					FormSetSelectedItems f = new FormSetSelectedItems();
                    f.Initialize(actreport.QuantityToPrint);
                    f.FormText = "Change Print Quantity";
                    f.Label = "Quantity To Print";

                    // Shown modally with this form as owner; Cancel leaves both the report and the
                    // Qty cell unchanged.
                    DialogResult result = f.ShowDialog(this);
					if (result == DialogResult.OK)
					{
                        // Updates the report and its Qty cell together, so the list shows the
                        // quantity that will be released.
                        actreport.QuantityToPrint = f.SelectedItems;
                        item.SubItems[2].Text = f.SelectedItems.ToString();
					}
					// Disposed explicitly, because a form shown with ShowDialog is not disposed
					// when it closes.
					f.Dispose();
				}
			}
		}

		/// <summary>
		/// Same flow as miEditQuantity_Click, applied to the label list and the label report stored
		/// in the row's Tag.
		/// </summary>
		private void miQuantityToPrintLabel_Click(object sender, System.EventArgs e)
		{
			if (lvLabels.SelectedItems.Count > 0)
			{
				if (lvLabels.SelectedIndices[0] != 0) //exclude the SELECT_ALL item
				{
                    ListViewItem item = lvLabels.SelectedItems[0];
                    ActiveReport actreport = (ActiveReport)item.Tag;

                    FormSetSelectedItems f = new FormSetSelectedItems();
                    f.Initialize(actreport.QuantityToPrint);
                    f.FormText = "Change Print Quantity";
                    f.Label = "Quantity To Print";

					DialogResult result = f.ShowDialog(this);
					if (result == DialogResult.OK)
					{
                        actreport.QuantityToPrint = f.SelectedItems;
                        item.SubItems[2].Text = f.SelectedItems.ToString();
					}
					f.Dispose();

				}
			}
		}

		private void lvCutList_ItemCheck(object sender, System.Windows.Forms.ItemCheckEventArgs e)
		{
			// Same structure as lvPaperworks_ItemCheck, using the cut-list list and
			// COMPONENT_CUTLISTREPORT.
			if (e.Index == 0)
			{
				m_SkipAction = true;
				if (e.NewValue == CheckState.Checked)
					MarkAllItems(lvCutList,true);
				else
					MarkAllItems(lvCutList,false);
			
				m_SkipAction = false;
			}
			else
			{
                if (!mSkipCheck)
                {
                    if (e.NewValue == CheckState.Checked)
                        CheckAuto(true, e.Index, ScheduleLinkType.COMPONENT_CUTLISTREPORT);
                    else
                        CheckAuto(false, e.Index, ScheduleLinkType.COMPONENT_CUTLISTREPORT);
                }
			}
		}

		/// <summary>
		/// Same flow as miEditQuantity_Click, applied to the cut-list list; the Qty value sits in
		/// SubItems[2] as in the other report lists.
		/// </summary>
		private void miEditCutListQuantity_Click(object sender, System.EventArgs e)
		{
			if (lvCutList.SelectedItems.Count > 0)
			{
				if (lvCutList.SelectedIndices[0] != 0) //exclude the SELECT_ALL item
				{
                    ListViewItem item = lvCutList.SelectedItems[0];
                    ActiveReport actreport = (ActiveReport)item.Tag;

					FormSetSelectedItems f = new FormSetSelectedItems();
                    f.Initialize(actreport.QuantityToPrint);
                    f.FormText = "Change Print Quantity";
                    f.Label = "Quantity To Print";

					DialogResult result = f.ShowDialog(this);
					if (result == DialogResult.OK)
					{
                        actreport.QuantityToPrint = f.SelectedItems;
                        item.SubItems[2].Text = f.SelectedItems.ToString();
					}
					f.Dispose();
				}
			}
		}



	}
}
