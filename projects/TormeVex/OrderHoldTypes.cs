namespace TormeVex
{
    public enum OrderHoldTypes
    {
        POHoldOrder,
    }
}
