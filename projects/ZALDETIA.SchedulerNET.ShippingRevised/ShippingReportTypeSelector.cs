/*
 * Shows a checkable list of reports beside a description pane and returns the checked reports to
 * the caller. Callers fill the list with AddListViewItem, putting an IActiveReport in each item's
 * Tag, and read the result with GetCheckedReports. The "Select all on tab" box and the item check
 * events drive each other.
 */
using TormeVex;
using System;
using System.Windows.Forms;
using System.Collections;

namespace ZALDETIA.SchedulerNET.ShippingRevised
{
    public class ShippingReportTypeSelector : UserControl
    {
        private System.ComponentModel.IContainer components;
        private SplitContainer splitContainer1;
        private CheckBox chkSelectallTab;
        private RichTextBox richReport;
        private ListView lstShipping;
        private ColumnHeader columnHeaderName;
        private bool m_CheckAllCheckBox;

        public void AddListViewItem(ListViewItem item)
        {
            this.lstShipping.Items.Add(item);
        }

        /// <summary>
        /// Collects the Tag of each checked item in list order. A non-null Tag that is not an
        /// IActiveReport makes the cast throw.
        /// </summary>
        public ArrayList GetCheckedReports()
        {
            ArrayList ar = new ArrayList();
            foreach (ListViewItem i in this.lstShipping.Items)
            {
                if (i.Checked)
                {
                    ar.Add((IActiveReport)i.Tag);
                }
            }
            return ar;
        }

        //Check all values in list
        public bool CheckAllListItems
        {
            get
            {
                // Returns the value last assigned, not the items' current state, so it can differ
                // once the user toggles rows.
                return m_CheckAllCheckBox;
            }
            set
            {
                m_CheckAllCheckBox = value;

                // Leaves the select-all box alone, but each changed item still raises ItemChecked,
                // which can tick or clear it.
                for (int i = 0; i < this.lstShipping.Items.Count; i++)
                {
                    this.lstShipping.Items[i].Checked = m_CheckAllCheckBox;
                }
            }
        }

        //Constructor
        public ShippingReportTypeSelector()
        {
            InitializeComponent();
        }

        //Select all
        private void chkSelectallTab_CheckedChanged(object sender, EventArgs e)
        {
            int count = this.lstShipping.Items.Count;
            if (this.chkSelectallTab.Checked)
            {
                for (int i = 0; i < count; i++)
                {
                    this.lstShipping.Items[i].Checked = true;
                }
            }
            else if (!this.chkSelectallTab.Checked)
            {
                for (int i = 0; i < count; i++)
                {
                    this.lstShipping.Items[i].Checked = false;
                }
            }
        }

        private void lstShipping_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            // A description shows only for a single selection; with no rows or several rows
            // selected, the pane is cleared.
            if (lstShipping.SelectedItems != null && lstShipping.SelectedItems.Count == 1)
            {
                IActiveReport ar = (IActiveReport)this.lstShipping.SelectedItems[0].Tag;
                this.richReport.Text = ar.Description;
            }
            else
            {
                this.richReport.Text = "";
            }
        }

        private void lstShipping_ItemChecked(object sender, ItemCheckedEventArgs e)
        {
            // Only a full or an empty list flips the box, so unchecking one item of a fully
            // checked list leaves it ticked. Changing the box here runs
            // chkSelectallTab_CheckedChanged, which gives every item the state it already has.
            if (!this.chkSelectallTab.Checked)
            {
                if (this.lstShipping.Items.Count == this.lstShipping.CheckedItems.Count)
                {
                    this.chkSelectallTab.Checked = true;
                }
            }
            if (this.chkSelectallTab.Checked)
            {
                if (this.lstShipping.CheckedItems.Count == 0)
                {
                    this.chkSelectallTab.Checked = false;
                }
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// The description box is disabled, so it only displays text.
        /// </summary>
        private void InitializeComponent()
        {
            this.splitContainer1 = new System.Windows.Forms.SplitContainer();
            this.lstShipping = new System.Windows.Forms.ListView();
            this.columnHeaderName = new System.Windows.Forms.ColumnHeader();
            this.chkSelectallTab = new System.Windows.Forms.CheckBox();
            this.richReport = new System.Windows.Forms.RichTextBox();
            this.splitContainer1.Panel1.SuspendLayout();
            this.splitContainer1.Panel2.SuspendLayout();
            this.splitContainer1.SuspendLayout();
            this.SuspendLayout();
            // 
            // splitContainer1
            // 
            this.splitContainer1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.splitContainer1.Location = new System.Drawing.Point(0, 0);
            this.splitContainer1.Name = "splitContainer1";
            // 
            // splitContainer1.Panel1
            // 
            this.splitContainer1.Panel1.Controls.Add(this.lstShipping);
            this.splitContainer1.Panel1.Controls.Add(this.chkSelectallTab);
            // 
            // splitContainer1.Panel2
            // 
            this.splitContainer1.Panel2.Controls.Add(this.richReport);
            this.splitContainer1.Size = new System.Drawing.Size(694, 295);
            this.splitContainer1.SplitterDistance = 296;
            this.splitContainer1.TabIndex = 0;
            // 
            // lstShipping
            // 
            this.lstShipping.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                | System.Windows.Forms.AnchorStyles.Left)
                | System.Windows.Forms.AnchorStyles.Right)));
            this.lstShipping.CheckBoxes = true;
            this.lstShipping.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeaderName});
            this.lstShipping.FullRowSelect = true;
            this.lstShipping.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None;
            this.lstShipping.HideSelection = false;
            this.lstShipping.Location = new System.Drawing.Point(6, 41);
            this.lstShipping.Name = "lstShipping";
            this.lstShipping.Scrollable = false;
            this.lstShipping.Size = new System.Drawing.Size(287, 233);
            this.lstShipping.TabIndex = 2;
            this.lstShipping.UseCompatibleStateImageBehavior = false;
            this.lstShipping.View = System.Windows.Forms.View.Details;
            this.lstShipping.ItemChecked += new System.Windows.Forms.ItemCheckedEventHandler(this.lstShipping_ItemChecked);
            this.lstShipping.SelectedIndexChanged += new System.EventHandler(this.lstShipping_SelectedIndexChanged);
            // 
            // columnHeaderName
            // 
            this.columnHeaderName.Text = "Report Name";
            this.columnHeaderName.Width = 250;
            // 
            // chkSelectallTab
            // 
            this.chkSelectallTab.AutoSize = true;
            this.chkSelectallTab.Location = new System.Drawing.Point(6, 6);
            this.chkSelectallTab.Name = "chkSelectallTab";
            this.chkSelectallTab.Size = new System.Drawing.Size(102, 17);
            this.chkSelectallTab.TabIndex = 1;
            this.chkSelectallTab.Text = "Select all on tab";
            this.chkSelectallTab.UseVisualStyleBackColor = true;
            this.chkSelectallTab.CheckedChanged += new System.EventHandler(this.chkSelectallTab_CheckedChanged);
            // 
            // richReport
            // 
            this.richReport.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                | System.Windows.Forms.AnchorStyles.Left)
                | System.Windows.Forms.AnchorStyles.Right)));
            this.richReport.Enabled = false;
            this.richReport.Location = new System.Drawing.Point(3, 6);
            this.richReport.Name = "richReport";
            this.richReport.Size = new System.Drawing.Size(375, 268);
            this.richReport.TabIndex = 0;
            this.richReport.Text = "";
            // 
            // ShippingReportTypeSelector
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.splitContainer1);
            this.Name = "ShippingReportTypeSelector";
            this.Size = new System.Drawing.Size(694, 295);
            this.splitContainer1.Panel1.ResumeLayout(false);
            this.splitContainer1.Panel1.PerformLayout();
            this.splitContainer1.Panel2.ResumeLayout(false);
            this.splitContainer1.ResumeLayout(false);
            this.ResumeLayout(false);

        }
    }
}
