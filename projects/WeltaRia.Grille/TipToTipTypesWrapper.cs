using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using TormeVex;
using TormeVex.ProductGroups;

namespace WeltaRia
{
    /// <summary>A tip-to-tip measurement with the name the configuration shows for it.</summary>
    public class TipToTipTypesWrapper
    {
        public TipToTipTypes TipToTipType { get; set; }
        public string Name { get; set; }
    }
}
