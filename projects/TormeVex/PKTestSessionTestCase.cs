using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class PKTestSessionTestCase
    {
        public double Price2 { get; set; }
        public double CustomerListPrice2 { get; set; }
        public double DealerPrice2 { get; set; }


    }
}
