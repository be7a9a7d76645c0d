namespace TormeVex
{
    public class LineItemDrawing
    {
    }
}
