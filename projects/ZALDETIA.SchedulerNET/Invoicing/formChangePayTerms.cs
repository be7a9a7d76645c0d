/*
 * Shows a read-only dialog for choosing pay terms. Initialize stores the data access object,
 * blanks the labels and fills the drop-down: first a "No Pay Terms" entry, then each returned pay
 * terms record that has a code, preselecting the one whose code matches the value passed in.
 * Picking an entry copies its fields into the labels and makes it the current selection. OK
 * publishes the current entry's code and terms through the properties, and the caption help button
 * opens a fixed topic in the help file.
 */
#region

using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

#endregion

namespace ZALDETIA.SchedulerNET.Invoicing
{
    /// <summary>
    ///     Summary description for formChangePayTerms.
    /// </summary>
    public class formChangePayTerms : Form
    {
        private const string HELP_FILE_NAME = "CalnoVio.chm";

        private const string HELP_FILE_TOPIC =
            "CalnoVio/Invoicing_Module/Pay_Terms_Form.htm";

        private readonly HelpProvider hpHelpProvider;

        private Button btnCancel;
        private Button btnOK;

        private ComboBox cbCode;

        /// <summary>
        ///     Required designer variable.
        /// </summary>
        private Container components;

        private BaseDataAccess m_oDataAccess;

        /// <summary>
        /// Current selection. It starts as a bare object holding only the incoming code and is
        /// replaced by a list entry when one matches or the user picks one.
        /// </summary>
        private PayTerms m_oCurrentPayTerms;
        private System.Collections.Generic.List<PayTerms> m_oPayTermsList;
        /// <summary>
        /// Set only by the OK handler, so it stays null until OK is clicked.
        /// </summary>
        private string m_sPayTermsCode;
        private string m_sTerms;
        private Label label1;
        private Label label2;
        private Label label4;
        private Label label5;
        private Label label6;
        private Label label7;
        private Label label8;
        private Label lblTerms;
        private Label lblAbbreviation;
        private Label lblDiscountPercent;
        private Label lblDiscountDay;
        private Label lblNotes;
        private Label lblInvoiceDay;

        public formChangePayTerms()
        {
            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();

            hpHelpProvider = new HelpProvider();
            // The caption help button only appears because MaximizeBox and MinimizeBox are both
            // false in the designer.
            HelpButton = true;

            hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
            hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
            hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
            hpHelpProvider.SetShowHelp(this, true);
        }

        /// <summary>
        ///     Clean up any resources being used.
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

        #region windows

        /// <summary>
        ///     Required method for Designer support - do not modify
        ///     the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            cbCode = new ComboBox();
            label1 = new Label();
            label2 = new Label();
            lblTerms = new Label();
            label4 = new Label();
            label5 = new Label();
            label6 = new Label();
            label7 = new Label();
            label8 = new Label();
            lblAbbreviation = new Label();
            lblDiscountPercent = new Label();
            lblDiscountDay = new Label();
            lblNotes = new Label();
            btnOK = new Button();
            lblInvoiceDay = new Label();
            btnCancel = new Button();
            SuspendLayout();
            // 
            // cbCode
            // 
            cbCode.DropDownStyle = ComboBoxStyle.DropDownList;
            cbCode.Location = new Point(144, 16);
            cbCode.Name = "cbCode";
            cbCode.Size = new Size(121, 21);
            cbCode.TabIndex = 0;
            cbCode.SelectionChangeCommitted += new EventHandler(cbCode_SelectionChangeCommitted);
            // 
            // label1
            // 
            label1.Location = new Point(24, 16);
            label1.Name = "label1";
            label1.Size = new Size(100, 23);
            label1.TabIndex = 1;
            label1.Text = "Code:";
            // 
            // label2
            // 
            label2.Location = new Point(24, 42);
            label2.Name = "label2";
            label2.Size = new Size(100, 23);
            label2.TabIndex = 2;
            label2.Text = "Terms:";
            // 
            // lblTerms
            // 
            lblTerms.Location = new Point(144, 42);
            lblTerms.Name = "lblTerms";
            lblTerms.Size = new Size(120, 56);
            lblTerms.TabIndex = 3;
            // 
            // label4
            // 
            label4.Location = new Point(24, 98);
            label4.Name = "label4";
            label4.Size = new Size(100, 23);
            label4.TabIndex = 4;
            label4.Text = "Abbreviation:";
            // 
            // label5
            // 
            label5.Location = new Point(24, 122);
            label5.Name = "label5";
            label5.Size = new Size(100, 23);
            label5.TabIndex = 5;
            label5.Text = "Discount Percent:";
            // 
            // label6
            // 
            label6.Location = new Point(24, 146);
            label6.Name = "label6";
            label6.Size = new Size(100, 23);
            label6.TabIndex = 6;
            label6.Text = "Discount Day:";
            // 
            // label7
            // 
            label7.Location = new Point(24, 170);
            label7.Name = "label7";
            label7.Size = new Size(100, 23);
            label7.TabIndex = 7;
            label7.Text = "Invoice Day:";
            // 
            // label8
            // 
            label8.Location = new Point(24, 194);
            label8.Name = "label8";
            label8.Size = new Size(100, 23);
            label8.TabIndex = 8;
            label8.Text = "Notes";
            // 
            // lblAbbreviation
            // 
            lblAbbreviation.Location = new Point(144, 98);
            lblAbbreviation.Name = "lblAbbreviation";
            lblAbbreviation.Size = new Size(120, 24);
            lblAbbreviation.TabIndex = 9;
            // 
            // lblDiscountPercent
            // 
            lblDiscountPercent.Location = new Point(144, 122);
            lblDiscountPercent.Name = "lblDiscountPercent";
            lblDiscountPercent.Size = new Size(120, 24);
            lblDiscountPercent.TabIndex = 10;
            // 
            // lblDiscountDay
            // 
            lblDiscountDay.Location = new Point(144, 146);
            lblDiscountDay.Name = "lblDiscountDay";
            lblDiscountDay.Size = new Size(120, 24);
            lblDiscountDay.TabIndex = 11;
            // 
            // lblNotes
            // 
            lblNotes.Location = new Point(144, 194);
            lblNotes.Name = "lblNotes";
            lblNotes.Size = new Size(120, 56);
            lblNotes.TabIndex = 12;
            // 
            // btnOK
            // 
            btnOK.DialogResult = DialogResult.OK;
            btnOK.Location = new Point(112, 266);
            btnOK.Name = "btnOK";
            btnOK.Size = new Size(75, 23);
            btnOK.TabIndex = 13;
            btnOK.Text = "OK";
            btnOK.Click += new EventHandler(btnOK_Click);
            // 
            // lblInvoiceDay
            // 
            lblInvoiceDay.Location = new Point(144, 170);
            lblInvoiceDay.Name = "lblInvoiceDay";
            lblInvoiceDay.Size = new Size(120, 24);
            lblInvoiceDay.TabIndex = 14;
            // 
            // btnCancel
            // 
            btnCancel.DialogResult = DialogResult.Cancel;
            btnCancel.Location = new Point(192, 266);
            btnCancel.Name = "btnCancel";
            btnCancel.Size = new Size(75, 23);
            btnCancel.TabIndex = 15;
            btnCancel.Text = "Cancel";
            btnCancel.Click += new EventHandler(btnCancel_Click);
            // 
            // formChangePayTerms
            // 
            AcceptButton = btnOK;
            AutoScaleDimensions = new SizeF(6F, 13F);
            AutoScaleMode = AutoScaleMode.Font;
            CancelButton = btnCancel;
            ClientSize = new Size(280, 299);
            Controls.Add(btnCancel);
            Controls.Add(lblInvoiceDay);
            Controls.Add(btnOK);
            Controls.Add(lblNotes);
            Controls.Add(lblDiscountDay);
            Controls.Add(lblDiscountPercent);
            Controls.Add(lblAbbreviation);
            Controls.Add(label8);
            Controls.Add(label7);
            Controls.Add(label6);
            Controls.Add(label5);
            Controls.Add(label4);
            Controls.Add(lblTerms);
            Controls.Add(label2);
            Controls.Add(label1);
            Controls.Add(cbCode);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "formChangePayTerms";
            StartPosition = FormStartPosition.CenterParent;
            Text = "Pay Terms";
            ResumeLayout(false);
        }

        #endregion

        #region property

        /// <summary>
        /// Returns the current entry even after Cancel, unlike PayTermsCode and Terms, which only
        /// OK fills.
        /// </summary>
        public PayTerms SelectedPayTerms => m_oCurrentPayTerms;

        public string PayTermsCode => m_sPayTermsCode;

        public string Terms => m_sTerms;

        #endregion

        /// <summary>
        /// Must run before the dialog is shown, because the drop-down and labels stay empty until
        /// it does.
        /// </summary>
        public void Initialize(BaseDataAccess dataAccess, SchedulerConfiguration config, string payTermsCode)
        {
            m_oDataAccess = dataAccess;
            m_oCurrentPayTerms = new PayTerms();
            m_oCurrentPayTerms.Code = payTermsCode;

            InitializeControls();
            InitializeComboBox();
        }

        private void InitializeControls()
        {
            cbCode.Items.Clear();
            lblTerms.Text = "";
            lblAbbreviation.Text = "";
            lblDiscountPercent.Text = "";
            lblDiscountDay.Text = "";
            lblNotes.Text = "";
            lblInvoiceDay.Text = "";
        }

        private void InitializeComboBox()
        {
            var oItem = new PayTerms();
            oItem.Code = "No Pay Terms";
            oItem.Notes = "";
            oItem.Terms = "";
            cbCode.Items.Add(oItem);
            // Index 0 is the placeholder, so list entry i sits at combo index i + 1. Removing
            // null-code entries from the list itself keeps that offset true.
            m_oPayTermsList = m_oDataAccess.GetAllPayTerms();

            if (m_oPayTermsList != null)
            {
                for (int i = 0; i < m_oPayTermsList.Count; i++)
                {
                    // Entries without a code are dropped, and i is stepped back so the element
                    // that slid into position i is still checked. For example, with codes [null,
                    // "N30"], "N30" moves to index 0 and is examined next.
                    if (m_oPayTermsList[i].Code == null)
                    {
                        m_oPayTermsList.RemoveAt(i);
                        i--;
                        continue;
                    }

                    cbCode.Items.Add(m_oPayTermsList[i]);

                    if (m_oCurrentPayTerms.Code == m_oPayTermsList[i].Code)
                    {
                        // Setting SelectedIndex in code does not raise SelectionChangeCommitted,
                        // so the labels are filled here directly.
                        cbCode.SelectedIndex = i + 1;
                        LoadInput(m_oPayTermsList[i]);
                    }
                }
            }
        }

        private void LoadInput(PayTerms pt)
        {
            m_oCurrentPayTerms = pt;
            lblTerms.Text = m_oCurrentPayTerms.Terms;
            lblAbbreviation.Text = m_oCurrentPayTerms.Abbreviation;
            lblDiscountPercent.Text = m_oCurrentPayTerms.DiscountPercent.ToString();
            lblDiscountDay.Text = m_oCurrentPayTerms.DiscountDay.ToString();
            lblNotes.Text = m_oCurrentPayTerms.Notes;
            lblInvoiceDay.Text = m_oCurrentPayTerms.InvoiceDay.ToString();
        }

        /// <summary>
        /// Cancel leaves PayTermsCode and Terms as they were.
        /// </summary>
        private void btnCancel_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.Cancel;
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            // An entry whose ID equals Guid.Empty is reported as no pay terms: a null code and
            // empty terms text.
            if (m_oCurrentPayTerms.ID == Guid.Empty)
            {
                m_sPayTermsCode = null;
                m_sTerms = "";
            }
            else
            {
                m_sPayTermsCode = m_oCurrentPayTerms.Code;
                m_sTerms = m_oCurrentPayTerms.Terms;
            }
            DialogResult = DialogResult.OK;
        }

        /// <summary>
        /// Every drop-down item, the placeholder included, is a PayTerms. This event fires only for
        /// choices the user commits.
        /// </summary>
        private void cbCode_SelectionChangeCommitted(object sender, EventArgs e)
        {
            LoadInput((PayTerms) cbCode.SelectedItem);
        }
    }
}
