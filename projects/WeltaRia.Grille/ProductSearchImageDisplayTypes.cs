/*
 * Chooses no image, a brand image or a series image; None is zero.
 */
namespace WeltaRia
{
    public enum ProductSearchImageDisplayTypes
    {
        None = 0,
        Brand = 1,
        Series = 2
    }
}
