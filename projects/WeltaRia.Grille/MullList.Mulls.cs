using System;

namespace WeltaRia
{
    public partial class MullList
    {
        /// <summary>The mull of that ID; null when the list doesn't hold it.</summary>
        public Mull this[Guid MullID]
        {
            get { return Find(m => m.MullID == MullID); }
            set { int i = FindIndex(m => m.MullID == MullID); if (i < 0) Add(value); else this[i] = value; }
        }
    }
}
