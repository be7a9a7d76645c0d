/*
 * Clone copies the list but not the charges, so both lists hold the same InsuranceCharge objects.
 */
using System;
using System.Collections.Generic;

namespace TormeVex
{
    public class InsuranceChargeList : List<InsuranceCharge>
    {
        public InsuranceChargeList Clone()
        {
            InsuranceChargeList copy = new InsuranceChargeList();
            copy.AddRange(this);
            return copy;
        }

    }
}
