/*
 * A plain List of TouchTimePricing, adding no members of its own.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class TouchTimePricingList : List<TouchTimePricing>
    {
    }
}
