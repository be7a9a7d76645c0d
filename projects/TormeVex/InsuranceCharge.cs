using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class InsuranceCharge
    {
        public int ChargeID { get; set; }

    }
}
