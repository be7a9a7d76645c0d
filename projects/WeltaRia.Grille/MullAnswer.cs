using System.IO;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using TormeVex;
using TormeVex.ProductGroups;

namespace WeltaRia
{
    /// <summary>An answer of a mull.</summary>
    public class MullAnswer : Answer
    {



        public MullTypes mullType { get; set; }







    }
}
