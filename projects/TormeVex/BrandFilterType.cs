namespace TormeVex
{
    public enum BrandFilterType
    {
    }
}
