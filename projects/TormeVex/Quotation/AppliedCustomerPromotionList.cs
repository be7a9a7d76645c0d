using System.Collections.Generic;

namespace TormeVex.Quotation
{
    /// <summary>The customer promotions applied to a line item.</summary>
    public class AppliedCustomerPromotionList : List<AppliedCustomerPromotion> { }
}
