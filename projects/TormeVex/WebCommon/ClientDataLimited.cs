namespace WeltaRia.WebCommon
{
    public class ClientDataLimited
    {
    }
}
