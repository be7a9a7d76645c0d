namespace WeltaRia.WebCommon.Encryption
{
    public class Symmetric
    {
    }
}
