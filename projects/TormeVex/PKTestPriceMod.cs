namespace TormeVex
{
    public class PKTestPriceMod
    {
    }
}
