using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using TormeVex;
using TormeVex.Scheduling;


using ZALDETIA.View;


namespace ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised
{
	/// <summary>
	/// Dialog for releasing a batch to WIP.
	/// </summary>
	public class FormRelease: Form
	{
		private HelpProvider hpHelpProvider;
		private const string HELP_FILE_NAME = "CalnoVio.chm";
		private const string HELP_FILE_TOPIC = "CalnoVio/Schedules_Module/Release_to_WIP_Form_Child_Schedule.htm";

		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.DateTimePicker dtpStartDate;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.Button btnCancel;
		private System.Windows.Forms.GroupBox gbxPaperwork;
		private System.Windows.Forms.GroupBox gbxMachine;
		private System.Windows.Forms.GroupBox gbxLabel;
		private System.Windows.Forms.CheckBox ckxReleaseAll;
		private System.Windows.Forms.ColumnHeader columnHeader1;
		private System.Windows.Forms.ColumnHeader columnHeader2;
		private System.Windows.Forms.ColumnHeader columnHeader3;
		private System.Windows.Forms.ColumnHeader columnHeader4;
		private System.Windows.Forms.ColumnHeader columnHeader5;
		private System.Windows.Forms.ColumnHeader columnHeader6;
		private System.Windows.Forms.ListView lvMachines;
		private System.Windows.Forms.ListView lvLabels;
		private System.Windows.Forms.ListView lvPaperworks;
		private System.Windows.Forms.ComboBox cbxShift;

		private NameIntList m_alIntShifts;
		private ArrayList m_alPaperworks;
		private ArrayList m_alLabels;
		private System.Collections.Generic.List<MachineSchedule> m_alMachines;
		private ArrayList m_alCutLists;
		private DateTime m_dtStartDate;
		private NameInt m_oIntShift;

		private ArrayList m_alSelectedPaperworks;
		private ArrayList m_alSelectedLabels;
		private System.Collections.Generic.List<MachineSchedule> m_alSelectedMachines;
        private ArrayList m_alSelectedCutLists;

		private System.Windows.Forms.ListViewItem m_oSelectedAllPaperworks;
		private System.Windows.Forms.ListViewItem m_oSelectedAllLabels;
		private System.Windows.Forms.ListViewItem m_oSelectedAllMachines;
        private System.Windows.Forms.ListViewItem m_oSelectedAllCutLists;
		private System.Windows.Forms.ColumnHeader columnHeader8;
		private System.Windows.Forms.ColumnHeader columnHeader7;
		private System.Windows.Forms.Label label3;
		private System.Windows.Forms.Label lblBatch;
		private System.Windows.Forms.GroupBox gbxCutList;
		private System.Windows.Forms.ColumnHeader columnHeader9;
		private System.Windows.Forms.ColumnHeader columnHeader10;
		private System.Windows.Forms.ColumnHeader columnHeader11;
		private System.Windows.Forms.ListView lvCutList;
		private bool mSkipCheck;
		private bool m_SkipAction;
		private const string SELECT_ALL = "Select All";
        private SchedulerConfiguration _schedulerConfig;
        private System.Windows.Forms.ContextMenu contextMenu1;
        private System.Windows.Forms.MenuItem miEditQuantity;
        private System.Windows.Forms.ContextMenu contextMenu2;
        private System.Windows.Forms.MenuItem miQuantityToPrintLabel;
        private System.Windows.Forms.ContextMenu contextMenu3;
        private System.Windows.Forms.MenuItem miEditCutListQuantity;
		private System.Windows.Forms.Label label4;
		private System.Windows.Forms.TextBox txtNotes;
		private string m_sNotes = string.Empty;

		private System.Collections.Generic.List<LinkToReportListGroup> mLinkToReportListGroupList;

        private System.ComponentModel.IContainer components;

        public FormRelease()
		{
			InitializeComponent();

            hpHelpProvider = new HelpProvider();
            this.HelpButton = true;
            this.hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
            this.hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
            this.hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
            this.hpHelpProvider.SetShowHelp(this, true);
		}
		private System.Windows.Forms.Label label6;
        private System.Windows.Forms.Label label5;
		
        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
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

		#region Initialize, Properties, Private Methods 

		public void Initialize(ViewTypes viewType, NameIntList shifts, ArrayList paperworkReports, System.Collections.Generic.List<MachineSchedule> machines, ArrayList labelReports, ArrayList cutlistReports, string BatchName, System.Collections.Generic.List<LinkToReportListGroup> oLinkToReportListGroupList, SchedulerConfiguration oConfig)
		{
            _schedulerConfig = oConfig;
			mLinkToReportListGroupList = oLinkToReportListGroupList;
			lblBatch.Text = BatchName;
			m_alIntShifts = shifts;

			cbxShift.Items.Clear();
			for (int i = 0; i < m_alIntShifts.Count; i++)
			{
				NameInt oNameInt = (NameInt)m_alIntShifts[i];
				cbxShift.Items.Add(oNameInt.Name);
			}
			if (cbxShift.Items.Count > 0)
				cbxShift.SelectedIndex = 0;
			
			m_alPaperworks = paperworkReports;
			m_alMachines = machines;
			m_alLabels = labelReports;
			m_alCutLists = cutlistReports;
			PopulateListView();
            dtpStartDate.Value = System.DateTime.Today;
            dtpStartDate.Format = DateTimePickerFormat.Custom;
			label6.Text = "Assembly start dates will " + (_schedulerConfig.KeepExistingStartDatesOnBatch ? "not be modified." : "be updated to this date.");
		}

		public string Notes
		{
			get {
				return m_sNotes;
			}
		}

        public DateTime StartDate
		{
			get
			{
				return m_dtStartDate;
			}
		}

		public NameInt Shift
		{
			get
			{
				return m_oIntShift;
			}
		}

		public ArrayList SelectedPaperwork
		{
			get
			{
				return m_alSelectedPaperworks;
			}
		}

        public ArrayList SelectedCutList
        {
            get
            {
                return m_alSelectedCutLists;
            }
        }

        public System.Collections.Generic.List<MachineSchedule> SelectedMachines
		{
			get
			{
				return m_alSelectedMachines;
			}
		}

		public ArrayList SelectedLabels
		{
			get
			{
				return m_alSelectedLabels;
			}
		}

		public bool ReleasePaperwork
		{
			get
			{
				// may still has "Select All" as the first item
				bool bReleasePaperwork = false;
				for(int j=1; (j<lvPaperworks.Items.Count) && !bReleasePaperwork; j++)
					bReleasePaperwork = (lvPaperworks.Items[j].Checked);
				return bReleasePaperwork;
			}
		}

		public bool ReleaseMachines
		{
			get
			{
				// may still has "Select All" as the first item
				bool bReleaseMachines = false;
				for(int j=1; (j<lvMachines.Items.Count) && !bReleaseMachines; j++)
					bReleaseMachines = (lvMachines.Items[j].Checked);
				return bReleaseMachines;
			}
		}

		public bool ReleaseLabels
		{
			get
			{
				bool bReleaseLabels = false;
				for(int j=1; (j<lvLabels.Items.Count) && !bReleaseLabels; j++)
					bReleaseLabels = (lvLabels.Items[j].Checked);
				return bReleaseLabels;
			}
		}

        public bool ReleaseCutList
        {
            get
            {
                bool bReleaseCutList = false;
                for (int j = 1; (j < lvCutList.Items.Count) && !bReleaseCutList; j++)
                    bReleaseCutList = (lvCutList.Items[j].Checked);
                return bReleaseCutList;
            }
        }

		private void PopulateListView()
		{
			lvPaperworks.BeginUpdate();
			lvPaperworks.Items.Clear();
			if (m_alPaperworks.Count > 0)
			{
				m_oSelectedAllPaperworks = new ListViewItem(SELECT_ALL);
				lvPaperworks.Items.Add(m_oSelectedAllPaperworks);
			}
			
			for (int i=0; i<m_alPaperworks.Count; i++)
			{
				IActiveReport oActiveReport = (IActiveReport)m_alPaperworks[i];
				ListViewItem oItem = new ListViewItem();
				oItem.Tag = oActiveReport;
				oItem.Text = oActiveReport.Name;
				oItem.SubItems.Add(oActiveReport.PrinterName);
				oItem.SubItems.Add(oActiveReport.QuantityToPrint.ToString());
				oItem.Checked = oActiveReport.ReleaseDefault;
				lvPaperworks.Items.Add(oItem);
			}
			lvPaperworks.EndUpdate();

			lvCutList.BeginUpdate();
			lvCutList.Items.Clear();
			if (m_alCutLists.Count > 0)
			{
				m_oSelectedAllCutLists = new ListViewItem(SELECT_ALL);
				lvCutList.Items.Add(m_oSelectedAllCutLists);
			}
			
			for (int i=0; i<m_alCutLists.Count; i++)
			{
                SchedulerActiveReport oActiveReport = (SchedulerActiveReport)m_alCutLists[i];
				oActiveReport = (SchedulerActiveReport)m_alCutLists[i];
				ListViewItem oItem = new ListViewItem();
				oItem.Tag = oActiveReport;
				oItem.Text = oActiveReport.Name;
				oItem.SubItems.Add(oActiveReport.PrinterName);
				oItem.SubItems.Add(oActiveReport.QuantityToPrint.ToString());
				oItem.Checked = oActiveReport.ReleaseDefault;
				lvCutList.Items.Add(oItem);
			}
			lvCutList.EndUpdate();
            
            lvMachines.BeginUpdate();
			lvMachines.Items.Clear();
			if (m_alMachines.Count > 0)
			{
				m_oSelectedAllMachines = new ListViewItem(SELECT_ALL);
				lvMachines.Items.Add(m_oSelectedAllMachines);
			}
			
			for (int i=0; i<m_alMachines.Count; i++)
			{
				MachineSchedule oMachineSchedule = m_alMachines[i]; 
				ListViewItem oItem = new ListViewItem();
				oItem.Tag = oMachineSchedule;
				Machine oMachine = (Machine)oMachineSchedule;
				oItem.Text = oMachine.MachineName;
				oItem.SubItems.Add("");
				oItem.Checked = oMachine.ReleaseDefault;
				lvMachines.Items.Add(oItem);
			}
			lvMachines.EndUpdate();

			lvLabels.BeginUpdate();
			lvLabels.Items.Clear();
            
            if (m_alLabels.Count > 0)
			{
				m_oSelectedAllLabels = new ListViewItem(SELECT_ALL);
				lvLabels.Items.Add(m_oSelectedAllLabels);
			}
			
			for (int i=0; i<m_alLabels.Count; i++)
			{
				SchedulerActiveReport oActiveReport = (SchedulerActiveReport)m_alLabels[i];
				ListViewItem oItem = new ListViewItem();
				oItem.Tag = oActiveReport;
				oItem.Text = oActiveReport.Name;
				oItem.SubItems.Add(oActiveReport.PrinterName);
				oItem.SubItems.Add(oActiveReport.QuantityToPrint.ToString());
				oItem.Checked = oActiveReport.ReleaseDefault;
				lvLabels.Items.Add(oItem);
			}
			lvLabels.EndUpdate();
		}

		private bool ValidateInput()
		{
			bool bCanSave = true;

            if (dtpStartDate.Format == DateTimePickerFormat.Custom || dtpStartDate.Value == dtpStartDate.MinDate)
			{
				bCanSave = false;
				ZALDETIABox.Show("Please select a valid start date to continue.","Warning");
				return bCanSave;
			}

			if (cbxShift.Items.Count > 0 && cbxShift.SelectedIndex < 0)
			{
				bCanSave = false;
				ZALDETIABox.Show("Please select a valid shift number to continue.","Warning");
				return bCanSave;
			}

			return bCanSave;
		}

		private ArrayList GetCheckedPaperwork()
		{
			return GetCheckedItems(lvPaperworks);
		}
        private ArrayList GetCheckedCutList()
        {
            return GetCheckedItems(lvCutList);
        }

		private System.Collections.Generic.List<MachineSchedule> GetCheckedMachines()
		{
			ListViewItem oItem;
            System.Collections.Generic.List<MachineSchedule> alSelectedItems = new System.Collections.Generic.List<MachineSchedule>();
			for (int i = 1; i < lvMachines.Items.Count; i++)
			{
				oItem = (ListViewItem)lvMachines.Items[i];
				if (oItem.Checked)
					alSelectedItems.Add((MachineSchedule)oItem.Tag);
			}
			return alSelectedItems;
		}

		private ArrayList GetCheckedLabels()
		{
			return GetCheckedItems(lvLabels);
		}

		private static ArrayList GetCheckedItems(ListView lv)
		{
			ListViewItem oItem;
			ArrayList alSelectedItems = new ArrayList();
			for (int i = 1; i < lv.Items.Count; i++)
			{
				oItem = (ListViewItem)lv.Items[i];
				if (oItem.Checked)
					alSelectedItems.Add(oItem.Tag);
			}
			return alSelectedItems;
		}

		private static void MarkAllItems(ListView lv, bool isChecked)
		{
			for (int i = 1; i < lv.Items.Count; i++)
				lv.Items[i].Checked = isChecked;
		}

		#endregion

		#region Designer generated code

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            this.label1 = new System.Windows.Forms.Label();
            this.dtpStartDate = new System.Windows.Forms.DateTimePicker();
            this.label2 = new System.Windows.Forms.Label();
            this.cbxShift = new System.Windows.Forms.ComboBox();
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
            this.lvCutList = new System.Windows.Forms.ListView();
            this.columnHeader9 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader10 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader11 = new System.Windows.Forms.ColumnHeader();
            this.contextMenu3 = new System.Windows.Forms.ContextMenu();
            this.miEditCutListQuantity = new System.Windows.Forms.MenuItem();
            this.label4 = new System.Windows.Forms.Label();
            this.txtNotes = new System.Windows.Forms.TextBox();
            this.label6 = new System.Windows.Forms.Label();
            this.label5 = new System.Windows.Forms.Label();
            this.gbxPaperwork.SuspendLayout();
            this.gbxMachine.SuspendLayout();
            this.gbxLabel.SuspendLayout();
            this.gbxCutList.SuspendLayout();
            this.SuspendLayout();
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(21, 35);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(56, 13);
            this.label1.TabIndex = 0;
            this.label1.Text = "Start date:";
            // 
            // dtpStartDate
            // 
            this.dtpStartDate.CustomFormat = " ";
            this.dtpStartDate.Location = new System.Drawing.Point(103, 32);
            this.dtpStartDate.MaxDate = new System.DateTime(2079, 6, 6, 0, 0, 0, 0);
            this.dtpStartDate.MinDate = new System.DateTime(1900, 1, 1, 0, 0, 0, 0);
            this.dtpStartDate.Name = "dtpStartDate";
            this.dtpStartDate.Size = new System.Drawing.Size(192, 20);
            this.dtpStartDate.TabIndex = 1;
            this.dtpStartDate.DropDown += new System.EventHandler(this.dtpStartDate_DropDown);
            // 
            // label2
            // 
            this.label2.Location = new System.Drawing.Point(21, 125);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(64, 16);
            this.label2.TabIndex = 2;
            this.label2.Text = "Shift #:";
            // 
            // cbxShift
            // 
            this.cbxShift.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxShift.Location = new System.Drawing.Point(103, 120);
            this.cbxShift.Name = "cbxShift";
            this.cbxShift.Size = new System.Drawing.Size(192, 21);
            this.cbxShift.TabIndex = 3;
            // 
            // btnOK
            // 
            this.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnOK.Location = new System.Drawing.Point(716, 460);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(96, 23);
            this.btnOK.TabIndex = 8;
            this.btnOK.Text = "OK";
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnCancel.Location = new System.Drawing.Point(820, 460);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(96, 23);
            this.btnCancel.TabIndex = 9;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // ckxReleaseAll
            // 
            this.ckxReleaseAll.Location = new System.Drawing.Point(24, 154);
            this.ckxReleaseAll.Name = "ckxReleaseAll";
            this.ckxReleaseAll.Size = new System.Drawing.Size(192, 16);
            this.ckxReleaseAll.TabIndex = 5;
            this.ckxReleaseAll.Text = "Release all";
            this.ckxReleaseAll.CheckedChanged += new System.EventHandler(this.ckxReleaseAll_CheckedChanged);
            // 
            // gbxPaperwork
            // 
            this.gbxPaperwork.Controls.Add(this.lvPaperworks);
            this.gbxPaperwork.Location = new System.Drawing.Point(16, 176);
            this.gbxPaperwork.Name = "gbxPaperwork";
            this.gbxPaperwork.Size = new System.Drawing.Size(444, 136);
            this.gbxPaperwork.TabIndex = 13;
            this.gbxPaperwork.TabStop = false;
            this.gbxPaperwork.Text = "Paperwork release";
            // 
            // lvPaperworks
            // 
            this.lvPaperworks.CheckBoxes = true;
            this.lvPaperworks.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader1,
            this.columnHeader2,
            this.columnHeader8});
            this.lvPaperworks.ContextMenu = this.contextMenu1;
            this.lvPaperworks.FullRowSelect = true;
            this.lvPaperworks.HideSelection = false;
            this.lvPaperworks.Location = new System.Drawing.Point(8, 20);
            this.lvPaperworks.MultiSelect = false;
            this.lvPaperworks.Name = "lvPaperworks";
            this.lvPaperworks.Size = new System.Drawing.Size(432, 112);
            this.lvPaperworks.TabIndex = 16;
            this.lvPaperworks.UseCompatibleStateImageBehavior = false;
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
            this.gbxMachine.Controls.Add(this.lvMachines);
            this.gbxMachine.Location = new System.Drawing.Point(468, 176);
            this.gbxMachine.Name = "gbxMachine";
            this.gbxMachine.Size = new System.Drawing.Size(448, 136);
            this.gbxMachine.TabIndex = 14;
            this.gbxMachine.TabStop = false;
            this.gbxMachine.Text = "Machine release";
            // 
            // lvMachines
            // 
            this.lvMachines.CheckBoxes = true;
            this.lvMachines.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader3,
            this.columnHeader4});
            this.lvMachines.FullRowSelect = true;
            this.lvMachines.HideSelection = false;
            this.lvMachines.Location = new System.Drawing.Point(8, 20);
            this.lvMachines.MultiSelect = false;
            this.lvMachines.Name = "lvMachines";
            this.lvMachines.Size = new System.Drawing.Size(432, 112);
            this.lvMachines.TabIndex = 17;
            this.lvMachines.UseCompatibleStateImageBehavior = false;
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
            this.gbxLabel.Controls.Add(this.lvLabels);
            this.gbxLabel.Location = new System.Drawing.Point(16, 316);
            this.gbxLabel.Name = "gbxLabel";
            this.gbxLabel.Size = new System.Drawing.Size(448, 135);
            this.gbxLabel.TabIndex = 15;
            this.gbxLabel.TabStop = false;
            this.gbxLabel.Text = "Label release";
            // 
            // lvLabels
            // 
            this.lvLabels.CheckBoxes = true;
            this.lvLabels.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader5,
            this.columnHeader6,
            this.columnHeader7});
            this.lvLabels.ContextMenu = this.contextMenu2;
            this.lvLabels.FullRowSelect = true;
            this.lvLabels.HideSelection = false;
            this.lvLabels.Location = new System.Drawing.Point(8, 20);
            this.lvLabels.MultiSelect = false;
            this.lvLabels.Name = "lvLabels";
            this.lvLabels.Size = new System.Drawing.Size(432, 112);
            this.lvLabels.TabIndex = 18;
            this.lvLabels.UseCompatibleStateImageBehavior = false;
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
            this.label3.Location = new System.Drawing.Point(21, 10);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(64, 16);
            this.label3.TabIndex = 16;
            this.label3.Text = "Batch #:";
            // 
            // lblBatch
            // 
            this.lblBatch.AutoSize = true;
            this.lblBatch.Location = new System.Drawing.Point(100, 10);
            this.lblBatch.Name = "lblBatch";
            this.lblBatch.Size = new System.Drawing.Size(45, 13);
            this.lblBatch.TabIndex = 17;
            this.lblBatch.Text = "lblBatch";
            this.lblBatch.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // gbxCutList
            // 
            this.gbxCutList.Controls.Add(this.lvCutList);
            this.gbxCutList.Location = new System.Drawing.Point(468, 316);
            this.gbxCutList.Name = "gbxCutList";
            this.gbxCutList.Size = new System.Drawing.Size(448, 135);
            this.gbxCutList.TabIndex = 18;
            this.gbxCutList.TabStop = false;
            this.gbxCutList.Text = "CutList release";
            // 
            // lvCutList
            // 
            this.lvCutList.CheckBoxes = true;
            this.lvCutList.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader9,
            this.columnHeader10,
            this.columnHeader11});
            this.lvCutList.ContextMenu = this.contextMenu3;
            this.lvCutList.FullRowSelect = true;
            this.lvCutList.HideSelection = false;
            this.lvCutList.Location = new System.Drawing.Point(8, 20);
            this.lvCutList.MultiSelect = false;
            this.lvCutList.Name = "lvCutList";
            this.lvCutList.Size = new System.Drawing.Size(432, 112);
            this.lvCutList.TabIndex = 16;
            this.lvCutList.UseCompatibleStateImageBehavior = false;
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
            this.label4.Location = new System.Drawing.Point(473, 10);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(64, 16);
            this.label4.TabIndex = 19;
            this.label4.Text = "Notes:";
            // 
            // txtNotes
            // 
            this.txtNotes.Location = new System.Drawing.Point(476, 31);
            this.txtNotes.MaxLength = 400;
            this.txtNotes.Multiline = true;
            this.txtNotes.Name = "txtNotes";
            this.txtNotes.Size = new System.Drawing.Size(432, 112);
            this.txtNotes.TabIndex = 4;
            // 
            // label6
            // 
            this.label6.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label6.Location = new System.Drawing.Point(100, 72);
            this.label6.Name = "label6";
            this.label6.Size = new System.Drawing.Size(276, 22);
            this.label6.TabIndex = 20;
            this.label6.Text = "Assembly start dates will be updated to this date.";
            // 
            // label5
            // 
            this.label5.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label5.Location = new System.Drawing.Point(100, 55);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(276, 22);
            this.label5.TabIndex = 21;
            this.label5.Text = "Choose the batch start date.";
            // 
            // FormRelease
            // 
            this.AcceptButton = this.btnOK;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(922, 490);
            this.Controls.Add(this.label6);
            this.Controls.Add(this.label5);
            this.Controls.Add(this.txtNotes);
            this.Controls.Add(this.label4);
            this.Controls.Add(this.gbxCutList);
            this.Controls.Add(this.lblBatch);
            this.Controls.Add(this.label3);
            this.Controls.Add(this.gbxPaperwork);
            this.Controls.Add(this.ckxReleaseAll);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.cbxShift);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.dtpStartDate);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.gbxMachine);
            this.Controls.Add(this.gbxLabel);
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
            this.PerformLayout();

		}

		#endregion

		#region Event Handlers

		private void btnOK_Click(object sender, System.EventArgs e)
		{
			if (ValidateInput())
			{
                m_dtStartDate = dtpStartDate.Value;
                if (m_alIntShifts.Count > 0)
					m_oIntShift = (NameInt)m_alIntShifts[cbxShift.SelectedIndex];
                m_alSelectedPaperworks = GetCheckedPaperwork();
                m_alSelectedMachines = GetCheckedMachines();
                m_alSelectedLabels = GetCheckedLabels();
                m_alSelectedCutLists = GetCheckedCutList();
				m_sNotes = txtNotes.Text;
                DialogResult = DialogResult.OK;
			}
		}

		private void btnCancel_Click(object sender, System.EventArgs e)
		{
            DialogResult = DialogResult.Cancel;
		}

		private void ckxReleaseAll_CheckedChanged(object sender, System.EventArgs e)
		{
			bool ischecked = ckxReleaseAll.Checked;
			for (int i = 0; i < lvPaperworks.Items.Count; i++)
				lvPaperworks.Items[i].Checked = ischecked;
			for (int i = 0; i < lvMachines.Items.Count; i++)
				lvMachines.Items[i].Checked = ischecked;
            for (int i = 0; i < lvLabels.Items.Count; i++)
				lvLabels.Items[i].Checked = ischecked;
            for (int i = 0; i < lvCutList.Items.Count; i++)
                lvCutList.Items[i].Checked = ischecked;
		}

		private bool CheckOnLinkToReportListGroupList(ScheduleLinkType oScheduleLinkType, int FromItemID, int ToItemID)
		{
			bool Exist = false;
			if (this.mLinkToReportListGroupList != null)
			{
				if (this.mLinkToReportListGroupList.Count > 0)
				{
					foreach (LinkToReportListGroup oLinkToReportListGroup in this.mLinkToReportListGroupList)
					{
						if (oLinkToReportListGroup.ScheduleLinkType == oScheduleLinkType)
						{
							foreach (LinkToReport oLinkToReport in oLinkToReportListGroup.LinkToReportList)
							{
								if (oLinkToReport.FromItemID == FromItemID && oLinkToReport.ToItemID == ToItemID)
								{
									Exist = true;
									break;
								}
							}
						}
						if (Exist)
							break;
					}
				}
			}
			return Exist;
		}

		private void CheckAllListView(int ItemID, ScheduleLinkType oScheduleLinkType, bool Checked)
		{
			if (oScheduleLinkType == ScheduleLinkType.Paperwork && !m_SkipAction)
			{
				for (int i = 1; i < lvPaperworks.Items.Count; i++)
				{
					System.Windows.Forms.ListViewItem oListViewItem = lvPaperworks.Items[i];
					IActiveReport oActiveReport = (IActiveReport)oListViewItem.Tag;
					if (ItemID != Convert.ToInt32(oActiveReport.ID))
					{
						if (CheckOnLinkToReportListGroupList(ScheduleLinkType.Paperwork, ItemID, Convert.ToInt32(oActiveReport.ID)))
							oListViewItem.Checked = Checked;
					}
				}
			}

			if (oScheduleLinkType == ScheduleLinkType.Machine && !m_SkipAction)
			{
				for (int i = 1; i < lvMachines.Items.Count; i++)
				{
					System.Windows.Forms.ListViewItem oListViewItem = lvMachines.Items[i];
					MachineSchedule oMachineSchedule = (MachineSchedule)oListViewItem.Tag;
					if (ItemID != oMachineSchedule.MachineID)
					{
						if (CheckOnLinkToReportListGroupList(ScheduleLinkType.Machine, ItemID, oMachineSchedule.MachineID))
							oListViewItem.Checked = Checked;
					}
				}
			}

			if (oScheduleLinkType == ScheduleLinkType.Label && !m_SkipAction)
			{
				for (int i = 1; i < lvLabels.Items.Count; i++)
				{
					System.Windows.Forms.ListViewItem oListViewItem = lvLabels.Items[i];
					IActiveReport oActiveReport = (IActiveReport)oListViewItem.Tag;
					if (ItemID != Convert.ToInt32(oActiveReport.ID))
					{
						if (CheckOnLinkToReportListGroupList(ScheduleLinkType.Label, ItemID, Convert.ToInt32(oActiveReport.ID)))
							oListViewItem.Checked = Checked;
					}
				}
			}
			
			if (oScheduleLinkType == ScheduleLinkType.CutList && !m_SkipAction)
			{
				for (int i = 1; i < lvCutList.Items.Count; i++)
				{
					System.Windows.Forms.ListViewItem oListViewItem = lvCutList.Items[i];
					IActiveReport oActiveReport = (IActiveReport)oListViewItem.Tag;
					if (ItemID != Convert.ToInt32(oActiveReport.ID))
					{
						if (CheckOnLinkToReportListGroupList(ScheduleLinkType.CutList, ItemID, Convert.ToInt32(oActiveReport.ID)))
							oListViewItem.Checked = Checked;
					}
				}
			}

			if (oScheduleLinkType == ScheduleLinkType.Machine || oScheduleLinkType == ScheduleLinkType.Label || oScheduleLinkType == ScheduleLinkType.CutList)
			{
				for (int i = 1; i < lvPaperworks.Items.Count; i++)
				{
					System.Windows.Forms.ListViewItem oListViewItem = lvPaperworks.Items[i];
					IActiveReport oActiveReport = (IActiveReport)oListViewItem.Tag;
					if (CheckOnLinkToReportListGroupList(ScheduleLinkType.Paperwork, Convert.ToInt32(oActiveReport.ID), ItemID))
					{
						oListViewItem.Checked = Checked;
					}
				}
			}

			if (oScheduleLinkType == ScheduleLinkType.Paperwork || oScheduleLinkType == ScheduleLinkType.Label || oScheduleLinkType == ScheduleLinkType.CutList)
			{
				for (int i = 1; i < lvMachines.Items.Count; i++)
				{
					System.Windows.Forms.ListViewItem oListViewItem = lvMachines.Items[i];
					MachineSchedule oMachineSchedule = (MachineSchedule)oListViewItem.Tag;
					if (CheckOnLinkToReportListGroupList(ScheduleLinkType.Machine, oMachineSchedule.MachineID, ItemID))
					{
						oListViewItem.Checked = Checked;
					}
				}
			}

            if (oScheduleLinkType == ScheduleLinkType.Machine || oScheduleLinkType == ScheduleLinkType.Paperwork || oScheduleLinkType == ScheduleLinkType.CutList)
            {
                for (int i = 1; i < lvLabels.Items.Count; i++)
                {
                    System.Windows.Forms.ListViewItem oListViewItem = lvLabels.Items[i];
                    IActiveReport oActiveReport = (IActiveReport)oListViewItem.Tag;
                    if (CheckOnLinkToReportListGroupList(ScheduleLinkType.Label, Convert.ToInt32(oActiveReport.ID), ItemID))
                    {
                        oListViewItem.Checked = Checked;
                    }
                }
            }

            if (oScheduleLinkType == ScheduleLinkType.Machine || oScheduleLinkType == ScheduleLinkType.Label || oScheduleLinkType == ScheduleLinkType.Paperwork)
            {
                for (int i = 1; i < lvCutList.Items.Count; i++)
                {
                    System.Windows.Forms.ListViewItem oListViewItem = lvCutList.Items[i];
                    IActiveReport oActiveReport = (IActiveReport)oListViewItem.Tag;
                    if (CheckOnLinkToReportListGroupList(ScheduleLinkType.CutList, Convert.ToInt32(oActiveReport.ID), ItemID))
                    {
                        oListViewItem.Checked = Checked;
                    }
                }
            }
		}

        void CheckAuto(bool Checked, int Index, ScheduleLinkType oScheduleLinkType)
        {
            mSkipCheck = true;
            int ItemID = 0;

            if (this.mLinkToReportListGroupList != null)
            {
                if (this.mLinkToReportListGroupList.Count > 0)
                {
                    if (oScheduleLinkType == ScheduleLinkType.Machine)
                    {
                        for (int i = 1; i < lvMachines.Items.Count; i++)
                        {
                            ListViewItem oListViewItem = lvMachines.Items[i];
                            MachineSchedule oMachineSchedule = (MachineSchedule)oListViewItem.Tag;
                            if (Index == i)
                            {
                                ItemID = oMachineSchedule.MachineID;
                                oListViewItem.Checked = Checked;
                                break;
                            }
                        }
                    }

                    if (oScheduleLinkType == ScheduleLinkType.Paperwork)
                    {
                        for (int i = 1; i < lvPaperworks.Items.Count; i++)
                        {
                            ListViewItem oListViewItem = lvPaperworks.Items[i];
                            IActiveReport oActiveReport = (IActiveReport)oListViewItem.Tag;
                            if (Index == i)
                            {
                                ItemID = Convert.ToInt32(oActiveReport.ID);
                                oListViewItem.Checked = Checked;
                                break;
                            }
                        }
                    }

                    if (oScheduleLinkType == ScheduleLinkType.Label)
                    {
                        for (int i = 1; i < lvLabels.Items.Count; i++)
                        {
                            ListViewItem oListViewItem = lvLabels.Items[i];
                            IActiveReport oActiveReport = (IActiveReport)oListViewItem.Tag;
                            if (Index == i)
                            {
                                ItemID = Convert.ToInt32(oActiveReport.ID);
                                oListViewItem.Checked = Checked;
                                break;
                            }
                        }
                    }

                    if (oScheduleLinkType == ScheduleLinkType.CutList)
                    {
                        for (int i = 1; i < lvCutList.Items.Count; i++)
                        {
                            ListViewItem oListViewItem = lvCutList.Items[i];
                            IActiveReport oActiveReport = (IActiveReport)oListViewItem.Tag;
                            if (Index == i)
                            {
                                ItemID = Convert.ToInt32(oActiveReport.ID);
                                oListViewItem.Checked = Checked;
                                break;
                            }
                        }
                    }

                    CheckAllListView(ItemID, oScheduleLinkType, Checked);
                }
            }

            mSkipCheck = false;
        }
		#endregion

		#region Paperwork List View Event Handlers

		private void lvPaperworks_ItemCheck(object sender, System.Windows.Forms.ItemCheckEventArgs e)
		{
			if (e.Index == 0)
			{
				m_SkipAction = true;
				if (e.NewValue == CheckState.Checked)
					MarkAllItems(lvPaperworks, true);
				else
					MarkAllItems(lvPaperworks, false);
				m_SkipAction = false;
				return;
			}
			
			if (!mSkipCheck)
			{
				if (e.NewValue == CheckState.Checked)
					CheckAuto(true, e.Index, ScheduleLinkType.Paperwork);
				else
					CheckAuto(false, e.Index, ScheduleLinkType.Paperwork);
			}
		}
		#endregion

		#region Machine List View Event Handlers

		private void lvMachines_ItemCheck(object sender, System.Windows.Forms.ItemCheckEventArgs e)
		{
			if (e.Index == 0)
			{
				m_SkipAction = true;
				if (e.NewValue == CheckState.Checked)
					MarkAllItems(lvMachines, true);
				else
					MarkAllItems(lvMachines, false);
				m_SkipAction = false;
				return;
			}
			
			if (!mSkipCheck)
			{
				if (e.NewValue == CheckState.Checked)
					CheckAuto(true, e.Index, ScheduleLinkType.Machine);
				else
					CheckAuto(false, e.Index, ScheduleLinkType.Machine);
			}
		}
		#endregion

		#region Label List View Event Handlers

		private void lvLabels_ItemCheck(object sender, System.Windows.Forms.ItemCheckEventArgs e)
		{
			if (e.Index == 0)
			{
				m_SkipAction = true;
				if (e.NewValue == CheckState.Checked)
					MarkAllItems(lvLabels, true);
				else
					MarkAllItems(lvLabels, false);
				m_SkipAction = false;
				return;
			}
			
			if (!mSkipCheck)
			{
				if (e.NewValue == CheckState.Checked)
					CheckAuto(true, e.Index, ScheduleLinkType.Label);
				else
					CheckAuto(false, e.Index, ScheduleLinkType.Label);
			}
		}
        
        private void miEditQuantity_Click(object sender, System.EventArgs e)
        {
            // do not edit the select item line.
            if (lvPaperworks.SelectedItems.Count <= 0 || lvPaperworks.SelectedIndices[0] == 0)
                return;

            ListViewItem oListViewItem = lvPaperworks.SelectedItems[0];
            IActiveReport oActiveReport = (IActiveReport)oListViewItem.Tag;
			
            FormSetSelectedItems oFormSetSelectedItems = new FormSetSelectedItems();
            oFormSetSelectedItems.Initialize(oActiveReport.QuantityToPrint);
            oFormSetSelectedItems.FormText = "Change Print Quantity";
            oFormSetSelectedItems.Label = "Quantity To Print";
            if (oFormSetSelectedItems.ShowDialog(this) == DialogResult.OK)
            {
                oActiveReport.QuantityToPrint = oFormSetSelectedItems.SelectedItems;
                oListViewItem.SubItems[2].Text = oFormSetSelectedItems.SelectedItems.ToString();
            }
            oFormSetSelectedItems.Dispose();
        }

        private void miQuantityToPrintLabel_Click(object sender, System.EventArgs e)
        {

            // do not edit the select item line.
            if (lvLabels.SelectedItems.Count <= 0 || lvLabels.SelectedIndices[0] == 0)
                return;

            ListViewItem oListViewItem = lvLabels.SelectedItems[0];
            IActiveReport oActiveReport = (IActiveReport)oListViewItem.Tag;

            FormSetSelectedItems oFormSetSelectedItems = new FormSetSelectedItems();
            oFormSetSelectedItems.Initialize(oActiveReport.QuantityToPrint);
            oFormSetSelectedItems.FormText = "Change Print Quantity";
            oFormSetSelectedItems.Label = "Quantity To Print";
            if (oFormSetSelectedItems.ShowDialog(this) == DialogResult.OK)
            {
                oActiveReport.QuantityToPrint = oFormSetSelectedItems.SelectedItems;
                oListViewItem.SubItems[2].Text = oFormSetSelectedItems.SelectedItems.ToString();
            }
            oFormSetSelectedItems.Dispose();
        }

		#endregion

		#region Cut List View Event Handlers
		private void lvCutList_ItemCheck(object sender, System.Windows.Forms.ItemCheckEventArgs e)
		{
			if (e.Index == 0)
			{
				m_SkipAction = true;
				if (e.NewValue == CheckState.Checked)
					MarkAllItems(lvCutList, true);
				else
					MarkAllItems(lvCutList, false);
				m_SkipAction = false;
				return;
			}

			if (!mSkipCheck)
			{
				if (e.NewValue == CheckState.Checked)
					CheckAuto(true, e.Index, ScheduleLinkType.CutList);
				else
					CheckAuto(false, e.Index, ScheduleLinkType.CutList);
			}
		}
        private void miEditCutListQuantity_Click(object sender, System.EventArgs e)
        {
            // do not edit the select item line.
            if (lvCutList.SelectedItems.Count <= 0 || lvCutList.SelectedIndices[0] == 0)
                return;

            ListViewItem oListViewItem = lvCutList.SelectedItems[0];
            IActiveReport oActiveReport = (IActiveReport)oListViewItem.Tag;

            FormSetSelectedItems oFormSetSelectedItems = new FormSetSelectedItems();
            oFormSetSelectedItems.Initialize(oActiveReport.QuantityToPrint);
            oFormSetSelectedItems.FormText = "Change Print Quantity";
            oFormSetSelectedItems.Label = "Quantity To Print";
            if (oFormSetSelectedItems.ShowDialog(this) == DialogResult.OK)
            {
                oActiveReport.QuantityToPrint = oFormSetSelectedItems.SelectedItems;
                oListViewItem.SubItems[2].Text = oFormSetSelectedItems.SelectedItems.ToString();
            }
            oFormSetSelectedItems.Dispose();
        }
		#endregion

        private void dtpStartDate_DropDown(object sender, EventArgs e)
        {
            if (dtpStartDate.Format == DateTimePickerFormat.Custom)
                dtpStartDate.Format = DateTimePickerFormat.Long; 
        }
    }
}
