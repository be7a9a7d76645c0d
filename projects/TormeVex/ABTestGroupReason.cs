/*
 * Why an A/B test code holds its group; Neither is 0, the default.
 */
namespace TormeVex
{
    public enum ABTestGroupReason
    {
        Neither,
        Copied,
    }
}
