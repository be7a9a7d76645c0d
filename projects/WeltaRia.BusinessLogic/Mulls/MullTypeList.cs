using System.Collections.Generic;

namespace WeltaRia.PhysicalModel
{
    /// <summary>A list of mull types, such as the types a mull allows.</summary>
    public class MullTypeList : List<MullTypes>
    {
        public MullTypeList()
        {
        }

        public MullTypeList(IEnumerable<MullTypes> Types) : base(Types)
        {
        }

        /// <summary>Keeps only the types the other list holds as well.</summary>
        public void RemoveAllExcept(MullTypeList Other)
        {
            RemoveAll(t => !Other.Contains(t));
        }
    }
}
