namespace TormeVex
{
    public class Favorite
    {
    }
}
