using System.Collections.Generic;
using System.Reflection;

namespace WeltaRia
{
    /// <summary>The cached classes of one PK library DLL, by class name.</summary>
    public class PKLibraryCacheInfoList : Dictionary<string, PKLibraryCacheInfo>
    {
        private Assembly m_oAssembly;

        public PKLibraryCacheInfoList(Assembly oAssembly)
        {
            m_oAssembly = oAssembly;
        }

        /// <summary>
        /// The DLL's assembly: the one given, else that of the first class that has one (a list set
        /// up from use records gets its assembly through its classes).
        /// </summary>
        public Assembly Assembly
        {
            get
            {
                if (m_oAssembly == null)
                {
                    foreach (PKLibraryCacheInfo oInfo in Values)
                    {
                        if (oInfo.Assembly != null)
                        {
                            return oInfo.Assembly;
                        }
                    }
                }
                return m_oAssembly;
            }
            set { m_oAssembly = value; }
        }
    }
}
