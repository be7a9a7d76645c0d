/*
 * A credit memo record made of settable properties, with no logic of its own.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class CreditMemo
    {
        public Guid CreditMemoID { get; set; }
        public Guid ClientID { get; set; }
        public double Amount { get; set; }
        public DateTime DateEntered { get; set; }
        public string Description { get; set; }
        public Guid EnteredBy { get; set; }
        public Guid QuoteID { get; set; }
        public CreditMemoStatus Status { get; set; }
        /// <summary>
        /// A Guid, the same type as CreditMemoType.ID.
        /// </summary>
        public Guid CreditMemoTypeID { get; set; }

    }
}
