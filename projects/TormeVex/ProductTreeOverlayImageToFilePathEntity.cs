namespace TormeVex
{
    public class ProductTreeOverlayImageToFilePathEntity
    {
    }
}
