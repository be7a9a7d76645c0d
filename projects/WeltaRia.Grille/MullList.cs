using System.Collections.Generic;

namespace WeltaRia
{
    /// <summary>The mulls of a window set.</summary>
    public partial class MullList : List<Mull>
    {
        public MullList(int capacity) : base(capacity)
        {
        }

        public MullList(IEnumerable<Mull> Mulls) : base(Mulls)
        {
        }

        public MullList()
        {
        }

        /// <summary>Adds the mull unless the list holds it already.</summary>
        public void AddUnique(Mull Item)
        {
            if (!Contains(Item))
                Add(Item);
        }

        public void AddRangeUnique(IEnumerable<Mull> Items)
        {
            foreach (Mull item in Items)
                AddUnique(item);
        }

        /// <summary>The mulls both lists hold.</summary>
        public MullList SetIntersection(MullList Other)
        {
            MullList common = new MullList();
            foreach (Mull item in this)
                if (Other.Contains(item))
                    common.AddUnique(item);
            return common;
        }
    }
}
