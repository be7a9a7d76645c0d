namespace WeltaRia.WebCommon
{
    public class ClientData
    {
    }
}
