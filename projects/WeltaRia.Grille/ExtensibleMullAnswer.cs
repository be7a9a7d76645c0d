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
    public class ExtensibleMullAnswer
    {

        public FilteringTypes FilterType { get; set; }

        public TormeVex.ProductGroups.clsProductGroup ActiveProductGroup { get; set; }

        public bool Visible { get; set; }

        public float FloatValue { get; set; }

        public int IntID { get; set; }

        public int Order { get; set; }

        public string DisplayName { get; set; }

        public string HelpDescription { get; set; }

        public string StringValue { get; set; }

        public string BackendName { get; set; }

        public string HelpImage { get; set; }

        public string CustomReportValue { get; set; }

        public ExtensibleMullAnswer Clone()
        {
            return (ExtensibleMullAnswer)MemberwiseClone();
        }
    }
}
