/*
 * Lists the discounts stored in the database and edits one at a time. Selecting a row fills the
 * name and description boxes. Save writes the selected discount, or a new one when nothing is
 * selected, and Delete removes the selected one after the user confirms. Each completed save or
 * delete calls Initialize, which reloads the list and clears the selection and both boxes. The
 * connection string and sync flag are fixed at construction and passed to every data call.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using GarbeLia;
using ObbeLor;
using PrineDex;

namespace GarvaFen
{
    /// <summary>
    /// The Edit Discounts dialog the customer menu opens (written from its caller, which no project holds): the
    /// discounts of the Braberen database, each added, renamed, deleted or its buckets edited (ObbeLor's
    /// FormDiscountBuckets). A save or delete is also queued for the ERP when syncToERP is set.
    /// </summary>
    public class Discounts : Form
    {
        private readonly string m_sConnectionString;
        private readonly bool m_bSyncToERP;

        private ListBox lstDiscounts;
        private TextBox txtName;
        private TextBox txtDesc;
        private Button butNew;
        private Button butSave;
        private Button butDelete;
        private Button butBuckets;
        private Button butClose;

        public Discounts(string connectionString, Icon applicationIcon, bool syncToERP)
        {
            // Creates the controls, which must exist before Initialize fills lstDiscounts.
            InitializeComponent();
            m_sConnectionString = connectionString;
            m_bSyncToERP = syncToERP;
            if (applicationIcon != null)
            {
                this.Icon = applicationIcon;
            }

            // Runs after the connection string is stored, because loading the list needs it.
            Initialize();
        }

        private void InitializeComponent()
        {
            lstDiscounts = new ListBox { Location = new Point(12, 12), Size = new Size(220, 238) };
            txtName = new TextBox { Location = new Point(244, 28), Size = new Size(200, 20) };
            txtDesc = new TextBox { Location = new Point(244, 72), Size = new Size(200, 60), Multiline = true };
            butNew = new Button { Location = new Point(244, 144), Text = "New" };
            butSave = new Button { Location = new Point(330, 144), Text = "Save" };
            butDelete = new Button { Location = new Point(244, 176), Text = "Delete" };
            butBuckets = new Button { Location = new Point(330, 176), Text = "Buckets..." };
            butClose = new Button { Location = new Point(369, 227), Text = "Close" };
            lstDiscounts.SelectedIndexChanged += new EventHandler(lstDiscounts_SelectedIndexChanged);
            butNew.Click += new EventHandler(butNew_Click);
            butSave.Click += new EventHandler(butSave_Click);
            butDelete.Click += new EventHandler(butDelete_Click);
            butBuckets.Click += new EventHandler(butBuckets_Click);
            butClose.Click += new EventHandler(butClose_Click);

            this.Controls.AddRange(new Control[] { lstDiscounts, new Label { Location = new Point(244, 12), Text = "Name" }, txtName,
                new Label { Location = new Point(244, 56), Text = "Description" }, txtDesc, butNew, butSave, butDelete, butBuckets, butClose });
            this.ClientSize = new Size(456, 262);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "Edit Discounts";
        }

        /// <summary>Reloads the list from the database, which drops the current selection.</summary>
        private void Initialize()
        {
            lstDiscounts.BeginUpdate();
            lstDiscounts.Items.Clear();
            // The list holds Discount objects, and the handlers cast SelectedItem back to
            // Discount.
            lstDiscounts.Items.AddRange(CustomRemoteDataAccess.GetAllDiscounts(m_sConnectionString).ToArray());
            lstDiscounts.EndUpdate();
            // Puts the freshly loaded list into new-discount mode, with no selection and empty
            // boxes.
            butNew_Click(this, EventArgs.Empty);
        }

        private void lstDiscounts_SelectedIndexChanged(object sender, EventArgs e)
        {
            Discount oDiscount = lstDiscounts.SelectedItem as Discount;
            // When the selection is cleared, SelectedItem is null and the boxes are left as they
            // are.
            if (oDiscount != null)
            {
                txtName.Text = oDiscount.DiscountName;
                txtDesc.Text = oDiscount.Description;
            }
        }

        /// <summary>Clears the selection: the next save adds a discount.</summary>
        private void butNew_Click(object sender, EventArgs e)
        {
            lstDiscounts.ClearSelected();
            txtName.Text = string.Empty;
            txtDesc.Text = string.Empty;
        }

        /// <summary>Saves the selected discount, or a new one when none is selected; a name is required, of 50 characters at most.</summary>
        private void butSave_Click(object sender, EventArgs e)
        {
            // A name of only spaces is rejected, but the untrimmed text is what gets
            // length-checked and saved.
            if (string.IsNullOrEmpty(txtName.Text.Trim()))
            {
                MessageBox.Show(this, "The name is required.", this.Text);
                return;
            }
            if (txtName.Text.Length > 50)
            {
                MessageBox.Show(this, "The name can't be longer than 50 characters.", this.Text);
                return;
            }

            // The selected list item is changed in place. With no selection, a new Discount with
            // an empty ID is sent instead.
            Discount oDiscount = lstDiscounts.SelectedItem as Discount ?? new Discount { DiscountID = Guid.Empty, BackOffice = string.Empty };
            oDiscount.DiscountName = txtName.Text;
            oDiscount.Description = txtDesc.Text;
            CustomRemoteDataAccess.SaveDiscount(oDiscount, m_sConnectionString, m_bSyncToERP);
            Initialize();
        }

        private void butDelete_Click(object sender, EventArgs e)
        {
            Discount oDiscount = lstDiscounts.SelectedItem as Discount;
            // With nothing selected, no prompt is shown and nothing is deleted.
            if (oDiscount != null && MessageBox.Show("Are you sure you want to delete this discount?  All client discounts using this discount will be deleted as well!",
                "Confirm delete", MessageBoxButtons.YesNo) == DialogResult.Yes)
            {
                CustomRemoteDataAccess.DeleteDiscount(oDiscount.DiscountID, m_sConnectionString, m_bSyncToERP);
                Initialize();
            }
        }

        private void butBuckets_Click(object sender, EventArgs e)
        {
            Discount oDiscount = lstDiscounts.SelectedItem as Discount;
            if (oDiscount != null)
            {
                // The bucket dialog takes this form's icon and is disposed once it closes.
                using (FormDiscountBuckets oDialog = new FormDiscountBuckets(oDiscount, m_sConnectionString, this.Icon))
                {
                    oDialog.ShowDialog(this);
                }
            }
        }

        private void butClose_Click(object sender, EventArgs e)
        {
            // Setting DialogResult closes the modal form.
            this.DialogResult = DialogResult.OK;
        }
    }
}
