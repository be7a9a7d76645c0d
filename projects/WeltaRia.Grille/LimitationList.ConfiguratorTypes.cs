using System.Collections;

namespace WeltaRia
{
    public partial class LimitationList
    {
        /// <summary>The limitations as the untyped list the configurator reads them in (a copy: it only reads it).</summary>
        public static implicit operator ArrayList(LimitationList list)
        {
            return list == null ? null : new ArrayList(list);
        }
    }
}
