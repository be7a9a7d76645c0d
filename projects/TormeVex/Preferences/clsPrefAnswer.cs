using System.Collections.Generic;

namespace WeltaRia
{
    /// <summary>An answer of a preference question.</summary>
    public class clsPrefAnswer
    {

        public bool Visible { get; set; }

        public string Value { get; set; }

        public string Name { get; set; }

        /// <summary>The product groups the answer is linked to (the answers dialog loads them when product group dates are on).</summary>
        public List<TormeVex.ProductGroups.clsProductGroup> ProductGroups { get; set; }

        /// <summary>The answers dialog lists the answers by name.</summary>
        public override string ToString()
        {
            return Name;
        }
    }
}
