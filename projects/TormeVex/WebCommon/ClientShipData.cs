namespace WeltaRia.WebCommon
{
    public class ClientShipData
    {
    }
}
