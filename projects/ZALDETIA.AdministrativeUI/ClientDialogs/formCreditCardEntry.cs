// Written from its caller (formNewClient's credit card button, which names it in
// ZALDETIA.GeneralUI). Its CardInfo, over TormeVex.CreditCardInfo, is in
// formCreditCardEntry.CardInfo.cs.
using System;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;
using TormeVex;
using ZALDETIA.AdministrativeUI;

namespace ZALDETIA.GeneralUI
{
    /// <summary>
    /// Enters the card a client pays by: its type, number, expiration date (MM/YY), and, where the
    /// settings ask, the name on the card and the card's street address and zip. A number is shown
    /// only in full to a user who may view card numbers (else masked to its last four digits, kept
    /// unless retyped); a card reader's swipe (track 1: %B number ^ name ^ YYMM) typed into the
    /// number fills the number, name and date where the scanner is enabled. OK refuses a number that
    /// is not 13 to 19 digits passing the Luhn check and a date that is not a month not yet past; an
    /// empty number and date clear the card. The first three flags (the client form passes true,
    /// false, false) choose nothing here: no caller shows what they choose.
    /// </summary>
    public partial class formCreditCardEntry : Form
    {
        private readonly bool m_bViewNumbers, m_bScannerEnabled;
        private string m_sCardNumber;
        private ComboBox comboCardType;
        private TextBox textCardNumber, textExpirationDate, textNameOnCard, textStreetAddress, textZipCode;
        private Button butOK;

        public formCreditCardEntry(bool firstOption, bool secondOption, bool thirdOption, bool canEditCardData, bool viewCardNumbers,
            bool useNameOnCard, bool scannerEnabled, bool useAddressInfo)
        {
            m_bViewNumbers = viewCardNumbers;
            m_bScannerEnabled = scannerEnabled;
            InitializeComponent(useNameOnCard, useAddressInfo);
            foreach (Control field in new Control[] { comboCardType, textCardNumber, textExpirationDate, textNameOnCard, textStreetAddress, textZipCode })
            {
                field.Enabled = canEditCardData;
            }
            butOK.Enabled = canEditCardData;
        }

        /// <summary>Shows a card's values (the number masked unless the user may view numbers).</summary>
        private void ShowCard(CreditCardTypes cardType, string number, string expirationDate, string nameOnCard, string streetAddress, string zipCode)
        {
            m_sCardNumber = number ?? string.Empty;
            comboCardType.SelectedItem = cardType;
            textCardNumber.TextChanged -= textCardNumber_TextChanged;
            textCardNumber.Text = m_bViewNumbers || m_sCardNumber.Length <= 4 ? m_sCardNumber : new string('*', m_sCardNumber.Length - 4) + m_sCardNumber.Substring(m_sCardNumber.Length - 4);
            textCardNumber.TextChanged += textCardNumber_TextChanged;
            textExpirationDate.Text = expirationDate;
            textNameOnCard.Text = nameOnCard;
            textStreetAddress.Text = streetAddress;
            textZipCode.Text = zipCode;
        }

        /// <summary>A retyped number replaces the card's; a reader's swipe is read where the scanner is enabled.</summary>
        private void textCardNumber_TextChanged(object sender, EventArgs e)
        {
            string[] track = textCardNumber.Text.Split('^');
            if (m_bScannerEnabled && track.Length >= 3 && track[0].StartsWith("%B") && track[2].Length >= 4)
            {
                string[] name = track[1].Trim().Split('/');
                ShowCard((CreditCardTypes)comboCardType.SelectedItem, track[0].Substring(2), track[2].Substring(2, 2) + "/" + track[2].Substring(0, 2),
                    name.Length == 2 ? name[1].Trim() + " " + name[0].Trim() : track[1].Trim(), textStreetAddress.Text, textZipCode.Text);
                return;
            }
            m_sCardNumber = textCardNumber.Text.Replace(" ", string.Empty).Replace("-", string.Empty);
        }

        /// <summary>13 to 19 digits whose Luhn sum (every second digit from the right doubled) ends in 0.</summary>
        private static bool IsValidCardNumber(string number)
        {
            if (number.Length < 13 || number.Length > 19 || !number.All(char.IsDigit))
            {
                return false;
            }
            int sum = 0;
            for (int i = 0; i < number.Length; i++)
            {
                int digit = number[number.Length - 1 - i] - '0';
                sum += i % 2 == 1 ? (digit * 2 > 9 ? digit * 2 - 9 : digit * 2) : digit;
            }
            return sum % 10 == 0;
        }

        /// <summary>MM/YY or MM/YYYY, a month not yet past.</summary>
        private static bool IsValidExpirationDate(string date)
        {
            DateTime month;
            return DateTime.TryParseExact(date, new[] { "MM/yy", "M/yy", "MM/yyyy", "M/yyyy" }, CultureInfo.InvariantCulture, DateTimeStyles.None, out month)
                && month.AddMonths(1) > DateTime.Today;
        }

        private void butOK_Click(object sender, EventArgs e)
        {
            string date = textExpirationDate.Text.Trim();
            if (m_sCardNumber.Length > 0 || date.Length > 0)
            {
                if (!IsValidCardNumber(m_sCardNumber))
                {
                    MessageBox.Show(this, "The card number is not valid.", Text);
                    return;
                }
                if (!IsValidExpirationDate(date))
                {
                    MessageBox.Show(this, "The expiration date is not valid (MM/YY).", Text);
                    return;
                }
            }
            DialogResult = DialogResult.OK;
        }

        private void InitializeComponent(bool useNameOnCard, bool useAddressInfo)
        {
            butOK = DialogLayout.Button("butOK", "OK", DialogResult.None);
            butOK.Click += butOK_Click;
            TableLayoutPanel table = DialogLayout.Begin(this, "Credit Card", null, 380, 230, butOK, DialogLayout.Button("butCancel", "Cancel", DialogResult.Cancel));
            AcceptButton = butOK;
            comboCardType = DialogLayout.Row(table, "Card type", new ComboBox { Name = "comboCardType", DropDownStyle = ComboBoxStyle.DropDownList });
            foreach (CreditCardTypes cardType in Enum.GetValues(typeof(CreditCardTypes)))
            {
                comboCardType.Items.Add(cardType);
            }
            textCardNumber = DialogLayout.Text(table, "textCardNumber", "Card number", null);
            textExpirationDate = DialogLayout.Text(table, "textExpirationDate", "Expiration (MM/YY)", null);
            // Fields the settings don't ask for are kept off the dialog.
            textNameOnCard = useNameOnCard ? DialogLayout.Text(table, "textNameOnCard", "Name on card", null) : new TextBox();
            textStreetAddress = useAddressInfo ? DialogLayout.Text(table, "textStreetAddress", "Street address", null) : new TextBox();
            textZipCode = useAddressInfo ? DialogLayout.Text(table, "textZipCode", "Zip", null) : new TextBox();
            ShowCard(CreditCardTypes.None, null, null, null, null, null);
        }
    }
}
