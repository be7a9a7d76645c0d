namespace TormeVex
{
    public class PricingProfile
    {
    }
}
