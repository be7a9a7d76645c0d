/*
 * Provides a modal dialog that looks up work orders by number and returns the one the user picks.
 * Search trims the entered text, queries the data access layer, and fills the list box with either
 * ListTag entries or a single status message. Add or a double-click copies the selected entry's
 * order into AddedWorkOrder and closes the dialog with OK. Status messages are shown with
 * selection turned off so they cannot be picked.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using TormeVex.Scheduling;
using ZALDETIA.SchedulerNET;

namespace ZALDETIA.SchedulerNET.Shipping
{
	/// <summary>
	/// Wraps a work order so the list box displays its ToString text, for example WorkOrder#:1001 -
	/// Quote#55, while SelectedItem still yields the order itself.
	/// </summary>
	public struct ListTag
	{
		public WorkOrder oWO;

		public override string ToString()
		{
			return "WorkOrder#:" + oWO.WorkOrderNumber + " - Quote#" + oWO.QuoteNumber;
		}
	}

	public class FormSearchWO : System.Windows.Forms.Form
	{
		private const string HELP_FILE_NAME = "CalnoVio.chm";
		private const string HELP_FILE_TOPIC =
			"CalnoVio/Intro_to_CalnoVio/Introduction_to_CalnoVio.htm";
		private System.Windows.Forms.HelpProvider hpHelpProvider;

		private WorkOrder m_oAddedWO;
		private BaseDataAccess m_oDataAccess;
		private System.Windows.Forms.Label lblWorkOrderNumber;
		private System.Windows.Forms.TextBox txtWorkOrderNumber;
		private System.Windows.Forms.Button btnAdd;
		private System.Windows.Forms.Button btnCancel;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Button btnSearch;
		private System.Windows.Forms.ListBox lbxWorkOrders;
        private System.ComponentModel.Container components = null;

		public FormSearchWO()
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
		/// Must run before the form is shown so that searches have a data access object. The
		/// starting hint line cannot be selected.
		/// </summary>
		public void Initialize(BaseDataAccess dataAccess)
		{
			m_oDataAccess = dataAccess;

			lbxWorkOrders.Items.Add( "Enter your search criteria to begin." );
			lbxWorkOrders.SelectionMode = SelectionMode.None;
		}

		/// <summary>
		/// Stays null until an entry is chosen, so read it only after an OK result.
		/// </summary>
		public WorkOrder AddedWorkOrder
		{
			get {return m_oAddedWO;}
		}

		private void AddWorkOrder()
		{
			// With nothing selected, nothing happens and the dialog stays open. The cast is
			// reached only for ListTag entries, because the string messages are added with
			// SelectionMode None.
			if (lbxWorkOrders.SelectedItem != null)
			{
				ListTag listTag = (ListTag)lbxWorkOrders.SelectedItem;
				m_oAddedWO = listTag.oWO;
				if (m_oAddedWO != null)
				{
					DialogResult =DialogResult.OK;
				}
				else
				{
					this.DialogResult = DialogResult.Cancel;
				}
			}
		}

		private void SearchForWorkOrder()
		{
			// Blank or whitespace-only input skips the query and shows No matches found with Add
			// disabled.
			string workOrderNumber = this.txtWorkOrderNumber.Text.Trim();
			if (workOrderNumber.Length > 0)
			{
				this.DoSearch(workOrderNumber);

				return;
			}



			this.lbxWorkOrders.BeginUpdate();
			this.lbxWorkOrders.Items.Clear();
			this.lbxWorkOrders.Items.Add( "No matches found" );
			this.lbxWorkOrders.SelectionMode = SelectionMode.None;
			this.btnAdd.Enabled = false;
			this.lbxWorkOrders.EndUpdate();
		}

		private void DoSearch(string workOrderNumber)
		{
			this.lbxWorkOrders.BeginUpdate();
			this.lbxWorkOrders.Items.Clear();
			this.lbxWorkOrders.Items.Add( "Searching..." );
			this.lbxWorkOrders.SelectionMode = SelectionMode.None;
			this.lbxWorkOrders.EndUpdate();
			// Forces a repaint so that Searching... is visible during the blocking GetOrders call.
			this.Update();

			WorkOrderList searchOrders = m_oDataAccess.GetOrders(workOrderNumber);

			// A null result is treated the same as an empty list.
			if ((searchOrders != null) && (searchOrders.Count > 0))
			{
				ListTag listTag;
				listTag = new ListTag();

				this.lbxWorkOrders.BeginUpdate();
				this.lbxWorkOrders.Items.Clear();
				for (int i=0; i < searchOrders.Count; i++)
				{
					WorkOrder order = searchOrders[i];
					listTag = new ListTag();
					listTag.oWO = order;

					this.lbxWorkOrders.Items.Add( listTag );
				}
				this.lbxWorkOrders.SelectionMode = SelectionMode.One;
				this.btnAdd.Enabled = true;
				// Selecting the first result lets the user press Add immediately.
				this.lbxWorkOrders.SelectedIndex = 0;
				this.lbxWorkOrders.EndUpdate();
			}
			else
			{
				this.lbxWorkOrders.BeginUpdate();
				this.lbxWorkOrders.Items.Clear();
				this.lbxWorkOrders.Items.Add( "No matches found" );
				this.lbxWorkOrders.SelectionMode = SelectionMode.None;
				this.btnAdd.Enabled = false;
				this.lbxWorkOrders.EndUpdate();
			}

		}

        #region Windows Form Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.lblWorkOrderNumber = new System.Windows.Forms.Label();
            this.txtWorkOrderNumber = new System.Windows.Forms.TextBox();
            this.btnSearch = new System.Windows.Forms.Button();
            this.btnAdd = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.label1 = new System.Windows.Forms.Label();
            this.lbxWorkOrders = new System.Windows.Forms.ListBox();
            this.SuspendLayout();
            // 
            // lblWorkOrderNumber
            // 
            this.lblWorkOrderNumber.Location = new System.Drawing.Point(16, 16);
            this.lblWorkOrderNumber.Name = "lblWorkOrderNumber";
            this.lblWorkOrderNumber.TabIndex = 0;
            this.lblWorkOrderNumber.Text = "WorkOrder #";
            // 
            // txtWorkOrderNumber
            // 
            this.txtWorkOrderNumber.Location = new System.Drawing.Point(136, 16);
            this.txtWorkOrderNumber.Name = "txtWorkOrderNumber";
            this.txtWorkOrderNumber.Size = new System.Drawing.Size(168, 20);
            this.txtWorkOrderNumber.TabIndex = 1;
            this.txtWorkOrderNumber.Text = "";
            // 
            // btnSearch
            // 
            this.btnSearch.Location = new System.Drawing.Point(136, 48);
            this.btnSearch.Name = "btnSearch";
            this.btnSearch.TabIndex = 2;
            this.btnSearch.Text = "Search";
            this.btnSearch.Click += new System.EventHandler(this.btnSearch_Click);
            // 
            // btnAdd
            // 
            this.btnAdd.Enabled = false;
            this.btnAdd.Location = new System.Drawing.Point(224, 264);
            this.btnAdd.Name = "btnAdd";
            this.btnAdd.TabIndex = 6;
            this.btnAdd.Text = "Add";
            this.btnAdd.Click += new System.EventHandler(this.btnAdd_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.Location = new System.Drawing.Point(232, 48);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.TabIndex = 3;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // label1
            // 
            this.label1.Location = new System.Drawing.Point(24, 80);
            this.label1.Name = "label1";
            this.label1.TabIndex = 4;
            this.label1.Text = "Search Results";
            // 
            // lbxWorkOrders
            // 
            this.lbxWorkOrders.Location = new System.Drawing.Point(24, 112);
            this.lbxWorkOrders.Name = "lbxWorkOrders";
            this.lbxWorkOrders.Size = new System.Drawing.Size(280, 134);
            this.lbxWorkOrders.TabIndex = 7;
            this.lbxWorkOrders.DoubleClick += new System.EventHandler(this.lbxWorkOrders_DoubleClick);
            this.lbxWorkOrders.SelectedIndexChanged += new System.EventHandler(this.lbxWorkOrders_SelectedIndexChanged);
            // 
            // FormSearchWO
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.ClientSize = new System.Drawing.Size(322, 303);
            this.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                          this.lbxWorkOrders,
                                                                          this.label1,
                                                                          this.btnCancel,
                                                                          this.btnAdd,
                                                                          this.btnSearch,
                                                                          this.txtWorkOrderNumber,
                                                                          this.lblWorkOrderNumber});
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormSearchWO";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Search for WorkOrder";
            this.ResumeLayout(false);

        }
        #endregion

		private void btnCancel_Click(object sender, System.EventArgs e)
		{
			DialogResult = DialogResult.Cancel;		
		}

		private void btnSearch_Click(object sender, System.EventArgs e)
		{
			SearchForWorkOrder();			
		}

		private void btnAdd_Click(object sender, System.EventArgs e)
		{
			AddWorkOrder();		
		}

		/// <summary>
		/// Keeps Add enabled exactly while an entry is selected.
		/// </summary>
		private void lbxWorkOrders_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			if (lbxWorkOrders.SelectedItem != null)
			{
				this.btnAdd.Enabled = true;
			}
			else
			{
				this.btnAdd.Enabled = false;
			}		
		}

		/// <summary>
		/// Double-clicking a result has the same effect as pressing Add.
		/// </summary>
		private void lbxWorkOrders_DoubleClick(object sender, System.EventArgs e)
		{
			AddWorkOrder();
		}
	}
}
