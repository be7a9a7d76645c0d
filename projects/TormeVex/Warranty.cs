using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class Warranty
    {
        public bool ForAllClients { get; set; }
        public bool Deleted { get; set; }

    }
}
