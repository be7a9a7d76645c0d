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
    public class MullAnswer
    {

        public FilteringTypes FilterType { get; set; }

        public Guid ID { get; set; }

        public MullTypes mullType { get; set; }

        public TormeVex.ProductGroups.clsProductGroup ActiveProductGroup { get; set; }

        public bool Visible { get; set; }

        public float FloatValue { get; set; }

        public string BackendName { get; set; }

        public string DisplayName { get; set; }

        public string HelpDescription { get; set; }

        public string HelpImage { get; set; }
    }
}
