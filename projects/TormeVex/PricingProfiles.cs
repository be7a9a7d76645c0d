namespace TormeVex
{
    public class PricingProfiles
    {
    }
}
