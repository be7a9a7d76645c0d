namespace WeltaRia.WebCommon
{
    public class ClientContact
    {
    }
}
