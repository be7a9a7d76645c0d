namespace TormeVex
{
    public enum CreditMemoType
    {
    }
}
