namespace TormeVex
{
    public class SetupChargeLineItem
    {
    }
}
