/*
 * A held item type: its int ID, its name and an active flag.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class HeldItemType
    {
        public int HeldItemTypeID { get; set; }
        public string Name { get; set; }
        public bool Active { get; set; }

    }
}
