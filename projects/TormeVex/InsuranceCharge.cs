namespace TormeVex
{
    public class InsuranceCharge
    {
    }
}
