/*
 * Holds one business segment: its ID, name, code, whether it is the default, and its security
 * setting text.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class BusinessSegment
    {
        public int ID { get; set; }
        public string Name { get; set; }
        public string Code { get; set; }
        public bool IsDefault { get; set; }
        public string SecuritySetting { get; set; }

    }
}
