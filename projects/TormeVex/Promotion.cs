namespace TormeVex
{
    public class Promotion
    {
    }
}
