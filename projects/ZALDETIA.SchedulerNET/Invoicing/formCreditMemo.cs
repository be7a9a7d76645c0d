/*
 * Lets the user pick which credit memos to apply to one invoice. Initialize loads the memos
 * already attached to the invoice plus the client's unused memos for the invoice's sales order. It
 * lists them as one checkbox row each and pre-checks those the invoice already carries. The caller
 * sets TempTotal to the amount due before the user confirms. OK then adds up the checked amounts,
 * refuses totals above TempTotal, and otherwise replaces the invoice's memo collection with the
 * checked ones. Each row keeps its memo object in Tag, so OK reads amounts from the data rather
 * than from the displayed text.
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
    ///     Summary description for formCreditMemo.
    /// </summary>
    public class formCreditMemo : Form
    {
        private const string HELP_FILE_NAME = "CalnoVio.chm";

        private const string HELP_FILE_TOPIC =
            "CalnoVio/Invoicing_Module/Apply_Credit_Memo.htm";

        private readonly HelpProvider hpHelpProvider;

        private Button btnCancel;
        private Button btnOK;
        private ColumnHeader chAmount;
        private ColumnHeader chCreditMemoType;

        private ColumnHeader chDate;
        private ColumnHeader chDescription;
        private ColumnHeader chEnteredBy;
        private ColumnHeader chOrderNumber;

        /// <summary>
        ///     Required designer variable.
        /// </summary>
        private Container components;

        private BaseDataAccess m_oDataAccess;

        /// <summary>
        /// Invoice passed to the constructor. OK writes the chosen memos straight back into it, so
        /// the caller sees the change through the same object.
        /// </summary>
        private TormeVex.Invoicing.Invoice m_oInvoice;
        /// <summary>
        /// Attached memos followed by unused ones, in the order their rows are shown.
        /// </summary>
        private TormeVex.Invoicing.CreditMemoItemCollection
            m_oCreditMemoList;

        /// <summary>
        /// Upper limit for the checked total. If it is left at 0, any positive credit is refused.
        /// </summary>
        private double m_fTempTotal;

        private ListView lvCredits;

        public formCreditMemo(TormeVex.Invoicing.Invoice invoice)
        {
            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();

            hpHelpProvider = new HelpProvider();
            HelpButton = true;

            hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
            hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
            hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
            hpHelpProvider.SetShowHelp(this, true);
            m_oInvoice = invoice;
        }

        /// <summary>
        ///     Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null) components.Dispose();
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
            lvCredits = new ListView();
            chOrderNumber = new ColumnHeader();
            chCreditMemoType = new ColumnHeader();
            chAmount = new ColumnHeader();
            chDescription = new ColumnHeader();
            chDate = new ColumnHeader();
            chEnteredBy = new ColumnHeader();
            btnOK = new Button();
            btnCancel = new Button();
            SuspendLayout();
            // 
            // lvCredits
            // 
            lvCredits.CheckBoxes = true;
            lvCredits.Columns.AddRange(new[] {
            chOrderNumber,
            chCreditMemoType,
            chAmount,
            chDescription,
            chDate,
            chEnteredBy});
            lvCredits.FullRowSelect = true;
            lvCredits.Location = new Point(8, 8);
            lvCredits.MultiSelect = false;
            lvCredits.Name = "lvCredits";
            lvCredits.Size = new Size(600, 192);
            lvCredits.TabIndex = 0;
            lvCredits.UseCompatibleStateImageBehavior = false;
            lvCredits.View = System.Windows.Forms.View.Details;
            // 
            // chOrderNumber
            // 
            chOrderNumber.Text = "Order Number";
            chOrderNumber.Width = 80;
            // 
            // chCreditMemoType
            // 
            chCreditMemoType.Text = "Credit Memo Type";
            chCreditMemoType.Width = 100;
            // 
            // chAmount
            // 
            chAmount.Text = "Amount";
            // 
            // chDescription
            // 
            chDescription.Text = "Description";
            chDescription.Width = 180;
            // 
            // chDate
            // 
            chDate.Text = "Date";
            // 
            // chEnteredBy
            // 
            chEnteredBy.Text = "Entered By";
            chEnteredBy.Width = 100;
            // 
            // btnOK
            // 
            btnOK.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            btnOK.DialogResult = DialogResult.OK;
            btnOK.Location = new Point(456, 216);
            btnOK.Name = "btnOK";
            btnOK.Size = new Size(75, 23);
            btnOK.TabIndex = 1;
            btnOK.Text = "OK";
            btnOK.Click += new EventHandler(btnOK_Click);
            // 
            // btnCancel
            // 
            btnCancel.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            btnCancel.DialogResult = DialogResult.Cancel;
            btnCancel.Location = new Point(536, 216);
            btnCancel.Name = "btnCancel";
            btnCancel.Size = new Size(75, 23);
            btnCancel.TabIndex = 2;
            btnCancel.Text = "Cancel";
            btnCancel.Click += new EventHandler(btnCancel_Click);
            // 
            // formCreditMemo
            // 
            AcceptButton = btnOK;
            AutoScaleDimensions = new SizeF(6F, 13F);
            AutoScaleMode = AutoScaleMode.Font;
            CancelButton = btnCancel;
            ClientSize = new Size(618, 246);
            Controls.Add(btnCancel);
            Controls.Add(btnOK);
            Controls.Add(lvCredits);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "formCreditMemo";
            StartPosition = FormStartPosition.CenterParent;
            Text = "Apply Credit Memo";
            ResumeLayout(false);
        }

        #endregion

        #region property

        public double TempTotal
        {
            get => m_fTempTotal;
            set => m_fTempTotal = value;
        }

        #endregion

        /// <summary>
        /// Must be called after construction and before showing, because the list view is filled
        /// here.
        /// </summary>
        public void Initialize(BaseDataAccess dataAccess, SchedulerConfiguration config)
        {
            m_oDataAccess = dataAccess;
            InitializeListView();
        }

        private void InitializeListView()
        {
            TormeVex.Invoicing.CreditMemoItemCollection oUnappliedCredits;

            m_oCreditMemoList = m_oDataAccess.GetCreditMemosForInvoice(m_oInvoice.InvoiceID, string.Empty);
            oUnappliedCredits = m_oDataAccess.GetUnusedCreditMemosForClient(m_oInvoice.ClientID, m_oInvoice.SalesOrderNumber);

            if (oUnappliedCredits != null && oUnappliedCredits.Count > 0)
            {
                // Unused memos go after the attached ones. If the invoice has none attached, the
                // unused collection is used on its own.
                if (m_oCreditMemoList != null)
                    m_oCreditMemoList.AddRange(oUnappliedCredits);
                else
                    m_oCreditMemoList = oUnappliedCredits;
            }

            if (m_oCreditMemoList != null)
            {
                for(int intCounter = 0; intCounter < m_oCreditMemoList.Count; intCounter++)
                {
                    ListViewItem oItem = new ListViewItem(new string[]{m_oCreditMemoList[intCounter].OrderNumber,
                                                                           m_oCreditMemoList[intCounter].CreditMemoTypeName,
                                                                           m_oCreditMemoList[intCounter].Amount.ToString(),
                                                                           m_oCreditMemoList[intCounter].Description,
                                                                           m_oCreditMemoList[intCounter].DateEntered.ToShortDateString(),
                                                                           m_oCreditMemoList[intCounter].EnteredByName});

                    oItem.Tag = m_oCreditMemoList[intCounter];
                    lvCredits.Items.Add(oItem);

                    // Row intCounter is the one just added, because rows are appended one per memo
                    // in list order. A memo already on the invoice starts checked.
                    for (int intCount = 0; intCount < m_oInvoice.CreditMemos.Count; intCount++)
                    {
                        if (m_oInvoice.CreditMemos[intCount].CreditMemoID == m_oCreditMemoList[intCounter].CreditMemoID)
                        {
                            lvCredits.Items[intCounter].Checked = true;
                            break;
                        }
                    }
                }
            }
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            TormeVex.Invoicing.CreditMemoItemCollection oList = new TormeVex.Invoicing.CreditMemoItemCollection();
            double fAmount = 0;

            if (lvCredits.Items.Count > 0)
            {
                for (int intCounter = 0; intCounter < lvCredits.Items.Count; intCounter++)
                {
                    if (lvCredits.Items[intCounter].Checked)
                    {
                        TormeVex.Invoicing.CreditMemoItem oCredit = (TormeVex.Invoicing.CreditMemoItem)lvCredits.Items[intCounter].Tag;

                        fAmount += oCredit.Amount;
                        oList.Add(oCredit);
                    }
                }
            }

            // Equal totals pass. For example, TempTotal 100 with checked amounts 60 and 50 sums to
            // 110 and is refused, while 60 and 40 is accepted.
            if (fAmount > m_fTempTotal)
            {
                TormeVex.ZALDETIABox.Show("The credit amount is larger than the total due.", "Too much credit", MessageBoxButtons.OK);
                // Clearing DialogResult keeps the dialog open, since the OK button's own
                // DialogResult would otherwise close it.
                DialogResult = DialogResult.None;
                return;
            }

            // The invoice gets a new collection holding only the checked memos, which is empty
            // when nothing is checked.
            m_oInvoice.CreditMemos = oList;
        }

        /// <summary>
        /// Nothing to do here: the button's DialogResult closes the dialog and the invoice is left
        /// untouched.
        /// </summary>
        private void btnCancel_Click(object sender, EventArgs e)
        {}
    }
}
