using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class NameGuidValues : List<NameGuidValue>
    {
        /// <summary>The item with that ID and value; null when none has both.</summary>
        public NameGuidValue this[Guid id, string value]
        {
            get { return Find(item => item.ID == id && item.Value == value); }
        }




    }
}
