using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using TormeVex;
using TormeVex.Quotation;
using ZALDETIA.ApplicationObject;

namespace ZALDETIA.QuoteManagement
{
    /// <summary>
    /// A window that edits a quote's managed accessories; the harness loads a customer's from the
    /// assembly and class its configuration names, else it shows <see cref="FormSeparateShipDates"/>.
    /// </summary>
    public interface IManagedAccessories : System.IDisposable
    {
        void Initialize(Icon appIcon, clsQuotation quote, bool isPOView, clsApplicationObject appObject);
        DialogResult ShowDialog();
        List<ManagedAccessory> QuoteManagedAccessories();
    }

    /// <summary>
    /// The default managed accessories window: it lists the quote's accessories and hands them back
    /// on OK (ManagedAccessory declares no field to edit, so each shows as one row).
    /// </summary>
    public class FormSeparateShipDates : Form, IManagedAccessories
    {
        private readonly ListBox m_oAccessories = new ListBox { Dock = DockStyle.Fill };
        private List<ManagedAccessory> m_lAccessories = new List<ManagedAccessory>();

        public FormSeparateShipDates()
        {
            Text = "Managed Accessories";
            StartPosition = FormStartPosition.CenterParent;
            ClientSize = new Size(360, 240);
            var buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, FlowDirection = FlowDirection.RightToLeft, AutoSize = true };
            var cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel };
            var ok = new Button { Text = "OK", DialogResult = DialogResult.OK };
            buttons.Controls.Add(cancel);
            buttons.Controls.Add(ok);
            Controls.Add(m_oAccessories);
            Controls.Add(buttons);
            AcceptButton = ok;
            CancelButton = cancel;
        }

        public void Initialize(Icon appIcon, clsQuotation quote, bool isPOView, clsApplicationObject appObject)
        {
            Icon = appIcon;
            m_lAccessories = new List<ManagedAccessory>(quote.ManagedAccessories ?? new List<ManagedAccessory>());
            m_oAccessories.Items.Clear();
            for (int i = 0; i < m_lAccessories.Count; i++)
                m_oAccessories.Items.Add("Accessory " + (i + 1));
        }

        public List<ManagedAccessory> QuoteManagedAccessories()
        {
            return m_lAccessories;
        }
    }
}
