using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class Warranty
    {
        public Guid ID { get; set; }
        public string Name { get; set; }
        public string Code { get; set; }

        public bool ForAllClients { get; set; }
        public bool Deleted { get; set; }

    }
}
