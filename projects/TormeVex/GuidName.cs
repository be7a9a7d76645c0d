/*
 * Pairs a Guid ID with a name, as for a lookup entry.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class GuidName
    {
        public Guid ID { get; set; }
        public string Name { get; set; }

    }
}
