namespace TormeVex.ProductGroups
{
    /// <summary>The kinds of object a product group link ties: a window set or a product tree node.</summary>
    public enum ProductGroupLinkTypes
    {
        WindowSet = LinkedObjectsForProductGroups.WindowSet,
        TreeNode = LinkedObjectsForProductGroups.TreeInProductGroup
    }
}
