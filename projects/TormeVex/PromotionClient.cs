namespace TormeVex
{
    public class PromotionClient
    {
    }
}
