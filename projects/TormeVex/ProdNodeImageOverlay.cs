namespace TormeVex
{
    public class ProdNodeImageOverlay
    {
    }
}
