using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using TormeVex.ProductGroups;

namespace TormeVex.NameValue
{
    /// <summary>A name with its integer ID.</summary>
    public class NameID
    {

        public int ID { get; set; }

        public string Name { get; set; }
    }
}
