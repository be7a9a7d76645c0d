/*
 * An AppliedPromotionList entry; GetPromotionIDs reads its PromotionID, which several entries may
 * share.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class AppliedPromotion
    {
        public int PromotionID { get; set; }
        public int QualifyingUnitCount { get; set; }
        public int AppliedUnitCount { get; set; }


    }
}
