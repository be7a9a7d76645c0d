using System.Collections;
using System.Linq;

namespace WeltaRia
{
    public partial class LimitationList
    {
        /// <summary>The session keeps some limitations in plain lists (saved conflict notifications, favorite conversion messages).</summary>
        public void AddRange(ArrayList limitations)
        {
            AddRange(limitations.Cast<Limitations>());
        }

        public void InsertRange(int index, ArrayList limitations)
        {
            InsertRange(index, limitations.Cast<Limitations>());
        }

        public bool Remove(object limitation)
        {
            return base.Remove((Limitations)limitation);
        }
    }
}
