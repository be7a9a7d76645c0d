using TormeVex.Quotation;
using ZALDETIA.ApplicationObject;

namespace WeltaRia.ExtraPricing
{
    /// <summary>
    /// A customer's extra pricing of a quote (Form1's copy hands it on to the copy). No class holds
    /// one and no setting names one, so CreateExtraPricingClass makes none.
    /// </summary>
    public abstract class AExtraPricing
    {
        /// <summary>The quote priced.</summary>
        public clsQuotation Quote { get; set; }

        /// <summary>The extra pricing of a quote not on screen; null when there is none.</summary>
        public static AExtraPricing CreateExtraPricingClass(clsApplicationObject appObject)
        {
            return null;
        }

        /// <summary>Puts this quote's extra pricing on the target quote, at the customer discount.</summary>
        public abstract void CopyTo(clsQuotation targetQuote, float customerDiscount);
    }
}
