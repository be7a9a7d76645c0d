/*
 * A WinForms user control that lists an item's containers as branch, location and on-hand quantity
 * rows, with Journal and Chart buttons. The caller constructs it with a data access object, then
 * calls Initialize with the container list. That stored list feeds both the row loading and the
 * Journal button, so Initialize must run before either is used. The Journal button opens
 * FormContainerJournal as a modal dialog for the first container in the list.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using ZALDETIA.InventoryManager;
using ZALDETIA.SchedulerNET;

namespace ZALDETIA.ItemMasterControl
{
	public class ItemContainerControl : System.Windows.Forms.UserControl
	{
		/// <summary>
		/// Passed unchanged to the journal form.
		/// </summary>
		BaseDataAccess m_oDataAccess;
		#region Class variables
		private List<ItemContainer> m_alItemContainer;
		/// <summary>
		/// While true, Initialize loads rows and shows both buttons; when false, it hides them and
		/// loads no rows.
		/// </summary>
		private bool m_bIsEdit = true;
		#endregion

		#region Events
		public event ShowContainerChartHandler ShowContainerChart;
		#endregion

		private System.Windows.Forms.Button btnChart;
		private System.Windows.Forms.Button btnJournal;
		public System.Windows.Forms.ListView listView1;
		private System.Windows.Forms.ColumnHeader columnHeader1;
		private System.Windows.Forms.ColumnHeader columnHeader2;

		private System.ComponentModel.Container components = null;
		private System.Windows.Forms.ColumnHeader columnHeader3;

		public ItemContainerControl(BaseDataAccess DataAccess)
		{

			InitializeComponent();
			m_oDataAccess = DataAccess;
		}

		#region Public methods
		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}
		/// <summary>
		/// LoadInput clears the list before adding rows, so a second call replaces the rows.
		/// </summary>
		public void Initialize(List<ItemContainer> p_alItem)
		{
			// The list is kept by reference, and later changes to it appear only after another
			// Initialize call.
			m_alItemContainer = p_alItem;

			if (m_bIsEdit)
			{
				LoadInput();
				this.btnJournal.Visible = true;
				this.btnChart.Visible = true;
			}
			else
			{
				this.btnJournal.Visible = false;
				this.btnChart.Visible = false;
			}
		}

		/// <summary>
		/// The result mirrors ValidateInput; nothing is stored here.
		/// </summary>
		public bool SaveInput()
		{
			bool bResult = false;

			if (!ValidateInput())
			{
				return bResult;
			}

			bResult = true;

			return bResult;
		}

		public bool ValidateInput()
		{
			return true;
		}
		#endregion

		#region Private methods
		private void LoadInput()
		{
			this.listView1.Items.Clear();
			for(int i=0;i< m_alItemContainer.Count;++i)
			{
				// The branch name fills the first column, and the two sub-items follow the Branch,
				// ItemLocation and QuantityOnHand header order.
				System.Windows.Forms.ListViewItem lvLocationItem = new System.Windows.Forms.ListViewItem(m_alItemContainer[i].LocationBranchName);

				lvLocationItem.SubItems.Add(m_alItemContainer[i].LocationName);
				lvLocationItem.SubItems.Add(m_alItemContainer[i].QtyOnHand.ToString());

				this.listView1.Items.Add(lvLocationItem);
			}
		}
		#endregion

		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.btnChart = new System.Windows.Forms.Button();
			this.btnJournal = new System.Windows.Forms.Button();
			this.listView1 = new System.Windows.Forms.ListView();
			this.columnHeader1 = new System.Windows.Forms.ColumnHeader();
			this.columnHeader2 = new System.Windows.Forms.ColumnHeader();
			this.columnHeader3 = new System.Windows.Forms.ColumnHeader();
			this.SuspendLayout();
			// 
			// btnChart
			// 
			this.btnChart.Location = new System.Drawing.Point(224, 96);
			this.btnChart.Name = "btnChart";
			this.btnChart.Size = new System.Drawing.Size(80, 23);
			this.btnChart.TabIndex = 26;
			this.btnChart.Text = "Chart";
			this.btnChart.Click += new System.EventHandler(this.btnChart_Click);
			// 
			// btnJournal
			// 
			this.btnJournal.Location = new System.Drawing.Point(312, 96);
			this.btnJournal.Name = "btnJournal";
			this.btnJournal.Size = new System.Drawing.Size(80, 23);
			this.btnJournal.TabIndex = 25;
			this.btnJournal.Text = "Journal";
			this.btnJournal.Click += new System.EventHandler(this.btnJournal_Click);
			// 
			// listView1
			// 
			this.listView1.Columns.AddRange(new System.Windows.Forms.ColumnHeader[]{
																						this.columnHeader1,
																						this.columnHeader2,
																						this.columnHeader3});
			this.listView1.FullRowSelect = true;
			this.listView1.GridLines = true;
			this.listView1.Location = new System.Drawing.Point(8, 0);
			this.listView1.Name = "listView1";
			this.listView1.Size = new System.Drawing.Size(376, 80);
			this.listView1.TabIndex = 27;
			this.listView1.View = System.Windows.Forms.View.Details;
			// 
			// columnHeader1
			// 
			this.columnHeader1.Text = "Branch";
			this.columnHeader1.Width = 120;
			// 
			// columnHeader2
			// 
			this.columnHeader2.Text = "ItemLocation";
			this.columnHeader2.Width = 120;
			// 
			// columnHeader3
			// 
			this.columnHeader3.Text = "QuantityOnHand";
			this.columnHeader3.Width = 100;
			// 
			// ItemContainerControl
			// 
			this.Controls.AddRange(new System.Windows.Forms.Control[]{
																		  this.listView1,
																		  this.btnChart,
																		  this.btnJournal});
			this.Name = "ItemContainerControl";
			this.Size = new System.Drawing.Size(400, 128);
			this.ResumeLayout(false);

		}
		#endregion

		private void btnJournal_Click(object sender, System.EventArgs e)
		{
			// The journal opens for the first entry's ContainerID; nothing opens when the list is
			// empty.
			if (m_alItemContainer.Count == 0)
			{
				return;
			}
			FormContainerJournal frmContainerJournal = new FormContainerJournal(m_alItemContainer[0].ContainerID, m_oDataAccess);
			// ShowDialog blocks until the form closes; the form is then disposed to release its
			// resources.
			frmContainerJournal.ShowDialog(this);
			frmContainerJournal.Hide();
			frmContainerJournal.Dispose();
		}

		private void btnChart_Click(object sender, System.EventArgs e)
		{
		}
	}
}
