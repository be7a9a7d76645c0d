namespace WeltaRia.Data
{
    /// <summary>A product tree node of the brand's tree (a category or window set).</summary>
    public class NormalTreeNode : TreeNode
    {
    }
}
