// Written from its caller (formNewClient hands the client's card in and reads it back).
using TormeVex;

namespace ZALDETIA.GeneralUI
{
    public partial class formCreditCardEntry
    {
        /// <summary>The card shown, and after OK the card entered.</summary>
        public CreditCardInfo CardInfo
        {
            get
            {
                return new CreditCardInfo
                {
                    CardType = comboCardType.SelectedItem == null ? CreditCardTypes.None : (CreditCardTypes)comboCardType.SelectedItem,
                    CardNumber = m_sCardNumber,
                    ExpirationDate = textExpirationDate.Text.Trim(),
                    NameOnCard = textNameOnCard.Text,
                    StreetAddress = textStreetAddress.Text,
                    ZipCode = textZipCode.Text,
                };
            }
            set
            {
                ShowCard(value.CardType, value.CardNumber, value.ExpirationDate, value.NameOnCard, value.StreetAddress, value.ZipCode);
            }
        }
    }
}
