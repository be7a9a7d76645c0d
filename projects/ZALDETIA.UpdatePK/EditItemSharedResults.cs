/*
 * Carries the outcome of one line action back to the screen. Flags say what to redraw or reprice,
 * and lists hold the lines that were added, deleted, changed or canceled. AnyChanges folds most of
 * these into one test.
 */
using System;
using System.Collections.Generic;
using TormeVex.Quotation;

namespace ZALDETIA.UpdatePK
{
    /// <summary>What a line action of EditItemShared changed, for the screen to refresh.</summary>
    public class EditItemSharedResults
    {
        /// <summary>
        /// The quote is set only here; after that, only the flags and lists change.
        /// </summary>
        public EditItemSharedResults(clsQuotation quote)
        {
            Quote = quote;
        }

        public clsQuotation Quote { get; private set; }
        public bool DisplayQuote { get; set; }
        public bool QuoteSetDirty { get; set; }
        public bool RefreshAllLines { get; set; }
        public bool UpdatePricingTotals { get; set; }
        public bool OrderTypeChanged { get; set; }
        public Guid LineToSelect { get; set; }
        public Guid EditedLine { get; set; }
        public List<Guid> AddedLines { get; } = new List<Guid>();
        public List<Guid> AddedCancelFeeLines { get; } = new List<Guid>();
        public List<Guid> DeletedLines { get; } = new List<Guid>();
        public List<Guid> QuantityChangedLines { get; } = new List<Guid>();
        public List<Guid> GloballyChangedLines { get; } = new List<Guid>();
        /// <summary>
        /// Each canceled line is kept together with a CanceledStatus.
        /// </summary>
        public List<Tuple<Guid, CanceledStatus>> CanceledLines { get; } = new List<Tuple<Guid, CanceledStatus>>();

        /// <summary>Something on the quote changed (the quote then is repriced).</summary>
        public bool AnyChanges
        {
            get
            {
                // DisplayQuote, RefreshAllLines, UpdatePricingTotals, OrderTypeChanged and
                // LineToSelect are not counted, so setting only those reports no change.
                // EditedLine counts as soon as it holds any GUID other than Guid.Empty.
                return QuoteSetDirty || EditedLine != Guid.Empty || AddedLines.Count > 0 || AddedCancelFeeLines.Count > 0 || DeletedLines.Count > 0
                    || QuantityChangedLines.Count > 0 || GloballyChangedLines.Count > 0 || CanceledLines.Count > 0;
            }
        }
    }
}
