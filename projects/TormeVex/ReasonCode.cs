/*
 * Holds one reason code with its validity dates, where it may be used, its discount, and which
 * inputs it requires.
 */
using System;

namespace TormeVex
{
    /// <summary>A reason code for credit memos, returns, order entry or service, with its discount
    /// and what it requires.</summary>
    public class ReasonCode
    {
        public int ID { get; set; }

        public string Code { get; set; }

        public string Description { get; set; }

        /// <summary>
        /// StartDate and EndDate are only stored; nothing here checks a date against them.
        /// </summary>
        public DateTime StartDate { get; set; }

        public DateTime EndDate { get; set; }

        public bool AllowOnCreditMemo { get; set; }

        public bool AllowOnReturns { get; set; }

        public bool AllowOnOrderEntry { get; set; }

        public bool AllowOnService { get; set; }

        /// <summary>
        /// DiscountPct is a double and DiscountType is free text; nothing here ties them together.
        /// </summary>
        public double DiscountPct { get; set; }

        public string DiscountType { get; set; }

        public bool MfgDateRequired { get; set; }

        public bool ReferenceRequired { get; set; }

        public string GLCode { get; set; }

        public bool CommentRequired { get; set; }

        /// <summary>
        /// IsActive and Deleted are separate flags, so a code can be inactive without being
        /// deleted.
        /// </summary>
        public bool IsActive { get; set; }

        public bool Deleted { get; set; }
    }
}
