/*
 * The group an ABTestCode is placed in; its values travel as plain integers.
 */
namespace TormeVex
{
    public enum ABTestGroup
    {
    }
}
