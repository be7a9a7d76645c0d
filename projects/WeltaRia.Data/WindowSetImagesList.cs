namespace WeltaRia.Data
{
    /// <summary>The window sets of a tree node with their images.</summary>
    public class WindowSetImagesList
    {
    }
}
