using System.Collections.Generic;

namespace TormeVex
{
    public class VersionFilterRuleList : List<VersionFilterRule>
    {
    }
}
