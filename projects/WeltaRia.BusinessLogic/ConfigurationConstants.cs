/*
 * Enumerations for how an answer grid's dimensions are chosen and for the kind of value an answer
 * holds.
 */
using System;

namespace WeltaRia.BusinessLogic
{
    public enum AnswerGridDimensionTypes
    {
        None,
        WindowCallSize,
        WindowsetCallSize,
    }

    internal enum AnswerTypes
    {
        Float,
        String,
        AnswerObj
    }
}
