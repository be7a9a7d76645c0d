using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class ABTestCode
    {
        public int Group { get; set; }
        public int Reason { get; set; }


    }
}
