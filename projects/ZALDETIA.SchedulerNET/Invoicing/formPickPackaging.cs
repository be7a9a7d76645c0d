/*
 * Lets the user build a list of packaging lines for an invoice and reports their combined price to
 * the caller. Initialize fills the drop-down from a PackagingCollection. Each "Add to list" click
 * appends a row holding name, unit price, quantity and line total. Add and Remove each recompute
 * the total box by summing the text in the last column. TotalPackagingPrice does the same sum when
 * read, so the caller can read it after the dialog closes.
 */
namespace ZALDETIA.SchedulerNET.Invoicing
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Drawing;
    using System.Windows.Forms;

    public class formPickPackaging : Form
    {
        private HelpProvider hpHelpProvider;
        const string HELP_FILE_NAME = "CalnoVio.chm";
        const string HELP_FILE_TOPIC = "CalnoVio/Invoicing_Module/Current_Invoice_Costs_Tab.htm";

        /// <summary>
        /// Set only by Initialize; if it is null, the drop-down stays empty and Add does nothing.
        /// </summary>
        private PackagingCollection m_oPackagings;
        private Button btnOK;
        private Button btnCancel;
        private ComboBox cbPackagings;
        private Label label1;
        private Label lblPackagingPrice;
        private Label label3;
        private ListView lvPackagings;
        private NumericUpDown numQuantity;
        private ColumnHeader chPackagingName;
        private ColumnHeader chPrice;
        private ColumnHeader chQuantity;
        private ColumnHeader chTotalPrice;
        private Button btnAddPackaging;
        private Button btnRemovePackaging;
        private Label label2;
        private TextBox txbTotalCharge;
        private System.ComponentModel.Container components = null;
        public formPickPackaging()
        {
            InitializeComponent();
            hpHelpProvider = new HelpProvider();
            // The help button only appears because InitializeComponent turns off the minimize and
            // maximize boxes.
            HelpButton = true;
            // This will set the Help File
            hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
            hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
            // This tells the provider where you would like it to go on the file
            hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
            // This sets up the Help to show on the Form
            hpHelpProvider.SetShowHelp(this, true);
        }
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
        private void InitializeComponent()
        {
            this.btnOK = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.cbPackagings = new System.Windows.Forms.ComboBox();
            this.label1 = new System.Windows.Forms.Label();
            this.lblPackagingPrice = new System.Windows.Forms.Label();
            this.label3 = new System.Windows.Forms.Label();
            this.lvPackagings = new System.Windows.Forms.ListView();
            this.chPackagingName = new System.Windows.Forms.ColumnHeader();
            this.chPrice = new System.Windows.Forms.ColumnHeader();
            this.chQuantity = new System.Windows.Forms.ColumnHeader();
            this.chTotalPrice = new System.Windows.Forms.ColumnHeader();
            this.numQuantity = new System.Windows.Forms.NumericUpDown();
            this.btnAddPackaging = new System.Windows.Forms.Button();
            this.btnRemovePackaging = new System.Windows.Forms.Button();
            this.label2 = new System.Windows.Forms.Label();
            this.txbTotalCharge = new System.Windows.Forms.TextBox();
            ((System.ComponentModel.ISupportInitialize)(this.numQuantity)).BeginInit();
            this.SuspendLayout();
            // btnOK
            // 
            this.btnOK.Location = new System.Drawing.Point(248, 256);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(72, 23);
            this.btnOK.TabIndex = 0;
            this.btnOK.Text = "OK";
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Location = new System.Drawing.Point(328, 256);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(72, 23);
            this.btnCancel.TabIndex = 1;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // cbPackagings
            // 
            this.cbPackagings.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbPackagings.Location = new System.Drawing.Point(96, 16);
            this.cbPackagings.Name = "cbPackagings";
            this.cbPackagings.Size = new System.Drawing.Size(216, 21);
            this.cbPackagings.TabIndex = 2;
            this.cbPackagings.SelectedIndexChanged += new System.EventHandler(this.cbPackagings_SelectedIndexChanged);
            // 
            // label1
            // 
            this.label1.Location = new System.Drawing.Point(16, 16);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(72, 23);
            this.label1.TabIndex = 3;
            this.label1.Text = "Packaging:";
            // 
            // lblPackagingPrice
            // 
            this.lblPackagingPrice.Location = new System.Drawing.Point(320, 16);
            this.lblPackagingPrice.Name = "lblPackagingPrice";
            this.lblPackagingPrice.Size = new System.Drawing.Size(80, 23);
            this.lblPackagingPrice.TabIndex = 5;
            // 
            // label3
            // 
            this.label3.Location = new System.Drawing.Point(16, 40);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(72, 23);
            this.label3.TabIndex = 6;
            this.label3.Text = "Quantity:";
            // 
            // lvPackagings
            // 
            this.lvPackagings.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
                this.chPackagingName,
                this.chPrice,
                this.chQuantity,
                this.chTotalPrice});
            this.lvPackagings.FullRowSelect = true;
            this.lvPackagings.Location = new System.Drawing.Point(16, 96);
            this.lvPackagings.MultiSelect = false;
            this.lvPackagings.Name = "lvPackagings";
            this.lvPackagings.Size = new System.Drawing.Size(384, 112);
            this.lvPackagings.TabIndex = 8;
            this.lvPackagings.UseCompatibleStateImageBehavior = false;
            this.lvPackagings.View = System.Windows.Forms.View.Details;
            // 
            // chPackagingName
            // 
            this.chPackagingName.Text = "Packaging";
            this.chPackagingName.Width = 150;
            // 
            // chPrice
            // 
            this.chPrice.Text = "Unit Price";
            // 
            // chQuantity
            // 
            this.chQuantity.Text = "Quantity";
            // 
            // chTotalPrice
            // 
            this.chTotalPrice.Text = "Total Price";
            this.chTotalPrice.Width = 100;
            // 
            // numQuantity
            // 
            this.numQuantity.Location = new System.Drawing.Point(96, 40);
            this.numQuantity.Maximum = new decimal(new int[] {
                10000,
                0,
                0,
                0});
            this.numQuantity.Name = "numQuantity";
            this.numQuantity.Size = new System.Drawing.Size(216, 20);
            this.numQuantity.TabIndex = 9;
            // 
            // btnAddPackaging
            // 
            this.btnAddPackaging.Location = new System.Drawing.Point(328, 40);
            this.btnAddPackaging.Name = "btnAddPackaging";
            this.btnAddPackaging.Size = new System.Drawing.Size(72, 23);
            this.btnAddPackaging.TabIndex = 10;
            this.btnAddPackaging.Text = "Add to list";
            this.btnAddPackaging.Click += new System.EventHandler(this.btnAddPackaging_Click);
            // 
            // btnRemovePackaging
            // 
            this.btnRemovePackaging.Location = new System.Drawing.Point(328, 72);
            this.btnRemovePackaging.Name = "btnRemovePackaging";
            this.btnRemovePackaging.Size = new System.Drawing.Size(72, 23);
            this.btnRemovePackaging.TabIndex = 11;
            this.btnRemovePackaging.Text = "Remove";
            this.btnRemovePackaging.Click += new System.EventHandler(this.btnRemovePackaging_Click);
            // 
            // label2
            // 
            this.label2.Location = new System.Drawing.Point(216, 216);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(72, 23);
            this.label2.TabIndex = 12;
            this.label2.Text = "Total:";
            // 
            // txbTotalCharge
            // 
            this.txbTotalCharge.Location = new System.Drawing.Point(288, 216);
            this.txbTotalCharge.Name = "txbTotalCharge";
            this.txbTotalCharge.ReadOnly = true;
            this.txbTotalCharge.Size = new System.Drawing.Size(104, 20);
            this.txbTotalCharge.TabIndex = 13;
            // 
            // formPickPackaging
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(410, 288);
            this.Controls.Add(this.txbTotalCharge);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.btnRemovePackaging);
            this.Controls.Add(this.btnAddPackaging);
            this.Controls.Add(this.numQuantity);
            this.Controls.Add(this.lvPackagings);
            this.Controls.Add(this.label3);
            this.Controls.Add(this.lblPackagingPrice);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.cbPackagings);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnOK);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "formPickPackaging";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Pick Packaging";
            ((System.ComponentModel.ISupportInitialize)(this.numQuantity)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
        /// <summary>
        /// Call this before showing the form. It refills the drop-down but leaves rows already in
        /// the list.
        /// </summary>
        public void Initialize(PackagingCollection packagings)
        {
            m_oPackagings = packagings;
            InitializeComboBox();
        }
        private void InitializeComboBox()
        {
            cbPackagings.Items.Clear();
            if (m_oPackagings != null)
            {
                for (int iCtr = 0; iCtr < m_oPackagings.Count; iCtr++)
                {
                    cbPackagings.Items.Add(m_oPackagings[iCtr]);
                }
                if (cbPackagings.Items.Count > 0)
                {
                    // Setting SelectedIndex raises SelectedIndexChanged, so the price label is
                    // filled for the first entry without any user action.
                    cbPackagings.SelectedIndex = 0;
                }
            }
        }
        /// <summary>
        /// Nothing is stored; each read sums the current list rows again, and an empty list gives
        /// 0.
        /// </summary>
        public double TotalPackagingPrice
        {
            get
            {
                return CalculateTotalPrice();
            }
        }
        private double CalculateTotalPrice()
        {
            double dTotal = 0;
            for (int i = 0; i < lvPackagings.Items.Count; i++)
            {
                double total = Convert.ToDouble(lvPackagings.Items[i].SubItems[3].Text);
                dTotal += total;
            }
            return dTotal;
        }
        private void cbPackagings_SelectedIndexChanged(object sender, EventArgs e)
        {
            // The cast requires every entry added from the collection to be a
            // PackagingForInvoicing.
            PackagingForInvoicing p = (PackagingForInvoicing)cbPackagings.SelectedItem;
            lblPackagingPrice.Text = "$" + p.Price + " per " + p.UOM;
        }
        private void btnOK_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.OK;
            Close();
        }
        private void btnCancel_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.Cancel;
            Close();
        }
        private void btnAddPackaging_Click(object sender, EventArgs e)
        {
            // numQuantity ranges from 0 to 10000, so this check skips a quantity of zero.
            if (cbPackagings.SelectedItem != null && numQuantity.Value > 0)
            {
                PackagingForInvoicing p = (PackagingForInvoicing)cbPackagings.SelectedItem;
                ListViewItem lvItem = new ListViewItem(p.Name);
                lvItem.SubItems.Add(p.Price.ToString());
                lvItem.SubItems.Add(numQuantity.Value.ToString());
                // For example, a price of 2.5 and a quantity of 4 store "10" in the total column.
                // Adding the same packaging twice makes two separate rows.
                double total = p.Price * (double)numQuantity.Value;
                lvItem.SubItems.Add(total.ToString());
                lvPackagings.Items.Add(lvItem);

                txbTotalCharge.Text = CalculateTotalPrice().ToString();
            }
        }
        private void btnRemovePackaging_Click(object sender, EventArgs e)
        {
            if (lvPackagings.SelectedIndices.Count > 0)
            {
                // MultiSelect is off, so at most one row is selected.
                lvPackagings.Items.RemoveAt(lvPackagings.SelectedIndices[0]);
                txbTotalCharge.Text = CalculateTotalPrice().ToString();
            }
        }
    }
}
