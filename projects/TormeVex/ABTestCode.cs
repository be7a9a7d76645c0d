using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class ABTestCode
    {
        public string Code { get; set; }
        public string ActionCode { get; set; }

        public int Group { get; set; }
        public int Reason { get; set; }


    }
}
