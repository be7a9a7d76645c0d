/*
 * A single-choice work order status filter. A combo lists named groups, each wrapping one or more
 * ScheduledStatus values. Initialize fills the groups and selects the first, which fires the
 * selection handler. The handler writes the group's statuses into the label and raises
 * ClearResults. SelectedStatuses returns the chosen group's values as integers.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using TormeVex;
using TormeVex.Scheduling;

namespace ZALDETIA.SchedulerNET
{
    public class StatusReportBasicControl : System.Windows.Forms.UserControl
    {
        /// <summary>
        /// Also raised by the selection made during construction, before anyone can subscribe,
        /// hence the null check.
        /// </summary>
        public event OnClearResultsHandler ClearResults;

        private System.Windows.Forms.ComboBox comboBoxStatus;
        private System.Windows.Forms.Label label1;
        private System.ComponentModel.Container components = null;

        public StatusReportBasicControl()
        {
            this.InitializeComponent();
            this.Initialize();
        }

        public List<int> SelectedStatuses
        {
            get
            {
                // Initialize leaves the first group selected, so after construction this cast has
                // a group to read.
                WrappedStatus status = (WrappedStatus)comboBoxStatus.SelectedItem;

                List<int> statusList = new List<int>();
                // Example: with "In Production" chosen, the result holds the integer values of
                // Scheduled and then InProduction.
                foreach (ScheduledStatus scheduledStatus in status.StatusValues)
                    statusList.Add((int)scheduledStatus);

                return statusList;
            }
        }

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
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

        /// <summary>
        /// Groups can overlap. Closed belongs to both "Shipped" and "Invoiced", so one work order
        /// can match more than one choice.
        /// </summary>
        private void Initialize()
        {
            this.comboBoxStatus.BeginUpdate();

            this.comboBoxStatus.Items.Clear();

            // The combo shows groups in the order of the Items.Add calls: Not Scheduled, In
            // Production, Finished not shipped, Shipped, Invoiced.
            WrappedStatus unscheduledStatus = new WrappedStatus("Not Scheduled");
            unscheduledStatus.StatusValues.Add(ScheduledStatus.None);
            unscheduledStatus.StatusValues.Add(ScheduledStatus.UnScheduled);
            this.comboBoxStatus.Items.Add(unscheduledStatus);

            WrappedStatus productionStatus = new WrappedStatus("In Production");
            productionStatus.StatusValues.Add(ScheduledStatus.Scheduled);
            productionStatus.StatusValues.Add(ScheduledStatus.InProduction);
            this.comboBoxStatus.Items.Add(productionStatus);

            WrappedStatus finishedStatus = new WrappedStatus("Finished, not shipped");
            finishedStatus.StatusValues.Add(ScheduledStatus.ProductionComplete);
            this.comboBoxStatus.Items.Add(finishedStatus);

            finishedStatus = new WrappedStatus("Finished");
            finishedStatus.StatusValues.Add(ScheduledStatus.ProductionComplete);
            finishedStatus.StatusValues.Add(ScheduledStatus.Shipped);
            finishedStatus.StatusValues.Add(ScheduledStatus.Closed);

            WrappedStatus shippedStatus = new WrappedStatus("Shipped");
            shippedStatus.StatusValues.Add(ScheduledStatus.Shipped);
            shippedStatus.StatusValues.Add(ScheduledStatus.Closed);
            this.comboBoxStatus.Items.Add(shippedStatus);

            WrappedStatus invoicedStatus = new WrappedStatus("Invoiced");
            invoicedStatus.StatusValues.Add(ScheduledStatus.Closed);
            this.comboBoxStatus.Items.Add(invoicedStatus);

            this.comboBoxStatus.EndUpdate();
            // Set after EndUpdate. This assignment fires comboBoxStatus_SelectedIndexChanged, so
            // the label text for the first group is built during construction.
            this.comboBoxStatus.SelectedIndex = 0;

            return;
        }

        #region Component Designer generated code
        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.comboBoxStatus = new System.Windows.Forms.ComboBox();
            this.label1 = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // comboBoxStatus
            // 
            this.comboBoxStatus.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right));
            this.comboBoxStatus.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxStatus.Location = new System.Drawing.Point(8, 16);
            this.comboBoxStatus.Name = "comboBoxStatus";
            this.comboBoxStatus.Size = new System.Drawing.Size(244, 21);
            this.comboBoxStatus.TabIndex = 0;
            this.comboBoxStatus.SelectedIndexChanged += new System.EventHandler(this.comboBoxStatus_SelectedIndexChanged);
            // 
            // label1
            // 
            this.label1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.label1.Location = new System.Drawing.Point(8, 44);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(244, 56);
            this.label1.TabIndex = 1;
            this.label1.Text = "label1";
            // 
            // StatusReportBasicControl
            // 
            this.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                             this.label1,
                                                             this.comboBoxStatus});
            this.Name = "StatusReportBasicControl";
            this.Size = new System.Drawing.Size(260, 104);
            this.ResumeLayout(false);

        }
        #endregion

        /// <summary>
        /// A display name paired with the ScheduledStatus values it stands for. The combo shows
        /// ToString, so the user sees the name.
        /// </summary>
        public class WrappedStatus
        {
            private string m_sName;
            private List<ScheduledStatus> m_oStatusValues;

            public WrappedStatus(string Name)
            {
                this.m_sName = Name;
                this.m_oStatusValues = new List<ScheduledStatus>();
            }

            public List<ScheduledStatus> StatusValues
            {
                get { return this.m_oStatusValues; }
                // The setter swaps in a new list object. Code holding the old list no longer sees
                // this group's values.
                set { this.m_oStatusValues = value; }
            }

            public override string ToString()
            {
                return this.m_sName;
            }
        }

        /// <summary>
        /// Rebuilds the label by joining the group's status names with commas. Example: "Shipped"
        /// gives "Finds all work orders with status of Shipped, Closed".
        /// </summary>
        private void comboBoxStatus_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            WrappedStatus status = (WrappedStatus)comboBoxStatus.SelectedItem;
            label1.Text = "Finds all work orders with status of ";
            for (int i = 0; i < status.StatusValues.Count; i++)
            {
                label1.Text += status.StatusValues[i].ToString();
                // Leaves out the separator after the last value, so the text has no trailing
                // comma.
                if (i < status.StatusValues.Count - 1)
                    label1.Text += ", ";
            }

            // Clear the results of what's currently displayed, because the data we're
            // looking for is changing
            if (this.ClearResults != null)
                this.ClearResults();

            return;
        }
    }
}
