using System;
using System.Collections.Generic;

namespace TormeVex
{
    public class SetupChargeList : List<SetupCharge>
    {
        /// <summary>The charge of that name; null when there is none.</summary>
        public SetupCharge this[string name]
        {
            get { return Find(charge => charge.Name == name); }
        }

        public bool HasCharge(string name)
        {
            return Exists(charge => charge.Name == name);
        }

        // The quote's totals over its setup charges, as the test harness adds them to its lines'
        // (each charge once; freight and labor a percent of the customer price plus the flat
        // amount, taxed at Tax1 + Tax2 where the charge marks them taxable, as a line's are).
        public double GetListPrice() { return Sum(charge => charge.ListPrice); }

        public double GetCustomerPrice() { return Sum(charge => charge.CustomerPrice); }

        public double GetDealerPrice() { return Sum(charge => charge.DealerPrice); }

        public double GetCustomerSalesTax() { return Sum(charge => (charge.Tax1 + charge.Tax2) * charge.CustomerPrice); }

        public double GetCustomerFreightCharge() { return Sum(Freight); }

        public double GetCustomerLaborCharge() { return Sum(Labor); }

        /// <summary>The sales tax on the freight of the charges whose freight is taxable.</summary>
        public double GetTaxableCustomerFreightCharge() { return Sum(charge => charge.FreightTaxable ? (charge.Tax1 + charge.Tax2) * Freight(charge) : 0); }

        /// <summary>The sales tax on the labor of the charges whose labor is taxable.</summary>
        public double GetTaxableCustomerLaborCharge() { return Sum(charge => charge.LaborTaxable ? (charge.Tax1 + charge.Tax2) * Labor(charge) : 0); }

        /// <summary>The dealer's first tax: Tax3 (a percent, as ZALDETIA.SchedulerNET's invoice takes it) on the dealer price of the charges taxed for both taxes or the first.</summary>
        public double GetDealerTax1() { return Sum(charge => charge.DealerTaxable == TaxCalculationTypes.Both || charge.DealerTaxable == TaxCalculationTypes.Tax1 ? charge.Tax3 / 100 * charge.DealerPrice : 0); }

        /// <summary>The dealer's second tax: Tax4 (a percent) on the dealer price of the charges taxed for both taxes or the second.</summary>
        public double GetDealerTax2() { return Sum(charge => charge.DealerTaxable == TaxCalculationTypes.Both || charge.DealerTaxable == TaxCalculationTypes.Tax2 ? charge.Tax4 / 100 * charge.DealerPrice : 0); }

        public double GetDealerMisc() { return Sum(charge => charge.DealerMisc); }

        public double GetDealerHandling() { return Sum(charge => charge.DealerHandling); }

        public double GetDealerFreight() { return Sum(charge => charge.DealerFreight); }

        private static double Freight(SetupCharge charge)
        {
            return charge.FreightPct * charge.CustomerPrice + charge.FreightCharge;
        }

        private static double Labor(SetupCharge charge)
        {
            return charge.LaborBucketPct * charge.CustomerPrice + charge.LaborBucketAmt;
        }

        private double Sum(Func<SetupCharge, double> value)
        {
            double total = 0;
            foreach (SetupCharge charge in this)
                total += value(charge);
            return total;
        }

    }
}
