/*
 * A modifier's name together with a previous value and a current value.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class PKTestCaseModError
    {
        public string ModName { get; set; }
        public double PreviousValue { get; set; }
        public double CurrentValue { get; set; }

    }
}
