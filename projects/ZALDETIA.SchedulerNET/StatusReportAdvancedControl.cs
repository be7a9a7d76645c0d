/*
 * A status filter for a status report. A combo chooses between searching sales orders and work
 * orders, and a multi-select list shows the status names of the matching enum. Choosing a combo
 * entry stores the search type, raises ClearResults, and reloads the list from QuoteStatus or
 * ScheduledStatus. SelectedStatuses parses the chosen names back into integer values of that same
 * enum, so the list contents and m_eSearchType must stay in step.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Linq;
using System.ComponentModel;
using System.Drawing;

using TormeVex;
using TormeVex.Quotation;
using TormeVex.Scheduling;

namespace ZALDETIA.SchedulerNET
{
    public delegate void OnClearResultsHandler();

    public enum SearchType { SalesOrder, WorkOrder }

    public class StatusReportAdvancedControl : System.Windows.Forms.UserControl
    {
        /// <summary>
        /// This event also fires from the constructor, before any handler can be attached, which is
        /// why it is null-checked before raising.
        /// </summary>
        public event OnClearResultsHandler ClearResults;

        private SearchType m_eSearchType;

        private System.Windows.Forms.ComboBox comboBoxType;
        private System.Windows.Forms.ListBox listStatus;
        private System.Windows.Forms.ListBox listWOStatus;
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.Panel panel2;
        private System.ComponentModel.Container components = null;

        public StatusReportAdvancedControl()
        {
            this.InitializeComponent();

            // Moving from no selection to index 0 fires comboBoxType_SelectedIndexChanged. That
            // handler is what first fills listStatus; without this line the list stays empty.
            this.comboBoxType.SelectedIndex = 0;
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

        public SearchType SelectedSearchType
        {
            // Relies on the combo's item order matching the enum: index 0 is SalesOrder and index
            // 1 is WorkOrder.
            get { return (SearchType)this.comboBoxType.SelectedIndex; }
        }

        /// <summary>
        /// The values of the selected status names (a list position is no value once a status has
        /// two names). With nothing selected the list is empty.
        /// </summary>
        public List<int> SelectedStatuses
        {
            get
            {
                List<int> statusList = new List<int>();
                // Each selected name is parsed with the enum that LoadStatuses used, chosen by
                // m_eSearchType, and then converted to its integer value.
                foreach (int status in this.listStatus.SelectedIndices)
                    statusList.Add(Convert.ToInt32(Enum.Parse(m_eSearchType == SearchType.SalesOrder ? typeof(QuoteStatus) : typeof(ScheduledStatus), (string)this.listStatus.Items[status])));

                return statusList;
            }
        }

        #region Component Designer generated code
        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.comboBoxType = new System.Windows.Forms.ComboBox();
            this.listStatus = new System.Windows.Forms.ListBox();
            this.listWOStatus = new System.Windows.Forms.ListBox();
            this.panel1 = new System.Windows.Forms.Panel();
            this.panel2 = new System.Windows.Forms.Panel();
            this.panel1.SuspendLayout();
            this.panel2.SuspendLayout();
            this.SuspendLayout();
            // 
            // comboBoxType
            // 
            this.comboBoxType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxType.Items.AddRange(new object[] {
                                                              "Sales Orders (Quotes)",
                                                              "Work Orders (Line Items)"});
            this.comboBoxType.Location = new System.Drawing.Point(16, 4);
            this.comboBoxType.Name = "comboBoxType";
            this.comboBoxType.Size = new System.Drawing.Size(216, 21);
            this.comboBoxType.TabIndex = 5;
            this.comboBoxType.SelectedIndexChanged += new System.EventHandler(this.comboBoxType_SelectedIndexChanged);
            // 
            // listStatus
            // 
            this.listStatus.Dock = System.Windows.Forms.DockStyle.Fill;
            this.listStatus.Name = "listStatus";
            this.listStatus.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended;
            this.listStatus.Size = new System.Drawing.Size(260, 251);
            this.listStatus.TabIndex = 4;
            // 
            // listWOStatus
            // 
            this.listWOStatus.Dock = System.Windows.Forms.DockStyle.Fill;
            this.listWOStatus.Name = "listWOStatus";
            this.listWOStatus.Size = new System.Drawing.Size(260, 251);
            this.listWOStatus.TabIndex = 6;
            // 
            // panel1
            // 
            this.panel1.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                  this.comboBoxType});
            this.panel1.Dock = System.Windows.Forms.DockStyle.Top;
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(260, 32);
            this.panel1.TabIndex = 7;
            // 
            // panel2
            // 
            this.panel2.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                  this.listStatus,
                                                                                  this.listWOStatus});
            this.panel2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panel2.Location = new System.Drawing.Point(0, 32);
            this.panel2.Name = "panel2";
            this.panel2.Size = new System.Drawing.Size(260, 252);
            this.panel2.TabIndex = 8;
            // 
            // StatusReportAdvancedControl
            // 
            this.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                          this.panel2,
                                                                          this.panel1});
            this.Name = "StatusReportAdvancedControl";
            this.Size = new System.Drawing.Size(260, 284);
            this.panel1.ResumeLayout(false);
            this.panel2.ResumeLayout(false);
            this.ResumeLayout(false);

        }
        #endregion

        private void LoadStatuses()
        {
            this.listStatus.BeginUpdate();
            this.listStatus.Items.Clear();
            
            string[] statusNames = null;
            switch (this.m_eSearchType)
            {
                case SearchType.SalesOrder:
                    // Distinct drops repeated underlying values, so each value adds one name, the
                    // one ToString gives.
                    statusNames = Enum.GetValues(typeof(QuoteStatus)).Cast<QuoteStatus>().Distinct().Select(s => s.ToString()).ToArray();
                    break;
                case SearchType.WorkOrder:
                    statusNames = Enum.GetValues(typeof(ScheduledStatus)).Cast<ScheduledStatus>().Distinct().Select(s => s.ToString()).ToArray();
                    break;
            }

            foreach (string statusName in statusNames)
                this.listStatus.Items.Add(statusName);

            this.listStatus.EndUpdate();

            return;
        }

        private void comboBoxType_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            // Stored before LoadStatuses runs, because LoadStatuses and SelectedStatuses both pick
            // their enum from this field.
            this.m_eSearchType = (SearchType)this.comboBoxType.SelectedIndex;

            // Clear the results of what's currently displayed, because the data we're
            // looking for is changing
            if (this.ClearResults != null)
                this.ClearResults();

            this.LoadStatuses();
        }
    }
}
