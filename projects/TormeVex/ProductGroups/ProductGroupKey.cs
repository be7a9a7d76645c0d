using System;
using System.Linq;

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
        public bool SetData(LinkedObjectsForProductGroups LinkType, int? ObjectID1 = null, int? ObjectID2 = null, int? ObjectID3 = null, Guid? ObjectGuid1 = null, Guid? ObjectGuid2 = null, bool AllowEmpty = false)
        {
            this.LinkType = LinkType;
            this.ObjectID1 = ObjectID1;
            this.ObjectID2 = ObjectID2;
            this.ObjectID3 = ObjectID3;
            this.ObjectGuid1 = ObjectGuid1;
            this.ObjectGuid2 = ObjectGuid2;
            return AllowEmpty || ObjectID1.HasValue || ObjectID2.HasValue || ObjectID3.HasValue || ObjectGuid1.HasValue || ObjectGuid2.HasValue;
        }

        /// <summary>A key of an object known by GUIDs alone (a question, or a question and answer).</summary>
        public bool SetData(LinkedObjectsForProductGroups LinkType, Guid ObjectGuid1, Guid? ObjectGuid2 = null)
        {
            return SetData(LinkType, null, null, null, ObjectGuid1, ObjectGuid2, false);
        }

        /// <summary>
        /// A key of an object known by other IDs than the forms above give (a window set and a
        /// question GUID, a GUID in an ID's place): as TormeVex reads a product group link, the ints given
        /// fill ObjectID1 to 3 and the GUIDs ObjectGuid1 and 2, each in their order.
        /// </summary>
        public bool SetData(LinkedObjectsForProductGroups LinkType, object iSeriesID = null, object iWindowsetID = null, object iObjectID = null, object iDimensionID = null, object iAnswerID = null)
        {
            object[] ids = { iSeriesID, iWindowsetID, iObjectID, iDimensionID, iAnswerID };
            int?[] ints = ids.OfType<int>().Select(i => (int?)i).Concat(new int?[3]).ToArray();
            Guid?[] guids = ids.OfType<Guid>().Select(g => (Guid?)g).Concat(new Guid?[2]).ToArray();
            return SetData(LinkType, ints[0], ints[1], ints[2], guids[0], guids[1], false);
        }

        /// <summary>A key of the link type alone.</summary>
        public bool SetData(LinkedObjectsForProductGroups LinkType)
        {
            return SetData(LinkType, null, null, null, null, null, true);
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
