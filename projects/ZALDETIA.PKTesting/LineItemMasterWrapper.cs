/*
 * Pairs a line item master with a quote number and treats two wrappers as equal when the line
 * item's display number and the quote number both match, so wrappers can serve as keys in hashed
 * collections.
 */
using System;
using TormeVex;
using TormeVex.Quotation;

namespace ZALDETIA.PKTesting
{
    public class LineItemMasterWrapper : IEquatable<LineItemMasterWrapper>
    {
        private clsLineItemMaster m_oLineItemMaster;
        private string m_sQuoteNumber;

        public LineItemMasterWrapper(clsLineItemMaster LIM, string quoteNumber)
        {
            m_oLineItemMaster = LIM;
            m_sQuoteNumber = quoteNumber;
        }

        public clsLineItemMaster LineItemMaster
        {
            get { return m_oLineItemMaster; }
        }

        public string QuoteNumber
        {
            get { return m_sQuoteNumber; }
        }

        public override bool Equals(object obj)
        {
            if (obj is LineItemMasterWrapper)
            {
                return Equals((LineItemMasterWrapper)obj);
            }
            // Any argument that is not a wrapper, including null, falls back to the base reference
            // comparison.
            return base.Equals(obj);
        }

        public bool Equals(LineItemMasterWrapper other)
        {
            return LineItemMaster.NumberForDisplay == other.LineItemMaster.NumberForDisplay
                && QuoteNumber == other.QuoteNumber;
        }

        public override int GetHashCode()
        {
            // Joins both keys with a separator, so display number 3 and quote "Q1" hash as "3|Q1",
            // matching what Equals compares.
            return (LineItemMaster.NumberForDisplay.ToString() + "|" + QuoteNumber).GetHashCode();
        }
    }
}
