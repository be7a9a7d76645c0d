/*
 * Flag values are None 0, BinNumber 1 and CartNumber 2, and the last three names alias them.
 */
using System;

namespace ZALDETIA.SchedulerNET
{
    [Flags]
    public enum NumberResetAction
    {
        None
        ,BinNumber
        ,CartNumber
        ,Continue = None
        ,ResetBin = BinNumber
        ,ResetCart = CartNumber
    }
}
