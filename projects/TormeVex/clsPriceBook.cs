namespace TormeVex
{
    public class clsPriceBook
    {
    }
}
