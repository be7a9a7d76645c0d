/*
 * Provides the modal dialog that gathers the search criteria for shipping work orders and exposes
 * them as read-only properties, which the caller reads after an OK result. Initialize resets every
 * criterion to its default and fills the combo boxes. Each combo's SelectedIndexChanged handler
 * writes the chosen value into a matching field, and the client and ship zone handlers reload or
 * clear their list views from the data access layer. Pressing Search first copies the date pickers
 * and the list view selections into lists, then validates them, and closes with OK only when every
 * check passes.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using TormeVex.Scheduling;
using ZALDETIA.SchedulerNET;

namespace ZALDETIA.SchedulerNET.Shipping
{
	public class FormSearchShippingWO : System.Windows.Forms.Form
	{
		private const string HELP_FILE_NAME = "CalnoVio.chm";
		private const string HELP_FILE_TOPIC =
			"CalnoVio/Intro_to_CalnoVio/Introduction_to_CalnoVio.htm";
		private System.Windows.Forms.HelpProvider hpHelpProvider;

		private BaseDataAccess m_oDataAccess;
		private ShippingStatus m_eStatus;
		private ShipDateSearchTypes m_eShipDate;
		private BasicSearchTypes m_eClient;
		private BasicSearchTypes m_eShipZone;
		private ClientShipInfoList m_alClientShipInfo;
		private ClientShipInfoList m_alExceptionalClients;
		private ArrayList m_alShipZones;
		private ArrayList m_alExceptionalShipZones;
		private System.Windows.Forms.Label lblShipDate;
		private System.Windows.Forms.Label lblFrom;
		private System.Windows.Forms.ComboBox cbxShipDate;
		private System.Windows.Forms.Label lblStatus;
		private System.Windows.Forms.ComboBox cbxStatus;
		private System.Windows.Forms.ColumnHeader columnHeader1;
		private System.Windows.Forms.ColumnHeader columnHeader2;
		private System.Windows.Forms.Button btnSearch;
		private System.Windows.Forms.Button btnCancel;

        /// <summary>
		/// timepicker object: date from
		/// </summary>
		private System.Windows.Forms.DateTimePicker dtPickerFrom;

        /// <summary>
		/// timepicker object: date to
		/// </summary>
		private System.Windows.Forms.DateTimePicker dtPickerTo;

		/// <summary>
		/// Holds one date for Date, Before and After searches and two dates, from then to, for
		/// Range. GetUserInput rebuilds it on each Search click.
		/// </summary>
		private ArrayList m_alShipDate;

		private System.Windows.Forms.ComboBox cbxClients;
		private System.Windows.Forms.Label lblClients;
		private System.Windows.Forms.ListView lvClients;
		private System.Windows.Forms.ColumnHeader columnHeader5;
		private System.Windows.Forms.Label lblTo;
		private System.Windows.Forms.ListView lvShipZone;
		private System.Windows.Forms.ComboBox cbxShipZone;
		private System.Windows.Forms.Label lblShipZone;
		private System.Windows.Forms.Label lblShipZoneSelect;
        private System.ComponentModel.Container components = null;

		public FormSearchShippingWO()
		{
			InitializeComponent();

			hpHelpProvider = new HelpProvider();
			this.HelpButton = true;
			hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
			hpHelpProvider.SetHelpKeyword(this,HELP_FILE_TOPIC);
			hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
			hpHelpProvider.SetShowHelp(this, true);
		}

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
			base.Dispose( disposing );
		}

		/// <summary>
		/// Must be called before the form is shown. It creates the lists that GetUserInput clears
		/// and fills, and the defaults chosen here (status Received, date type Range) decide the
		/// first combo selections.
		/// </summary>
		public void Initialize(BaseDataAccess dataAccess)
		{
			m_oDataAccess = dataAccess;
			m_alShipDate = new ArrayList();
			m_alClientShipInfo = new ClientShipInfoList();
			m_alExceptionalClients = new ClientShipInfoList();
			m_alShipZones = new ArrayList();
			m_alExceptionalShipZones = new ArrayList();
			m_eStatus = ShippingStatus.Received;
			m_eShipDate = ShipDateSearchTypes.Range;
			m_eClient = BasicSearchTypes.None;
			m_eShipZone = BasicSearchTypes.None;

			InitializeControls();
		}

		public ShippingStatus Status
		{
			get {return m_eStatus;}
		}

		public ShipDateSearchTypes ShipDateSearchType
		{
			get {return m_eShipDate;}
		}

		public BasicSearchTypes ClientSearchType
		{
			get {return m_eClient;}
		}

		public BasicSearchTypes ShipZoneSearchType
		{
			get {return m_eShipZone;}
		}

		public ArrayList ShipDate
		{
			get {return m_alShipDate;}
		}

		public ClientShipInfoList ClientShipInfo
		{
			get {return m_alClientShipInfo;}
		}
		
		public ClientShipInfoList ExceptionalClients
		{
			get {return m_alExceptionalClients;}
		}

		public ArrayList ShipZones
		{
			get {return m_alShipZones;}
		}

		public ArrayList ExceptionalShipZones
		{
			get {return m_alExceptionalShipZones;}
		}

		private void InitializeControls()
		{
			// Each combo lists its enum's values in Enum.GetValues order, so the later casts from
			// index to enum hold only while those values run 0, 1, 2 in declaration order.
			foreach(ShippingStatus ss in Enum.GetValues(typeof(ShippingStatus)))
			{
				cbxStatus.Items.Add( ss.ToString() );
			}

			foreach(ShipDateSearchTypes e in Enum.GetValues(typeof(ShipDateSearchTypes)))
			{
				cbxShipDate.Items.Add( e.ToString() );
			}

			dtPickerFrom.Value = DateTime.Now;
			dtPickerTo.Value = DateTime.Now; 

			foreach(BasicSearchTypes e in Enum.GetValues(typeof(BasicSearchTypes)))
			{
				cbxClients.Items.Add( e.ToString() );
			}

			foreach(BasicSearchTypes e in Enum.GetValues(typeof(BasicSearchTypes)))
			{
				cbxShipZone.Items.Add( e.ToString() );
			}

			// Selecting by the field's numeric value keeps the visible choice and the stored
			// default in step, so a user who changes nothing searches with Received, Range and
			// None.
			cbxStatus.SelectedIndex = (int)m_eStatus;
			cbxShipDate.SelectedIndex = (int)m_eShipDate;
			cbxClients.SelectedIndex = (int)m_eClient;
			cbxShipZone.SelectedIndex = (int) m_eShipZone;

			if(m_eClient != BasicSearchTypes.None)
			{
				InitializeClientsListView();
			}			
		}

		private void InitializeClientsListView()
		{
			// Replaces the whole client list on each call. Every row keeps its ClientShipInfo in
			// Tag, so GetUserInput can recover it from a selection.
			m_alClientShipInfo = m_oDataAccess.GetDistinctClientShipInfo();

			lvClients.BeginUpdate();
			lvClients.Items.Clear();
			for(int i=0; i < m_alClientShipInfo.Count; i++)
			{
				ClientShipInfo csi = (ClientShipInfo) m_alClientShipInfo[i];
				ListViewItem lvi = new ListViewItem();
				lvi.Tag = csi;
				lvi.Text = csi.Name;				
				lvi.SubItems.Add(csi.ShipState);
				lvClients.Items.Add(lvi);
			}
			lvClients.EndUpdate();
		}

		private void InitializeShipZoneListView()
		{
			// Zones come back as plain objects and are shown by ToString, so GetUserInput later
			// reads a selection back as row text, not as the original object.
			m_alShipZones = m_oDataAccess.GetDistinctZones();

			lvShipZone.BeginUpdate();
			lvShipZone.Items.Clear();
			for(int i=0; i < m_alShipZones.Count; i++)
			{
				string szVendName = m_alShipZones[i].ToString();
				ListViewItem lvi = new ListViewItem(szVendName);				
				lvShipZone.Items.Add(lvi);
			}
			lvShipZone.EndUpdate();
		}

		private void GetUserInput()
		{
			// All three output lists are cleared first, so a Search click that fails validation
			// and is retried does not pile up entries from earlier clicks.
			m_alShipDate.Clear();
			m_alExceptionalClients.Clear();
			m_alExceptionalShipZones.Clear();
			for(int i=0; i<lvClients.SelectedItems.Count; i++)
			{
				ListViewItem lvi = lvClients.SelectedItems[i];
				ClientShipInfo csi = (ClientShipInfo) lvi.Tag;
				m_alExceptionalClients.Add(csi);
			}
			for(int i=0; i<lvShipZone.SelectedItems.Count; i++)
			{
				ListViewItem lvi = lvShipZone.SelectedItems[i];
				m_alExceptionalShipZones.Add(lvi.Text);
			}
			// For example, with Range from one day to the next, ShipDate ends up holding two
			// values. With Before it holds only the From picker's value, and the To picker is
			// ignored.
			switch(m_eShipDate)
			{
				case ShipDateSearchTypes.Range:
					m_alShipDate.Add(dtPickerFrom.Value);
					m_alShipDate.Add(dtPickerTo.Value);
					break;				
				case ShipDateSearchTypes.Date:
					m_alShipDate.Add(dtPickerFrom.Value);
					break;
				case ShipDateSearchTypes.Before:
					m_alShipDate.Add(dtPickerFrom.Value);
					break;
				case ShipDateSearchTypes.After:
					m_alShipDate.Add(dtPickerFrom.Value);
					break;
			}
		}

		/// <summary>
		/// Reads the lists that GetUserInput just built, so it must run after it. Only the first
		/// failing check shows a message box, and the dialog stays open.
		/// </summary>
		private bool ValidateUserInput()
		{
			bool valid = true;

			//if the range of date is invalid
			if(m_eShipDate == ShipDateSearchTypes.Range && dtPickerFrom.Visible && dtPickerTo.Visible)
			{
				//if the start date is after the end date
				if(dtPickerFrom.Value > dtPickerTo.Value)
				{
					MessageBox.Show("Invalid range of date, please enter a valid date range!");
					return false;
				}
			}
			//Client
			if(m_eClient != BasicSearchTypes.None && m_alExceptionalClients.Count <= 0)
			{
				MessageBox.Show("Need to select one or more customers!");
				return false;
			}
			//Ship Zone
			if(m_eShipZone != BasicSearchTypes.None && m_alExceptionalShipZones.Count <= 0)
			{
				MessageBox.Show("Need to select one or more state!");
				return false;
			}
			return valid;
		}

        #region Windows Form Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.lblShipDate = new System.Windows.Forms.Label();
            this.cbxShipDate = new System.Windows.Forms.ComboBox();
            this.lblFrom = new System.Windows.Forms.Label();
            this.lblStatus = new System.Windows.Forms.Label();
            this.cbxStatus = new System.Windows.Forms.ComboBox();
            this.cbxClients = new System.Windows.Forms.ComboBox();
            this.lblClients = new System.Windows.Forms.Label();
            this.lvClients = new System.Windows.Forms.ListView();
            this.columnHeader1 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader2 = new System.Windows.Forms.ColumnHeader();
            this.btnSearch = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.dtPickerFrom = new System.Windows.Forms.DateTimePicker();
            this.dtPickerTo = new System.Windows.Forms.DateTimePicker();
            this.lblTo = new System.Windows.Forms.Label();
            this.lvShipZone = new System.Windows.Forms.ListView();
            this.columnHeader5 = new System.Windows.Forms.ColumnHeader();
            this.cbxShipZone = new System.Windows.Forms.ComboBox();
            this.lblShipZone = new System.Windows.Forms.Label();
            this.lblShipZoneSelect = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // lblShipDate
            // 
            this.lblShipDate.Location = new System.Drawing.Point(16, 48);
            this.lblShipDate.Name = "lblShipDate";
            this.lblShipDate.Size = new System.Drawing.Size(72, 23);
            this.lblShipDate.TabIndex = 2;
            this.lblShipDate.Text = "Ship Date";
            // 
            // cbxShipDate
            // 
            this.cbxShipDate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxShipDate.Location = new System.Drawing.Point(112, 48);
            this.cbxShipDate.Name = "cbxShipDate";
            this.cbxShipDate.Size = new System.Drawing.Size(120, 21);
            this.cbxShipDate.TabIndex = 3;
            this.cbxShipDate.SelectedIndexChanged += new System.EventHandler(this.cbxShipDate_SelectedIndexChanged);
            // 
            // lblFrom
            // 
            this.lblFrom.Location = new System.Drawing.Point(16, 80);
            this.lblFrom.Name = "lblFrom";
            this.lblFrom.Size = new System.Drawing.Size(80, 23);
            this.lblFrom.TabIndex = 4;
            this.lblFrom.Text = "From";
            // 
            // lblStatus
            // 
            this.lblStatus.Location = new System.Drawing.Point(16, 16);
            this.lblStatus.Name = "lblStatus";
            this.lblStatus.Size = new System.Drawing.Size(80, 23);
            this.lblStatus.TabIndex = 0;
            this.lblStatus.Text = "Status";
            // 
            // cbxStatus
            // 
            this.cbxStatus.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxStatus.Location = new System.Drawing.Point(112, 16);
            this.cbxStatus.Name = "cbxStatus";
            this.cbxStatus.Size = new System.Drawing.Size(120, 21);
            this.cbxStatus.TabIndex = 1;
            this.cbxStatus.SelectedIndexChanged += new System.EventHandler(this.cbxStatus_SelectedIndexChanged);
            // 
            // cbxClients
            // 
            this.cbxClients.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxClients.Location = new System.Drawing.Point(112, 112);
            this.cbxClients.Name = "cbxClients";
            this.cbxClients.Size = new System.Drawing.Size(120, 21);
            this.cbxClients.TabIndex = 9;
            this.cbxClients.SelectedIndexChanged += new System.EventHandler(this.cbxClients_SelectedIndexChanged);
            // 
            // lblClients
            // 
            this.lblClients.Location = new System.Drawing.Point(16, 112);
            this.lblClients.Name = "lblClients";
            this.lblClients.Size = new System.Drawing.Size(80, 23);
            this.lblClients.TabIndex = 8;
            this.lblClients.Text = "Customers";
            // 
            // lvClients
            // 
            this.lvClients.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
                                                                                        this.columnHeader1,
                                                                                        this.columnHeader2});
            this.lvClients.FullRowSelect = true;
            this.lvClients.Location = new System.Drawing.Point(16, 144);
            this.lvClients.Name = "lvClients";
            this.lvClients.Size = new System.Drawing.Size(544, 176);
            this.lvClients.TabIndex = 10;
            this.lvClients.View = System.Windows.Forms.View.Details;
            // 
            // columnHeader1
            // 
            this.columnHeader1.Text = "Customer Name";
            this.columnHeader1.Width = 250;
            // 
            // columnHeader2
            // 
            this.columnHeader2.Text = "State";
            // 
            // btnSearch
            // 
            this.btnSearch.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnSearch.Location = new System.Drawing.Point(392, 472);
            this.btnSearch.Name = "btnSearch";
            this.btnSearch.Size = new System.Drawing.Size(75, 24);
            this.btnSearch.TabIndex = 15;
            this.btnSearch.Text = "Search";
            this.btnSearch.Click += new System.EventHandler(this.btnSearch_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnCancel.Location = new System.Drawing.Point(488, 472);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.TabIndex = 16;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // dtPickerFrom
            // 
            this.dtPickerFrom.Location = new System.Drawing.Point(112, 80);
            this.dtPickerFrom.Name = "dtPickerFrom";
            this.dtPickerFrom.TabIndex = 5;
            // 
            // dtPickerTo
            // 
            this.dtPickerTo.Location = new System.Drawing.Point(360, 80);
            this.dtPickerTo.Name = "dtPickerTo";
            this.dtPickerTo.TabIndex = 7;
            // 
            // lblTo
            // 
            this.lblTo.Location = new System.Drawing.Point(320, 80);
            this.lblTo.Name = "lblTo";
            this.lblTo.Size = new System.Drawing.Size(24, 23);
            this.lblTo.TabIndex = 6;
            this.lblTo.Text = "To";
            // 
            // lvShipZone
            // 
            this.lvShipZone.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
                                                                                         this.columnHeader5});
            this.lvShipZone.FullRowSelect = true;
            this.lvShipZone.Location = new System.Drawing.Point(112, 368);
            this.lvShipZone.Name = "lvShipZone";
            this.lvShipZone.Size = new System.Drawing.Size(80, 128);
            this.lvShipZone.TabIndex = 14;
            this.lvShipZone.View = System.Windows.Forms.View.Details;
            // 
            // columnHeader5
            // 
            this.columnHeader5.Text = "State";
            // 
            // cbxShipZone
            // 
            this.cbxShipZone.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxShipZone.Location = new System.Drawing.Point(113, 336);
            this.cbxShipZone.Name = "cbxShipZone";
            this.cbxShipZone.Size = new System.Drawing.Size(120, 21);
            this.cbxShipZone.TabIndex = 12;
            this.cbxShipZone.SelectedIndexChanged += new System.EventHandler(this.cbxShipZone_SelectedIndexChanged);
            // 
            // lblShipZone
            // 
            this.lblShipZone.Location = new System.Drawing.Point(17, 336);
            this.lblShipZone.Name = "lblShipZone";
            this.lblShipZone.Size = new System.Drawing.Size(80, 23);
            this.lblShipZone.TabIndex = 11;
            this.lblShipZone.Text = "State";
            // 
            // lblShipZoneSelect
            // 
            this.lblShipZoneSelect.Location = new System.Drawing.Point(16, 368);
            this.lblShipZoneSelect.Name = "lblShipZoneSelect";
            this.lblShipZoneSelect.Size = new System.Drawing.Size(80, 23);
            this.lblShipZoneSelect.TabIndex = 13;
            this.lblShipZoneSelect.Text = "Select State";
            // 
            // FormSearchShippingWO
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.ClientSize = new System.Drawing.Size(578, 511);
            this.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                          this.lblShipZoneSelect,
                                                                          this.lvShipZone,
                                                                          this.cbxShipZone,
                                                                          this.lblShipZone,
                                                                          this.btnCancel,
                                                                          this.btnSearch,
                                                                          this.lvClients,
                                                                          this.cbxClients,
                                                                          this.lblClients,
                                                                          this.cbxStatus,
                                                                          this.lblStatus,
                                                                          this.lblFrom,
                                                                          this.cbxShipDate,
                                                                          this.lblShipDate,
                                                                          this.dtPickerFrom,
                                                                          this.dtPickerTo,
                                                                          this.lblTo});
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Name = "FormSearchShippingWO";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Form Search Shipping WorkOrder";
            this.ResumeLayout(false);

        }
        #endregion

		/// <summary>
		/// Leaving DialogResult unset on failure keeps the modal dialog open so the user can
		/// correct the criteria; setting it to OK closes the dialog.
		/// </summary>
		private void btnSearch_Click(object sender, System.EventArgs e)
		{
			GetUserInput();
			if(!ValidateUserInput())
			{
				return;
			}			
			DialogResult = DialogResult.OK;
		}

		private void btnCancel_Click(object sender, System.EventArgs e)
		{
			DialogResult  = DialogResult.Cancel;
		}

		private void cbxStatus_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// The cast assumes the combo index equals the enum's numeric value, as set up in
			// InitializeControls.
			m_eStatus = (ShippingStatus) cbxStatus.SelectedIndex;
		}

		private void cbxShipDate_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			m_eShipDate = (ShipDateSearchTypes) cbxShipDate.SelectedIndex;
		}

		/// <summary>
		/// Switching clients to any type other than None refetches all clients from the data access
		/// layer and drops any earlier row selection. None empties the list, so no stale selection
		/// reaches GetUserInput.
		/// </summary>
		private void cbxClients_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			m_eClient = (BasicSearchTypes) cbxClients.SelectedIndex;
			if(m_eClient != BasicSearchTypes.None)
			{
				InitializeClientsListView();
			}
			else
			{
				this.lvClients.Items.Clear();
			}
		}

		/// <summary>
		/// Follows the same pattern as the client handler, for ship zones.
		/// </summary>
		private void cbxShipZone_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			m_eShipZone = (BasicSearchTypes) cbxShipZone.SelectedIndex;
			if(m_eShipZone != BasicSearchTypes.None)
			{
				InitializeShipZoneListView();
			}
			else
			{
				this.lvShipZone.Items.Clear();
			}
		}
	}
}
