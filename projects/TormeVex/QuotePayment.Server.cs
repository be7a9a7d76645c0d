/*
 * The stored side of the partial QuotePayment class: refund links, transaction and XML data, card
 * details, error text and the quote the payment belongs to.
 */
using System;
using System.Collections.Generic;

namespace TormeVex
{
    /// <summary>The members the server data access (RemoteDataAccessSQL) fills and reads.</summary>
    public partial class QuotePayment
    {
        public bool IsRefund { get; set; }
        public int PaymentID { get; set; }
        public int SourcePaymentID { get; set; }
        public int RefundedPaymentID { get; set; }
        public DateTime RefundDate { get; set; }
        public string PaymentTransactionID { get; set; }
        /// <summary>
        /// PaymentXMLData and RefundXMLData keep XML as plain strings, and nothing here parses
        /// them.
        /// </summary>
        public string PaymentXMLData { get; set; }
        public string RefundXMLData { get; set; }
        public string CreditCardStreetAddress { get; set; }
        public string CreditCardZipCode { get; set; }
        public string ErrorMessage { get; set; }
        public Guid QuoteID { get; set; }
        public string CreditCardNumber { get; set; }
        /// <summary>
        /// These card fields sit beside CreditCardInfo from the other half of the class, and
        /// nothing here keeps the two in step.
        /// </summary>
        public CreditCardTypes CreditCardType { get; set; }
        public string CreditCardExpirationDate { get; set; }
        public string NameOnCard { get; set; }
        /// <summary>
        /// A plain stored amount; nothing here lowers it when a refund is recorded.
        /// </summary>
        public decimal AmountRemainingForRefund { get; set; }
        public Guid RefundedPaymentQuoteID { get; set; }
        public string QuoteNumber { get; set; }
        public bool HasRefund { get; set; }
    }
}
