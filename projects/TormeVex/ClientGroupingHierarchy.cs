/*
 * A named grouping hierarchy with its ID and last-update time.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class ClientGroupingHierarchy
    {
        public int ID { get; set; }
        public string Name { get; set; }
        public DateTime LastUpdated { get; set; }

    }
}
