namespace TormeVex
{
    public class SalesRep
    {
    }
}
