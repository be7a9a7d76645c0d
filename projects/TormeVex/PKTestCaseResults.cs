/*
 * Gathers one test case's outcome in a session: an error description, the IDs of the session, the
 * case and the conformance rule, and lists of differences in price modifiers, customer price
 * modifiers, dealer discounts, QA and BOM.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class PKTestCaseResults
    {
        public string ErrorDescription { get; set; }
        public Guid SessionID { get; set; }
        public Guid PKTestCaseID { get; set; }
        public Guid PKConformanceRuleID { get; set; }
        /// <summary>
        /// None of these lists has an initializer, so each is null until it is assigned.
        /// </summary>
        public List<TormeVex.PKTestCaseModError> CustomerPriceModErrors { get; set; }
        public List<TormeVex.PKTestCaseModError> PriceModErrors { get; set; }
        public List<TormeVex.PKTestingQAError> QADifferences { get; set; }
        public List<TormeVex.PKTestingBOMCompareDifference> BOMDifferences { get; set; }
        public List<TormeVex.PKTestCaseModError> DealerDiscountErrors { get; set; }

        public int Type { get; set; }

    }
}
