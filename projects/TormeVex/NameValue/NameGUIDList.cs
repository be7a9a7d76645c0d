using System;
using System.Collections.Generic;

namespace TormeVex.NameValue
{
    /// <summary>A list of names with their GUIDs.</summary>
    public class NameGUIDList : List<NameGUID>
    {
        /// <summary>Whether an item has the ID.</summary>
        public bool Contains(Guid id)
        {
            return Exists(item => item.ID == id);
        }

        public NameGUIDList()
        {
        }

        /// <summary>A copy of the given names.</summary>
        public NameGUIDList(IEnumerable<NameGUID> list) : base(list)
        {
        }
    }
}
