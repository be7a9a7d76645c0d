using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class Opportunity
    {
        public string AccountStatus { get; set; }

        public string ID { get; set; }


    }
}
