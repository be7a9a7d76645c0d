namespace TormeVex
{
    public class LineItemAdditionalCharge
    {
    }
}
