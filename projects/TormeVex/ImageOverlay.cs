namespace TormeVex
{
    public class ImageOverlay
    {
    }
}
