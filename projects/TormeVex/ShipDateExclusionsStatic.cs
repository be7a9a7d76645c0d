namespace TormeVex
{
    public class ShipDateExclusionsStatic
    {
    }
}
