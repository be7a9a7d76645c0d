namespace TormeVex
{
    public class clsTemplate
    {
    }
}
