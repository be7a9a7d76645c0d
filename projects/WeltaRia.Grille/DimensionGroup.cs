using System.IO;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using TormeVex;
using TormeVex.ProductGroups;

namespace WeltaRia
{
    /// <summary>A window's dimension group.</summary>
    public class DimensionGroup
    {

        public string BackendName { get; set; }

        public ExpandedState CurrentState { get; set; }

        public string DisplayName { get; set; }

        public int GroupID { get; set; }

        public int GroupOrder { get; set; }

        public DimensionGroup Clone()
        {
            return (DimensionGroup)MemberwiseClone();
        }
    }
}
