using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class WarrantyLength
    {
        public bool Deleted { get; set; }

    }
}
