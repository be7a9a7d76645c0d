/*
 * A setup charge record of settable properties, an int ID, list and dealer prices, and flags, with
 * no logic of its own.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class CustomSetupCharge
    {
        public int ID { get; set; }
        public string Name { get; set; }
        public string Description { get; set; }
        public double ListPrice { get; set; }
        public double DealerPrice { get; set; }
        public Quotation.CustomSetupChargeType CustomSetupChargeType { get; set; }
        public bool Active { get; set; }
        public bool Deleted { get; set; }
        public TaxCalculationTypes DealerTaxable { get; set; }

    }
}
