namespace TormeVex
{
    public class ImageOverlayTreeNode
    {
    }
}
