/*
 * Four general shape kinds numbered 0 to 3; Polygon is the default.
 */
namespace WeltaRiaEditor
{
    public enum GeneralShapeTypesApp
    {
        Polygon,
        Radius,
        Rectangle,
        Special
    }
}
