/*
 * A user control that collects client search criteria and passes them to whatever delegate is
 * stored in searchEvent. Initialize must run first: it stores the data access object, selects the
 * first search choice and binds the credit memo type list to a table from that object. Clicking
 * Search casts the chosen search option to a filter type and builds a four-slot string array. When
 * advanced search is off, the slots keep their wildcard and empty-Guid defaults; when it is on,
 * each filled-in field replaces its default. Any exception raised while searching, including one
 * from the subscriber, is shown in an error dialog.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Data;
using ZALDETIA.Errorhandler;
using TormeVex;

namespace ZALDETIA.SchedulerNET.Invoicing
{
    /// <summary>
    /// Summary description for ClientSearchControl.
    /// </summary>
    public class ClientSearchControl : UserControl
    {
        #region Class Constructors and Destructors
        /// <summary>
        /// Returns the larger of MinimumSize.Width and the right edge of the Advanced button, e.g.
        /// max(407, 309 + 77 = 386) gives 407 with the designer values.
        /// </summary>
        public int MinWidth
        {
            get
            {
                int x = chkAdvancedSearch.Location.X + chkAdvancedSearch.Width;
                if (MinimumSize.Width > x)
                    return MinimumSize.Width;
                return x;
            }
        }

        public ClientSearchControl()
        {
            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();
        }
        #endregion

        #region Data Accessor Members
        private BaseDataAccess m_oDataAccess;
        #endregion

        #region Handler Members
        public ClientSearchEventHandler searchEvent;
        #endregion

        #region Event Handlers

        private void btnSearch_Click(System.Object sender, System.EventArgs e)
        {
            try
            {
                if (searchEvent != null)
                {
                    // The index is cast directly, so the order of items in cbSearchChoices must
                    // match the order of the enum values.
                    SearchClientFilterType type = (SearchClientFilterType)cbSearchChoices.SelectedIndex;

                    // Array of strings ordered by: ClientID, ClientName, SalesOrder, CreditMemoID
                    String[] sa = new String[] { "*", "*", "*", Guid.Empty.ToString() };
                    // if using advanced search reset paramaters array
                    if (chkAdvancedSearch.Checked)
                    {
                        // An empty box keeps the "*" wildcard; text that is only spaces is not
                        // empty and is still sanitized and sent.
                        if (tbClientID.Text != string.Empty)
                            sa[0] = SQLHelper.MakeSQLStatementSafeNoQuotes(tbClientID.Text);

                        if (tbClientName.Text != string.Empty)
                            sa[1] = SQLHelper.MakeSQLStatementSafeQuotesAllowed(tbClientName.Text);

                        if (tbSONumber.Text != string.Empty)
                            sa[2] = SQLHelper.MakeSQLStatementSafeNoQuotes(tbSONumber.Text);

                        // The selected ID replaces the default only when its string differs from
                        // the empty Guid's string.
                        if (System.Convert.ToString(comboCreditMemoType.SelectedValue) != Guid.Empty.ToString())
                            sa[3] = comboCreditMemoType.SelectedValue.ToString();
                    }

                    // The sender passed on is the Search button, not this control.
                    searchEvent(sender, type, sa, e);
                }
            }
            catch (System.Exception ex)
            {
                ErrorHandler err = new ErrorHandler(ex);
                err.ShowDialog();
                err.Dispose();
            }
        }

        private void chkAdvancedSearch_CheckedChanged(object sender, System.EventArgs e)
        {
            // Hiding the panel does not clear its fields; the search ignores them only because it
            // checks chkAdvancedSearch.Checked.
            panel_lower.Visible = chkAdvancedSearch.Checked;
        }
        #endregion

        #region Control Members
        private System.Windows.Forms.Panel panel_base;
        private System.Windows.Forms.Panel panel_lower;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.TextBox tbClientID;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.TextBox tbClientName;
        private System.Windows.Forms.Panel panel_upper;
        private System.Windows.Forms.CheckBox chkAdvancedSearch;
        private System.Windows.Forms.ComboBox cbSearchChoices;
        private System.Windows.Forms.Label label9;
        private System.Windows.Forms.Button btnSearch;

        /// <summary>
        /// Returns trimmed text whether or not advanced search is on, while the search array gets
        /// the untrimmed, sanitized text.
        /// </summary>
        public string SalesOrder
        {
            get { return tbSONumber.Text.Trim(); }
        }
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.TextBox tbSONumber;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.ComboBox comboCreditMemoType;
        #endregion

        #region Designer Members
        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code
        //Required designer variable.
        private System.ComponentModel.Container components = null;
        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.panel_base = new System.Windows.Forms.Panel();
            this.panel_lower = new System.Windows.Forms.Panel();
            this.comboCreditMemoType = new System.Windows.Forms.ComboBox();
            this.label2 = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            this.tbSONumber = new System.Windows.Forms.TextBox();
            this.label4 = new System.Windows.Forms.Label();
            this.tbClientID = new System.Windows.Forms.TextBox();
            this.label3 = new System.Windows.Forms.Label();
            this.tbClientName = new System.Windows.Forms.TextBox();
            this.panel_upper = new System.Windows.Forms.Panel();
            this.chkAdvancedSearch = new System.Windows.Forms.CheckBox();
            this.cbSearchChoices = new System.Windows.Forms.ComboBox();
            this.label9 = new System.Windows.Forms.Label();
            this.btnSearch = new System.Windows.Forms.Button();
            this.panel_base.SuspendLayout();
            this.panel_lower.SuspendLayout();
            this.panel_upper.SuspendLayout();
            this.SuspendLayout();
            // 
            // panel_base
            // 
            this.panel_base.AutoScroll = true;
            this.panel_base.Controls.Add(this.panel_lower);
            this.panel_base.Controls.Add(this.panel_upper);
            this.panel_base.Location = new System.Drawing.Point(0, 0);
            this.panel_base.Name = "panel_base";
            this.panel_base.Size = new System.Drawing.Size(395, 248);
            this.panel_base.TabIndex = 23;
            // 
            // panel_lower
            // 
            this.panel_lower.Controls.Add(this.comboCreditMemoType);
            this.panel_lower.Controls.Add(this.label2);
            this.panel_lower.Controls.Add(this.label1);
            this.panel_lower.Controls.Add(this.tbSONumber);
            this.panel_lower.Controls.Add(this.label4);
            this.panel_lower.Controls.Add(this.tbClientID);
            this.panel_lower.Controls.Add(this.label3);
            this.panel_lower.Controls.Add(this.tbClientName);
            this.panel_lower.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.panel_lower.Location = new System.Drawing.Point(0, 87);
            this.panel_lower.Name = "panel_lower";
            this.panel_lower.Size = new System.Drawing.Size(395, 161);
            this.panel_lower.TabIndex = 20;
            this.panel_lower.Visible = false;
            // 
            // comboCreditMemoType
            // 
            this.comboCreditMemoType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboCreditMemoType.Items.AddRange(new object[] {
            "All Clients",
            "Clients with Credit Memos",
            "Clients with Issueable Credit Memos"});
            this.comboCreditMemoType.Location = new System.Drawing.Point(117, 80);
            this.comboCreditMemoType.Name = "comboCreditMemoType";
            this.comboCreditMemoType.Size = new System.Drawing.Size(269, 21);
            this.comboCreditMemoType.TabIndex = 11;
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Location = new System.Drawing.Point(8, 83);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(91, 13);
            this.label2.TabIndex = 10;
            this.label2.Text = "Credit memo type:";
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(8, 59);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(101, 13);
            this.label1.TabIndex = 8;
            this.label1.Text = "Sales order number:";
            // 
            // tbSONumber
            // 
            this.tbSONumber.Location = new System.Drawing.Point(117, 56);
            this.tbSONumber.Name = "tbSONumber";
            this.tbSONumber.Size = new System.Drawing.Size(269, 20);
            this.tbSONumber.TabIndex = 9;
            // 
            // label4
            // 
            this.label4.AutoSize = true;
            this.label4.Location = new System.Drawing.Point(8, 35);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(65, 13);
            this.label4.TabIndex = 6;
            this.label4.Text = "Client name:";
            // 
            // tbClientID
            // 
            this.tbClientID.Location = new System.Drawing.Point(117, 8);
            this.tbClientID.Name = "tbClientID";
            this.tbClientID.Size = new System.Drawing.Size(269, 20);
            this.tbClientID.TabIndex = 5;
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Location = new System.Drawing.Point(8, 11);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(50, 13);
            this.label3.TabIndex = 4;
            this.label3.Text = "Client ID:";
            // 
            // tbClientName
            // 
            this.tbClientName.Location = new System.Drawing.Point(117, 32);
            this.tbClientName.Name = "tbClientName";
            this.tbClientName.Size = new System.Drawing.Size(269, 20);
            this.tbClientName.TabIndex = 7;
            // 
            // panel_upper
            // 
            this.panel_upper.Controls.Add(this.chkAdvancedSearch);
            this.panel_upper.Controls.Add(this.cbSearchChoices);
            this.panel_upper.Controls.Add(this.label9);
            this.panel_upper.Controls.Add(this.btnSearch);
            this.panel_upper.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panel_upper.Location = new System.Drawing.Point(0, 0);
            this.panel_upper.Name = "panel_upper";
            this.panel_upper.Size = new System.Drawing.Size(395, 248);
            this.panel_upper.TabIndex = 21;
            // 
            // chkAdvancedSearch
            // 
            this.chkAdvancedSearch.Appearance = System.Windows.Forms.Appearance.Button;
            this.chkAdvancedSearch.Location = new System.Drawing.Point(309, 41);
            this.chkAdvancedSearch.Name = "chkAdvancedSearch";
            this.chkAdvancedSearch.Size = new System.Drawing.Size(77, 22);
            this.chkAdvancedSearch.TabIndex = 3;
            this.chkAdvancedSearch.Text = "Advanced";
            this.chkAdvancedSearch.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            this.chkAdvancedSearch.CheckedChanged += new System.EventHandler(this.chkAdvancedSearch_CheckedChanged);
            // 
            // cbSearchChoices
            // 
            this.cbSearchChoices.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbSearchChoices.Items.AddRange(new object[] {
            "Clients with Issueable Credit Memos",
            "Clients with Non Issueable Credit Memos"});
            this.cbSearchChoices.Location = new System.Drawing.Point(11, 42);
            this.cbSearchChoices.Name = "cbSearchChoices";
            this.cbSearchChoices.Size = new System.Drawing.Size(205, 21);
            this.cbSearchChoices.TabIndex = 1;
            // 
            // label9
            // 
            this.label9.Location = new System.Drawing.Point(64, 16);
            this.label9.Name = "label9";
            this.label9.Size = new System.Drawing.Size(152, 23);
            this.label9.TabIndex = 0;
            this.label9.Text = "Search for Clients:";
            this.label9.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // btnSearch
            // 
            this.btnSearch.Location = new System.Drawing.Point(233, 41);
            this.btnSearch.Name = "btnSearch";
            this.btnSearch.Size = new System.Drawing.Size(72, 22);
            this.btnSearch.TabIndex = 2;
            this.btnSearch.Text = "Search";
            this.btnSearch.Click += new System.EventHandler(this.btnSearch_Click);
            // 
            // ClientSearchControl
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit;
            this.AutoScroll = true;
            this.BackColor = System.Drawing.SystemColors.ControlLightLight;
            this.Controls.Add(this.panel_base);
            this.MinimumSize = new System.Drawing.Size(407, 0);
            this.Name = "ClientSearchControl";
            this.Size = new System.Drawing.Size(407, 260);
            this.panel_base.ResumeLayout(false);
            this.panel_lower.ResumeLayout(false);
            this.panel_lower.PerformLayout();
            this.panel_upper.ResumeLayout(false);
            this.ResumeLayout(false);

        }
        #endregion
        #endregion

        #region Core Members
        /// <summary>
        /// The data access object must be stored before GetAllCreditMemoType, which reads it.
        /// </summary>
        public void Initialize(BaseDataAccess dataAccess, SchedulerConfiguration config)
        {
            m_oDataAccess = dataAccess;

            cbSearchChoices.SelectedIndex = 0;

            GetAllCreditMemoType();
        }
        #endregion

        #region Data Functions
        private void GetAllCreditMemoType()
        {
            DataTable creditMemoTypeTable = m_oDataAccess.GetAllCreditMemoType();
            // The bound table needs "ID" and "Name" columns; the search compares the selected "ID"
            // value against the empty Guid's string.
            comboCreditMemoType.ValueMember = "ID";
            comboCreditMemoType.DisplayMember = "Name";
            comboCreditMemoType.DataSource = creditMemoTypeTable;
        }
        #endregion
    }
}
