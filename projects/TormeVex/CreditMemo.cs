namespace TormeVex
{
    public class CreditMemo
    {
    }
}
