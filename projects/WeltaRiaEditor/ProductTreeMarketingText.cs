using TormeVex;

namespace WeltaRiaEditor
{
    /// <summary>The marketing text of a product tree node, as IEditorDataAccess reads and saves it: one row of
    /// ProductTreeMarketingText (the node's ID and type, the text's display order and the text).</summary>
    public class ProductTreeMarketingText
    {
        public ProductTreeMarketingText()
        {
        }

        public ProductTreeMarketingText(int treeNodeID, InTreeTypes nodeType, int displayOrder, string text)
        {
            TreeNodeID = treeNodeID;
            NodeType = nodeType;
            DisplayOrder = displayOrder;
            Text = text;
        }

        public int TreeNodeID { get; set; }

        public InTreeTypes NodeType { get; set; }

        public int DisplayOrder { get; set; }

        public string Text { get; set; }
    }
}
