using System;
using System.Collections.Generic;

namespace WeltaRia.WebCommon
{
    /// <summary>
    /// Named flags packed into the bits of one number for binary data: the position of a name in
    /// the list given to the constructor is its bit, so writer and reader must use the same list.
    /// </summary>
    public class FENMEROBitContainerCollection
    {
        private readonly List<string> _names;
        private int _bits;

        public FENMEROBitContainerCollection(List<string> names)
        {
            if (names.Count > 31)
                throw new ArgumentException("At most 31 flags fit in one container.", "names");
            _names = names;
        }

        public bool this[string name]
        {
            get { return (_bits & Mask(name)) != 0; }
            set { _bits = value ? _bits | Mask(name) : _bits & ~Mask(name); }
        }

        public void GetBinarySerialization(SerializationWriter writer)
        {
            writer.WriteOptimized(_bits);
        }

        public void LoadBinarySerialization(SerializationReader reader)
        {
            _bits = reader.ReadOptimizedInt32();
        }

        private int Mask(string name)
        {
            int index = _names.IndexOf(name);
            if (index < 0)
                throw new ArgumentException("No flag is named " + name + ".", "name");
            return 1 << index;
        }
    }
}
