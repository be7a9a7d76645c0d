namespace TormeVex
{
    /// <summary>
    /// Kind of object held in a tree; see ITreeObject.Type.
    /// </summary>
    public enum InTreeTypes
    {
        Generic = 0,
        QuickCode = 1,
        WindowSet = 2,
        TreeNode = 3,
        RetailProductCategory = 4,
        SeriesFamily = 5,
        FIDIGIV = 6,
        FIDIGROW = 7,
        WINDOWSET = WindowSet,
        // The editor's marketing text names: its rows are saved, and the configurator reads their texts, under the tree objects' types
        WindowSetInTree = WindowSet,
        ProductTreeNode = TreeNode,
        RetailProductCategoryAnswer = RetailProductCategory,
        SeriesFamilyAnswer = SeriesFamily,
        // WeltaRia.Data's server tree load's name of the retail categories' root.
        RetailCategories = RetailProductCategory,
    }
}
