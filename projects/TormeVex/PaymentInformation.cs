/*
 * Holds one payment: whether it is a deposit, its ID, date, amount, discount, method, and the
 * card, check, account, authorization, tax-exempt and subscription details that go with it.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class PaymentInformation
    {
        public bool IsDeposit { get; set; }
        public int PaymentID { get; set; }

        public PaymentInformation()
        {
        }

        public PaymentInformation(bool isDeposit, int paymentID)
        {
            IsDeposit = isDeposit;
            PaymentID = paymentID;
        }

        /// <summary>
        /// Hands the check to ModelData.HasData, so which members count as data is decided there
        /// and not by any member read here.
        /// </summary>
        public bool HaveData()
        {
            return ModelData.HasData(this);
        }

        public DateTime PaymentDate { get; set; }
        public float Amount { get; set; }
        public float DiscountPercentage { get; set; }
        public string CreditCardNumber { get; set; }
        public string CheckNumber { get; set; }
        public string ExpirationDate { get; set; }
        public string TaxExemptNumber { get; set; }
        public string PaymentNotes { get; set; }
        public string AuthorizationNumber { get; set; }
        public string AccountNumber { get; set; }
        public PaymentMethodEnum PaymentMethod { get; set; }
        public CreditCardTypes CreditCardType { get; set; }
        public string SubscriptionId { get; set; }

    }
}
