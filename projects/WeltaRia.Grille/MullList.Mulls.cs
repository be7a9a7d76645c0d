using System;

namespace WeltaRia
{
    public partial class MullList
    {
        /// <summary>The mull of that ID; null when the list doesn't hold it.</summary>
        public Mull this[Guid MullID]
        {
            get { return Find(m => m.MullID == MullID); }
        }
    }
}
