namespace TormeVex
{
    public class Discounts
    {
    }
}
