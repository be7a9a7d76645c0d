namespace TormeVex
{
    public class ClientShipCalenderData
    {
    }
}
