/*
 * Card details kept as strings, and only the number decides presence.
 */
using System.Collections.Generic;
using System;
namespace TormeVex
{
    public partial class CreditCardInformation
    {
        public string CardNumber { get; set; }
        public string CardType { get; set; }
        public string ExpirationDate { get; set; }
        public string NameOnCard { get; set; }

        /// <summary>
        /// A null or empty number means no data, even when the other fields are set.
        /// </summary>
        public bool DataExists()
        {
            return !string.IsNullOrEmpty(CardNumber);
        }



    }
}
