/*
 * Two size filter levels: Door is 0 and the default, Sidelite 1.
 */
namespace WeltaRiaEditor
{
    public enum EntryDoorCallSizeFilterLevel
    {
        Door,
        Sidelite
    }
}
