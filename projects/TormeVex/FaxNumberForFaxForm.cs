namespace TormeVex
{
    public class FaxNumberForFaxForm
    {
    }
}
