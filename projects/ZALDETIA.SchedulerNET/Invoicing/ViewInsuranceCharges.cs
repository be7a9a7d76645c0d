/*
 * Lists a sales order's insurance charges, each with a tick for whether the invoice charges it,
 * and lets the user change the ticks only while the invoice is unsaved. The rows are built in the
 * same order as the charge list, so the OK handler can copy row i's tick back into charge i.
 */
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using TormeVex;

namespace ZALDETIA.SchedulerNET.Invoicing
{
    /// <summary>
    /// The insurance charges of an invoice's sales order, each checked when the invoice charges it.
    /// An invoice not yet saved may change which; OK writes the choice into the charges.
    /// </summary>
    public class ViewInsuranceCharges : Form
    {
        private readonly ListView lvCharges = new ListView { Dock = DockStyle.Fill, View = System.Windows.Forms.View.Details, CheckBoxes = true, FullRowSelect = true };
        private readonly List<InsuranceCharge> m_oCharges;
        private readonly bool m_bReadOnly;

        public ViewInsuranceCharges(List<InsuranceCharge> Charges, bool HasBeenSaved)
        {
            Text = "Insurance Charges";
            Size = new Size(360, 260);
            StartPosition = FormStartPosition.CenterParent;
            // A null list gives an empty dialog, and OK then has nothing to write.
            m_oCharges = Charges ?? new List<InsuranceCharge>();
            lvCharges.Columns.Add("Name", 200);
            lvCharges.Columns.Add("Price", 100);
            foreach (InsuranceCharge charge in m_oCharges)
            {
                ListViewItem item = new ListViewItem(charge.Name);
                item.SubItems.Add(charge.TotalCustomerPrice.ToString("N"));
                item.Checked = charge.AppliedToInvoice;
                lvCharges.Items.Add(item);
            }
            m_bReadOnly = HasBeenSaved;
            // For a saved invoice, each tick change is undone before it applies by setting the new
            // value back to the current one, so the boxes stay as loaded.
            lvCharges.ItemCheck += (s, e) => { if (m_bReadOnly) e.NewValue = e.CurrentValue; };
            Button ok = new Button { Text = "OK", Dock = DockStyle.Bottom, DialogResult = DialogResult.OK };
            // The button's DialogResult closes the form once this handler has run; a read-only
            // form leaves every AppliedToInvoice as it was.
            ok.Click += (s, e) =>
            {
                if (!m_bReadOnly)
                    for (int i = 0; i < m_oCharges.Count; i++)
                        m_oCharges[i].AppliedToInvoice = lvCharges.Items[i].Checked;
            };
            Controls.Add(lvCharges);
            Controls.Add(ok);
            AcceptButton = ok;
        }
    }
}
