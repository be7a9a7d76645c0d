using System.Collections.Generic;

namespace TormeVex
{
    public class PKDLLInfoByVersionList : List<PKDLLInfoByVersion>
    {
    }
}
