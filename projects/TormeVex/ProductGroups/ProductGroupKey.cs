using System;

namespace TormeVex.ProductGroups
{
    /// <summary>
    /// The key of a linked object in the product group hash: its link type and up to three int
    /// and two Guid IDs. Two keys with the same values are equal.
    /// </summary>
    public class ProductGroupKey
    {
        public LinkedObjectsForProductGroups LinkType { get; private set; }

        public int? ObjectID1 { get; private set; }

        public int? ObjectID2 { get; private set; }

        public int? ObjectID3 { get; private set; }

        public Guid? ObjectGuid1 { get; private set; }

        public Guid? ObjectGuid2 { get; private set; }

        /// <summary>
        /// Sets the key's values. Returns false, a key not to use, when no ID is given, unless
        /// AllowEmpty is true.
        /// </summary>
        public bool SetData(LinkedObjectsForProductGroups LinkType, int? ObjectID1, int? ObjectID2, int? ObjectID3, Guid? ObjectGuid1, Guid? ObjectGuid2, bool AllowEmpty)
        {
            this.LinkType = LinkType;
            this.ObjectID1 = ObjectID1;
            this.ObjectID2 = ObjectID2;
            this.ObjectID3 = ObjectID3;
            this.ObjectGuid1 = ObjectGuid1;
            this.ObjectGuid2 = ObjectGuid2;
            return AllowEmpty || ObjectID1.HasValue || ObjectID2.HasValue || ObjectID3.HasValue || ObjectGuid1.HasValue || ObjectGuid2.HasValue;
        }

        public override bool Equals(object obj)
        {
            ProductGroupKey other = obj as ProductGroupKey;
            return other != null && other.LinkType == LinkType
                && other.ObjectID1 == ObjectID1 && other.ObjectID2 == ObjectID2 && other.ObjectID3 == ObjectID3
                && other.ObjectGuid1 == ObjectGuid1 && other.ObjectGuid2 == ObjectGuid2;
        }

        public override int GetHashCode()
        {
            int hash = (int)LinkType;
            hash = hash * 31 + ObjectID1.GetHashCode();
            hash = hash * 31 + ObjectID2.GetHashCode();
            hash = hash * 31 + ObjectID3.GetHashCode();
            hash = hash * 31 + ObjectGuid1.GetHashCode();
            hash = hash * 31 + ObjectGuid2.GetHashCode();
            return hash;
        }
    }
}
