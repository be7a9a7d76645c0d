using System.Collections.Generic;

namespace WeltaRia
{
    /// <summary>The mulls of a window set.</summary>
    public class MullList : List<Mull>
    {
        public MullList(int capacity) : base(capacity)
        {
        }

        public MullList()
        {
        }
    }
}
