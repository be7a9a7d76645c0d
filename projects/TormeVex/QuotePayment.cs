/*
 * The core members of the partial QuotePayment class: amount, description, date, payment type, and
 * the payment and void statuses.
 */
using System.Collections.Generic;
using System;

namespace TormeVex
{
    /// <summary>A payment recorded on a quote.</summary>
    public partial class QuotePayment
    {
        /// <summary>
        /// Starts as a new CreditCardInformation, so a new payment does not have a null
        /// CreditCardInfo unless a caller sets it.
        /// </summary>
        public CreditCardInformation CreditCardInfo { get; set; } = new CreditCardInformation();

        public decimal Amount { get; set; }
        public string Description { get; set; }
        public string IntegrationID { get; set; }
        public DateTime Date { get; set; }
        public PaymentTypes PaymentType { get; set; }
        public TransactionStatuses PaymentStatus { get; set; }
        public TransactionStatuses VoidStatus { get; set; }
    }
}
