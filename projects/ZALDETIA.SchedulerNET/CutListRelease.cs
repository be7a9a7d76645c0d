/*
 * Shows a list of ActiveReport objects, one checkable row each with name, printer name and print
 * quantity, and reports which rows the user has ticked. Initialize stores the reports and fills
 * the list, and each row's Tag keeps its report. The Select All box checks or unchecks every row
 * while SkipAction is true, and every row check change is passed on to ItemCheck subscribers.
 * GetCheckedCutLists refills a shared list that ReleaseCutList then reads.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using TormeVex;


namespace ZALDETIA.SchedulerNET
{
	/// <summary>
	/// Screen to release cut lists
	/// </summary>
	public class CutListRelease : System.Windows.Forms.UserControl
	{
		/// <summary>
		/// Receives each row check change, including those made by Select All, when SkipAction is
		/// true.
		/// </summary>
		public System.Windows.Forms.ItemCheckEventHandler ItemCheck;
		public event EventHandler ViewPaperwork;
		public event EventHandler PrintPaperwork;

		private System.Collections.ArrayList m_alCutLists;
		/// <summary>
		/// GetCheckedCutLists returns this same instance, so a later call clears and refills what
		/// an earlier caller holds.
		/// </summary>
		private System.Collections.ArrayList m_CheckedItems = new ArrayList();
		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.Panel panel2;
		private System.Windows.Forms.Panel panel3;
		private System.Windows.Forms.CheckBox ckxCutList;
		private System.Windows.Forms.ListView lvCutLists;
		private ColumnHeader columnHeader5;
		private ColumnHeader columnHeader6;
		private ColumnHeader columnHeader7;
		private bool m_SkipAction = false;

		private System.ComponentModel.Container components = null;

		public CutListRelease()
		{
			InitializeComponent();
		}

		public bool SkipAction
		{
			get { return m_SkipAction; }
			set { m_SkipAction = value; }
		}

        public CheckBox CheckAll => ckxCutList;

        public ListView ListDetail => lvCutLists;

        protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		public void Initialize(ArrayList cutListReports)
		{
			m_alCutLists = cutListReports;

			PopulateListView(m_alCutLists);
		}

		/// <summary>
		/// Setting Checked to a new value raises CheckedChanged, so passing false disables the list
		/// and also unchecks every row.
		/// </summary>
		public void CheckAllLabel(bool checkvalue)
		{
			lvCutLists.Enabled = checkvalue;
			ckxCutList.Checked = checkvalue;
		}

		/// <summary>
		/// The parameter hides the field of the same name; BeginUpdate keeps the list from
		/// redrawing once per added row.
		/// </summary>
		private void PopulateListView(ArrayList m_alCutLists)
		{
			lvCutLists.BeginUpdate();
			lvCutLists.Items.Clear();

			for (int i=0;i<m_alCutLists.Count;i++)
			{
				ActiveReport report = (ActiveReport)m_alCutLists[i];
				ListViewItem item = new ListViewItem();
				item.Tag = report;
				item.Text = report.Name;

                item.SubItems.Add(report.PrinterName);
                item.SubItems.Add( report.QuantityToPrint.ToString() );

				lvCutLists.Items.Add(item);
			}
			lvCutLists.EndUpdate();
		}

		public ArrayList GetCheckedCutLists()
		{
			ArrayList m_CheckedReports = GetCheckedItems(lvCutLists);
			return m_CheckedReports;
		}

		/// <summary>
		/// Reads the list from the last GetCheckedCutLists call rather than the rows, so it stays
		/// false until that method runs.
		/// </summary>
		public bool ReleaseCutList
		{
			get 
			{
				if (m_CheckedItems.Count>0)
					return true;
				else
					return false;
			}
		}

		private ArrayList GetCheckedItems(ListView lv)
		{
			m_CheckedItems.Clear();

			for (int i=0;i<lv.Items.Count;i++)
			{
				ListViewItem currentItem = lv.Items[i];
				if (currentItem.Checked)
					m_CheckedItems.Add((ActiveReport)currentItem.Tag);
			}
			return m_CheckedItems;
		}

		private void MarkAllItems(ListView lv, bool isChecked)
		{
			for (int i=0;i<lv.Items.Count;i++)
			{
				lv.Items[i].Checked = isChecked;
			}
		}

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
        private void InitializeComponent()
        {
            this.panel1 = new Panel();
            this.panel2 = new Panel();
            this.panel3 = new Panel();
            this.ckxCutList = new CheckBox();
            this.lvCutLists = new ListView();
            this.columnHeader5 = new ColumnHeader();
            this.columnHeader6 = new ColumnHeader();
            this.columnHeader7 = new ColumnHeader();
            this.SuspendLayout();
            // 
            // panel1
            // 
            this.panel1.BackColor = SystemColors.Control;
            this.panel1.Dock = DockStyle.Left;
            this.panel1.Name = "panel1";
            this.panel1.Size = new Size(16, 336);
            this.panel1.TabIndex = 1;
            // 
            // panel2
            // 
            this.panel2.BackColor = SystemColors.Control;
            this.panel2.Dock = DockStyle.Right;
            this.panel2.Location = new Point(624, 0);
            this.panel2.Name = "panel2";
            this.panel2.Size = new Size(16, 336);
            this.panel2.TabIndex = 2;
            // 
            // panel3
            // 
            this.panel3.BackColor = SystemColors.Control;
            this.panel3.Dock = DockStyle.Bottom;
            this.panel3.Location = new Point(16, 320);
            this.panel3.Name = "panel3";
            this.panel3.Size = new Size(608, 16);
            this.panel3.TabIndex = 4;
            // 
            // ckxCutList
            // 
            this.ckxCutList.BackColor = SystemColors.Control;
            this.ckxCutList.Dock = DockStyle.Top;
            this.ckxCutList.Location = new Point(16, 0);
            this.ckxCutList.Name = "ckxCutList";
            this.ckxCutList.Size = new Size(608, 24);
            this.ckxCutList.TabIndex = 33;
            this.ckxCutList.Text = "Select All";
            this.ckxCutList.CheckedChanged += new EventHandler(this.ckxCutList_CheckedChanged);
            // 
            // lvCutLists
            // 
            this.lvCutLists.CheckBoxes = true;
            this.lvCutLists.Columns.AddRange(new ColumnHeader[] {
            this.columnHeader5,
            this.columnHeader6,
            this.columnHeader7});
            this.lvCutLists.Dock = DockStyle.Fill;
            this.lvCutLists.FullRowSelect = true;
            this.lvCutLists.Location = new Point(16, 24);
            this.lvCutLists.MultiSelect = false;
            this.lvCutLists.Name = "lvCutLists";
            this.lvCutLists.Size = new Size(608, 296);
            this.lvCutLists.TabIndex = 34;
            this.lvCutLists.View = System.Windows.Forms.View.Details;
            this.lvCutLists.ItemCheck += new ItemCheckEventHandler(this.lvCutLists_ItemCheck);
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
            // CutListRelease
            // 
            this.Controls.Add(this.lvCutLists);
            this.Controls.Add(this.ckxCutList);
            this.Controls.Add(this.panel3);
            this.Controls.Add(this.panel2);
            this.Controls.Add(this.panel1);
            this.Location = new Point(16, 30);
            this.Name = "CutListRelease";
            this.Size = new Size(640, 336);
            this.ResumeLayout(false);

        }
		#endregion

		private void ckxCutList_CheckedChanged(object sender, System.EventArgs e)
		{
			// The flag is true only while the loop runs, so handlers can tell bulk changes from
			// single clicks.
			m_SkipAction = true;
			MarkAllItems(lvCutLists, ckxCutList.Checked);
			m_SkipAction = false;
		}

		/// <summary>
		/// ListView raises ItemCheck before the row's state changes, so handlers must read
		/// e.NewValue.
		/// </summary>
		private void lvCutLists_ItemCheck(object sender, ItemCheckEventArgs e)
		{
			if(this.ItemCheck != null)
				this.ItemCheck(sender, e);
		}

	}

}
