namespace TormeVex
{
    public class ShipDateExclusionDictionary
    {
    }
}
