/*
 * External is the only value (0), and Limitation's constructor assigns it.
 */
namespace WeltaRiaEditor
{
    public enum LimitationUserTypes
    {
        External
    }
}
