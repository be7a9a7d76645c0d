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
        WINDOWSET = WindowSet,
    }
}
