/*
 * A plain list of two-step company discounts, adding no members.
 */
using System.Collections.Generic;

namespace WeltaRia.WebCommon
{
    public class TwoStepCompanyDiscountList : List<TwoStepCompanyDiscount>
    {
    }
}
