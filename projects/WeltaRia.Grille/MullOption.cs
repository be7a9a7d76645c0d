using System;
using System.Collections.Generic;
using TormeVex.ProductGroups;

namespace WeltaRia
{
    /// <summary>An option of an extensible mull.</summary>
    public class MullOption : TormeVex.ProductGroups.ProductGroupInterface
    {

        public FilteringTypes FilterType { get; set; }

        public List<Guid> MullValueIDs { get; set; }

        public MullOrientations Orientation { get; set; }

        public TormeVex.ProductGroups.clsProductGroup ActiveProductGroup { get; set; }

        public bool Visible { get; set; }

        public int MullID { get; set; }

        public string BackendName { get; set; }

        public string DisplayName { get; set; }

        public string HelpDescription { get; set; }

        public string HelpImage { get; set; }

        /// <summary>The PK library compares an option's text with back-end names ("Narrow (Mull Post)", "Standard Mull"), as it compares BackendName elsewhere.</summary>
        public override string ToString()
        {
            return BackendName;
        }
    }
}
