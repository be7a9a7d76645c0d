/*
 * Links a test case to a session with two sets of prices (list, customer list and dealer), the
 * second set held in the fields that end in 2.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class PKTestSessionTestCase
    {
        public Guid PKTestSessionID { get; set; }
        public Guid PKTestCaseID { get; set; }
        public double Price { get; set; }
        public double CustomerListPrice { get; set; }
        public double DealerPrice { get; set; }

        public double Price2 { get; set; }
        public double CustomerListPrice2 { get; set; }
        public double DealerPrice2 { get; set; }


    }
}
