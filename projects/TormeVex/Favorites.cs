namespace TormeVex
{
    public class Favorites
    {
    }
}
