/*
 * Adds NameGuidValue's constructors: an empty one, and one setting ID, name and value.
 */
using System;

namespace TormeVex
{
    public partial class NameGuidValue
    {
        public NameGuidValue()
        {
        }

        public NameGuidValue(Guid id, string name, string value)
        {
            ID = id;
            Name = name;
            Value = value;
        }
    }
}
