using System.Collections;
using System.Collections.Generic;
using WeltaRia.Data;

namespace WeltaRia.BusinessLogic
{
    /// <summary>The product tree a session offers for product selection, and how it was made.</summary>
    public class ProductTreeInfo
    {
        /// <summary>The tree's top nodes (<see cref="TreeNode"/>).</summary>
        public ArrayList ProductTree { get; private set; }
        /// <summary>The window sets the tree is limited to; null for all.</summary>
        public List<int> RestrictToWindowsets { get; private set; }
        public bool DecMode { get; private set; }
        public MullingSiteList SelectedMullingSites { get; private set; }

        public static ProductTreeInfo CreateForMainConfiguratorDecMode(ICollection productTree, List<int> restrictToWindowsets)
        {
            return new ProductTreeInfo { ProductTree = new ArrayList(productTree), RestrictToWindowsets = restrictToWindowsets, DecMode = true };
        }

        /// <summary>The main configurator's tree for a unit configured on its own: the nodes of its brand only.</summary>
        public static ProductTreeInfo CopyDecModeForUnitConfigurator(ProductTreeInfo fullProductTree, int brandID)
        {
            var nodes = new ArrayList();
            foreach (TreeNode node in fullProductTree.ProductTree)
            {
                if (node.BrandID == brandID)
                    nodes.Add(node);
            }
            return new ProductTreeInfo { ProductTree = nodes, RestrictToWindowsets = fullProductTree.RestrictToWindowsets, DecMode = true };
        }

        /// <summary>The quick codes offered with the tree; null when none are.</summary>
        public List<QuickCode> QuickCodes { get; private set; }

        /// <summary>The window sets that may be stacked beside the units at the mulling sites chosen.</summary>
        public static ProductTreeInfo CreateForAddingSideBySide(TreeNodeList productTree, List<QuickCode> quickCodes, MullingSiteList selectedMullingSites)
        {
            return new ProductTreeInfo
            {
                ProductTree = new ArrayList(productTree),
                QuickCodes = quickCodes,
                SelectedMullingSites = selectedMullingSites,
            };
        }
    }
}
