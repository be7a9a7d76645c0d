/*
 * A List of VersionFilterRule whose constructors pass straight to List's, one presizing capacity.
 */
using System;
using System.Collections.Generic;

namespace TormeVex
{
    public class VersionFilterRuleList : List<VersionFilterRule>
    {
        public VersionFilterRuleList()
        {
        }

        public VersionFilterRuleList(int capacity) : base(capacity)
        {
        }

    }
}
