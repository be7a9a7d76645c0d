namespace TormeVex
{
    public class NameGuidValue
    {
    }
}
