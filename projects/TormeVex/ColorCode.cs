namespace TormeVex
{
    public class ColorCode
    {
    }
}
