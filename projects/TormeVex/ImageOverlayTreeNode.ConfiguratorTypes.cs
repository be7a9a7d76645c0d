namespace TormeVex
{
    public partial class ImageOverlayTreeNode
    {
        /// <summary>The node's name in the product tree (the configurator reads the tree's and the window sets' names).</summary>
        public string Name { get; set; }

        /// <summary>The tree node the node stands under.</summary>
        public int ParentTreeID { get; set; }

        /// <summary>The node's place among its parent's.</summary>
        public int TreeOrder { get; set; }
    }
}
