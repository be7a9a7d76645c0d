/*
 * Describes one order type: its ID, display name, default flag, hardcoded kind and security
 * setting.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class OrderType
    {
        public int ID { get; set; }
        public string DisplayName { get; set; }
        public bool IsDefault { get; set; }
        public OrderTypeHardcodedType HardcodedType { get; set; }
        public string SecuritySetting { get; set; }

    }
}
