/*
 * Pairs a quote's ID with its quote number, with no other members.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class QuoteInfo
    {
        public Guid QuoteID { get; set; }
        public string QuoteNumber { get; set; }

    }
}
