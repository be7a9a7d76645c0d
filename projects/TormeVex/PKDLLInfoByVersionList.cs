using System;
using System.Collections.Generic;

namespace TormeVex
{
    public class PKDLLInfoByVersionList : List<PKDLLInfoByVersion>
    {
        public void LoadSerialization(string xml)
        {
            ModelData.FromXml(this, xml);
        }

    }
}
