namespace TormeVex
{
    public class QBMSAccount
    {
    }
}
