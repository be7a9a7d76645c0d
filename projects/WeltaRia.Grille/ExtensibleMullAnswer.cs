using System.IO;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using TormeVex;
using TormeVex.ProductGroups;

namespace WeltaRia
{
    /// <summary>An answer of an extensible mull question.</summary>
    public class ExtensibleMullAnswer : Answer
    {





        public int IntID { get; set; }








        public ExtensibleMullAnswer Clone()
        {
            return (ExtensibleMullAnswer)MemberwiseClone();
        }
    }
}
