namespace TormeVex
{
    public class RapidResponseCategory
    {
    }
}
