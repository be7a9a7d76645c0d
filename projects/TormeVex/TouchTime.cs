/*
 * Pairs an ID with a time value, both ints, with no logic.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class TouchTime
    {
        public int ID { get; set; }
        public int Time { get; set; }

    }
}
