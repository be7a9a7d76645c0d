namespace TormeVex
{
    public enum CreditMemoType
    {
        ID,
        Name,

    }
}
