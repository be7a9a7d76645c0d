using System.Collections;
using System.Drawing;

namespace WeltaRia.Data
{
    /// <summary>A node of the product tree: a category, retail group or window set, with its children.</summary>
    public partial class TreeNode
    {
        public int ID { get; set; }
        public int BrandID { get; set; }
        public string DisplayName { get; set; }
        public TreeNodeType NodeType { get; set; }
        /// <summary>The position among its siblings.</summary>
        public int Order { get; set; }
        public TreeNode Parent { get; set; }
        public System.Collections.ArrayList Children { get; set; }
        /// <summary>What the node stands for, such as its window set ID or tag text.</summary>
        public object Tag { get; set; }
        public int PartTreeNodeID { get; set; }
        public Bitmap TreeIcon { get; set; }
        public string ShortInfo { get; set; }
        public string LongInfo { get; set; }
        public string ImageRelativePath { get; set; }
        public string QuestionName { get; set; }
        public InfoLink QuestionInfoLink { get; } = new InfoLink();
        public InfoLink AnswerInfoLink { get; } = new InfoLink();
    }
}
