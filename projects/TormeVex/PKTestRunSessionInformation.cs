namespace TormeVex
{
    public class PKTestRunSessionInformation
    {
    }
}
