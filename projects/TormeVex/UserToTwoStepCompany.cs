/*
 * Links a user to a two-step company, with a default flag and decimal markups;
 * UserToTwoStepCompanyList gathers them.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class UserToTwoStepCompany
    {
        public Guid UserID { get; set; }
        public Guid TwoStepCompanyID { get; set; }
        public bool IsDefault { get; set; }
        public decimal TwoStepMarkupAmt { get; set; }
        public decimal TwoStepMarkupPct { get; set; }

    }
}
