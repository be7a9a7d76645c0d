namespace TormeVex
{
    public class SpecialOrderDisplay
    {
    }
}
