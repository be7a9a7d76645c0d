/*
 * Marks whether a QuotePrintHeader was added, deleted or modified.
 */
namespace TormeVex
{
    public enum QuotePrintHeaderAction
    {
        Added,
        Deleted,
        Modified,
    }
}
