namespace WeltaRia.WebCommon
{
    public class UserClientData
    {
    }
}
