namespace TormeVex
{
    public class BaseLineData
    {
    }
}
