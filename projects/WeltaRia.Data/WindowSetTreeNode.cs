using TormeVex.ProductGroups;

namespace WeltaRia.Data
{
    /// <summary>A product tree node that stands for a window set.</summary>
    public class WindowSetTreeNode : NormalTreeNode, TormeVex.ProductGroups.ProductGroupInterface
    {

        public FilteringTypes FilterType { get; set; }

        public TormeVex.ProductGroups.clsProductGroup ActiveProductGroup { get; set; }

        public int WindowSetID { get; set; }
    }
}
