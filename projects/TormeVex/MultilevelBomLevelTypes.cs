namespace TormeVex
{
    /// <summary>Where a multi-level bill stands in a line item's BOM: the line item's common bills or a window's.</summary>
    public enum MultilevelBomLevelTypes
    {
        Common,
        Window
    }
}
