namespace TormeVex
{
    public class PKTestingBOMCompareDifference
    {
    }
}
