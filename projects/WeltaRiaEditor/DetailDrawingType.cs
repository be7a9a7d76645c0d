/*
 * Names four detail drawing kinds, numbered 0 to 3 in declaration order.
 */
namespace WeltaRiaEditor
{
    public enum DetailDrawingType
    {
        BITMAP,
        Drawing,
        GridLine,
        Photo
    }
}
