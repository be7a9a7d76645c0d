/*
 * Stored as a byte, where zero is None and one is BackendName.
 */
namespace WeltaRiaEditor.ProductLists
{
    public enum ProductListTileMergeMethods : byte
    {
        None        = 0,
        BackendName = 1
    }
}
