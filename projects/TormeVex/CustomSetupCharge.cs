namespace TormeVex
{
    public class CustomSetupCharge
    {
    }
}
