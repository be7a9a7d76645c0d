// Written from its caller (formNewClient's lockup button).
using System;
using System.Drawing;
using System.Windows.Forms;
using TormeVex;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.IDataAccess;

namespace ZALDETIA.AdministrativeUI
{
    /// <summary>
    /// The client's lockup (its kind, cost and expiration date), read through the data access
    /// (GetClientsLockup) and saved on OK (SaveClientsLockup).
    /// </summary>
    public class FormClientsLockup : Form
    {
        private readonly ARemoteDataAccessSQL m_RDA;
        private readonly ClientsLockup m_oLockup;
        private ComboBox comboLockup;
        private NumericUpDown numericCost;
        private DateTimePicker dateExpiration;

        public FormClientsLockup(ARemoteDataAccessSQL rda, clsApplicationConfiguration config, Icon icon, Guid clientID)
        {
            m_RDA = rda;
            InitializeComponent(icon);
            // With no stored lockup, a new one starts that expires today.
            m_oLockup = m_RDA.GetClientsLockup(clientID) ?? new ClientsLockup { ExpirationDate = DateTime.Today };
            // ClientID is set on a loaded lockup too, so the save always targets this client.
            m_oLockup.ClientID = clientID;
            comboLockup.SelectedItem = m_oLockup.Lockup;
            // NumericUpDown.Value throws outside its Minimum (0) and Maximum (1,000,000,000), so
            // the cost is clamped: -5 shows as 0, and 2,000,000,000 as 1,000,000,000.
            numericCost.Value = (decimal)Math.Min(Math.Max(m_oLockup.Cost, 0), (double)numericCost.Maximum);
            // A date before the picker's MinDate would throw, so it is shown as today instead.
            dateExpiration.Value = m_oLockup.ExpirationDate < dateExpiration.MinDate ? DateTime.Today : m_oLockup.ExpirationDate;
        }

        private void butOK_Click(object sender, EventArgs e)
        {
            // With no kind chosen, the stored one is kept.
            if (comboLockup.SelectedItem != null)
            {
                m_oLockup.Lockup = (Lockup)comboLockup.SelectedItem;
            }
            m_oLockup.Cost = (double)numericCost.Value;
            // Only the date is saved; the picker's time of day is dropped.
            m_oLockup.ExpirationDate = dateExpiration.Value.Date;
            m_RDA.SaveClientsLockup(m_oLockup);
        }

        private void InitializeComponent(Icon icon)
        {
            Button butOK = DialogLayout.Button("butOK", "OK", DialogResult.OK);
            butOK.Click += butOK_Click;
            TableLayoutPanel table = DialogLayout.Begin(this, "Client Lockup", icon, 360, 160, butOK, DialogLayout.Button("butCancel", "Cancel", DialogResult.Cancel));
            comboLockup = DialogLayout.Row(table, "Lockup", new ComboBox { Name = "comboLockup", DropDownStyle = ComboBoxStyle.DropDownList });
            foreach (Lockup lockup in Enum.GetValues(typeof(Lockup)))
            {
                comboLockup.Items.Add(lockup);
            }
            numericCost = DialogLayout.Row(table, "Cost", new NumericUpDown { Name = "numericCost", DecimalPlaces = 2, Maximum = 1000000000 });
            dateExpiration = DialogLayout.Row(table, "Expiration date", new DateTimePicker { Name = "dateExpiration", Format = DateTimePickerFormat.Short });
        }
    }
}
