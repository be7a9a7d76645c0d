/*
 * The line items in a setup charge's LineItems property; it adds nothing to List.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class SetupChargeLineItemList : List<SetupChargeLineItem>
    {
    }
}
