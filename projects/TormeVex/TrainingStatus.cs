/*
 * Added (0) and Unknown (1); a new training item's Status defaults to Added.
 */
namespace TormeVex
{
    public enum TrainingStatus
    {
        Added,
        Unknown,

    }
}
