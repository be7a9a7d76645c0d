/*
 * A property bag of one quote's details and counts tied to a brand, with no logic linking the
 * counts to each other.
 */
using System;

namespace WeltaRiaEditor
{
    public class DeactivationQuoteDataForBrandInformation
    {
        public string QuoteNumber { get; set; }
        public string UserName { get; set; }
        public DateTime CreationDate { get; set; }
        public int QuoteCount { get; set; }
        public int ActiveQuoteCount { get; set; }
        public int OrderedQuoteCount { get; set; }
        public int UserCount { get; set; }
    }
}
