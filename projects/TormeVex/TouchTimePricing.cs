namespace TormeVex
{
    public class TouchTimePricing
    {
    }
}
