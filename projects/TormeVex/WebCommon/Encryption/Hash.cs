namespace WeltaRia.WebCommon.Encryption
{
    public class Hash
    {
    }
}
