using System.IO;
using WeltaRia.Data;

namespace WeltaRia.BusinessLogic
{
    /// <summary>
    /// Written from ProductTreeAndImagesControl's calls, beside QuickCodeInTree: a product tree node offered in the images area,
    /// which chooses it to open it. A node with no parent is a tree of its own (Tree), any other a node in it (TreeNode);
    /// its picture is its image path under the images folder the host hands in.
    /// </summary>
    public class TreeNodeInTree : IProductTreeImage
    {
        public TreeNodeInTree(TreeNode TreeNode, string ImageBasePath)
        {
            this.TreeNode = TreeNode;
            this.ImageBasePath = ImageBasePath;
        }

        public TreeNode TreeNode { get; private set; }

        public ProductTreeImageType Type
        {
            get { return TreeNode.Parent == null ? ProductTreeImageType.Tree : ProductTreeImageType.TreeNode; }
        }

        public string ImageBasePath { get; private set; }

        public string ImageRelativePath
        {
            get { return TreeNode.ImageRelativePath; }
        }

        public Stream ImageStream
        {
            get { return null; }
        }

        public override string ToString()
        {
            return TreeNode.DisplayName;
        }
    }
}
