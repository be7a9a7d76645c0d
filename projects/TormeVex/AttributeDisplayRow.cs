/*
 * A unit number with its attribute records; the list starts empty rather than null.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class AttributeDisplayRow
    {
        public string UnitNumber { get; set; }
        public List<TormeVex.AttributeDisplayRecord> AttributeDisplay { get; set; } = new List<AttributeDisplayRecord>();

    }
}
