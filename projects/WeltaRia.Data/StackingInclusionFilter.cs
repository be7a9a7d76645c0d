using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using TormeVex;
using TormeVex.ProductGroups;

namespace WeltaRia.Data
{
    /// <summary>A window set a stacking inclusion allows.</summary>
    public class StackingInclusionFilter
    {

        public MullingSides Side { get; set; }

        public bool UseStandardInclusionsTable { get; set; }

        public int ExistingWSID { get; set; }
    }
}
