using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using TormeVex;

namespace ZALDETIA.SchedulerNET.Invoicing
{
    /// <summary>
    /// The setup charges of an invoice's sales order, each checked when the invoice charges it. An
    /// invoice not yet saved may change which; OK writes the choice into the charges.
    /// </summary>
    public class FormSetupCharges : Form
    {
        private readonly ListView lvCharges = new ListView { Dock = DockStyle.Fill, View = System.Windows.Forms.View.Details, CheckBoxes = true, FullRowSelect = true };
        private List<SetupCharge> m_oCharges = new List<SetupCharge>();
        private bool m_bReadOnly;

        public FormSetupCharges()
        {
            Text = "Setup Charges";
            Size = new Size(480, 300);
            StartPosition = FormStartPosition.CenterParent;
            lvCharges.Columns.Add("Name", 160);
            lvCharges.Columns.Add("Quantity", 70);
            lvCharges.Columns.Add("Price", 90);
            lvCharges.Columns.Add("Tax 1", 60);
            lvCharges.Columns.Add("Tax 2", 60);
            lvCharges.ItemCheck += (s, e) => { if (m_bReadOnly) e.NewValue = e.CurrentValue; };
            Button ok = new Button { Text = "OK", Dock = DockStyle.Bottom, DialogResult = DialogResult.OK };
            ok.Click += (s, e) => Apply();
            Controls.Add(lvCharges);
            Controls.Add(ok);
            AcceptButton = ok;
        }

        /// <summary>The charges, whether the invoice is saved (then they are only shown) and the tax rates they are shown with.</summary>
        public void Initialize(BaseDataAccess DataAccess, List<SetupCharge> Charges, bool HasBeenSaved, double TaxRate1, double TaxRate2)
        {
            m_oCharges = Charges ?? new List<SetupCharge>();
            lvCharges.Items.Clear();
            foreach (SetupCharge charge in m_oCharges)
            {
                ListViewItem item = new ListViewItem(charge.Name);
                item.SubItems.Add(charge.Quantity.ToString());
                item.SubItems.Add(charge.DealerPrice.ToString("N"));
                item.SubItems.Add(TaxRate1.ToString("N"));
                item.SubItems.Add(TaxRate2.ToString("N"));
                item.Checked = charge.AppliedToInvoice;
                lvCharges.Items.Add(item);
            }
            m_bReadOnly = HasBeenSaved;
        }

        private void Apply()
        {
            if (m_bReadOnly)
                return;
            for (int i = 0; i < m_oCharges.Count; i++)
                m_oCharges[i].AppliedToInvoice = lvCharges.Items[i].Checked;
        }
    }
}
