using System;

namespace WeltaRia.Data
{
    public partial class TreeNode
    {
        /// <summary>The node's identity in a configuration session: a product selection question made from the node takes it, and a restored session gives it back.</summary>
        public Guid UniqueID { get; set; } = Guid.NewGuid();
    }
}
