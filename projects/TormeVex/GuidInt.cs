/*
 * A pair of keys, one Guid and one int, kept together.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class GuidInt
    {
        public Guid GuidKey { get; set; }
        public int IntKey { get; set; }

    }
}
