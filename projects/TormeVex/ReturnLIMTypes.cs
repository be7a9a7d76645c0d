/*
 * A two-valued enum: NONE is 0 and the default, ReturnLIM is 1.
 */
namespace TormeVex
{
    public enum ReturnLIMTypes
    {
        NONE,
        ReturnLIM,

    }
}
