/*
 * Holds a PK test paired with a configurator type, both freely settable; the list type is a plain
 * untyped ArrayList for collecting these holders.
 */
using System;
using System.Collections;
using TormeVex;

namespace ZALDETIA.PKTesting
{
    public class PKTestWrapper
    {
        private PKTest m_oPKTest;
        private ConfiguratorTypes m_eType;

        public PKTest PKTest
        {
            set { m_oPKTest = value; }
            get { return m_oPKTest; }
        }

        public ConfiguratorTypes Type
        {
            set { m_eType = value; }
            get { return m_eType; }
        }
    }

    public class PKTestWrapperList : ArrayList
    {
    }
}
