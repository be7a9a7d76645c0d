namespace WeltaRia.BusinessLogic
{
    /// <summary>What a product tree image offered as an answer stands for.</summary>
    public enum ProductTreeImageType
    {
        WindowSet,
        Quickcode,
        Tree,
        TreeNode,
    }
}
